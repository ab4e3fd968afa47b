''' <summary>
''' TripleDES encryption of requests, answers and licence entries, their hex form, and the hash
''' that guards a trial date.
''' </summary>
Friend Class CryptoService

    Friend Function HexStrToByte(ByVal HexStr As String) As Byte()
        Dim lBytes(HexStr.Length \ 2 - 1) As Byte
        For i As Integer = 0 To lBytes.Length - 1
            lBytes(i) = Convert.ToByte(HexStr.Substring(i * 2, 2), 16)
        Next
        Return lBytes
    End Function

    Friend Shared Function ByteToHexStr(ByVal Bytes As Byte()) As String
        Return BitConverter.ToString(Bytes).Replace("-", "")
    End Function

    Friend Function Encrypt(ByVal Key As Byte(), ByVal IV As Byte(), ByVal PlainText As String) As Byte()
        Dim lData As Byte() = Encoding.UTF8.GetBytes(PlainText)
        Using lTripleDES As TripleDES = TripleDES.Create(), lEncryptor As ICryptoTransform = lTripleDES.CreateEncryptor(Key, IV)
            Return lEncryptor.TransformFinalBlock(lData, 0, lData.Length)
        End Using
    End Function

    Friend Function Decrypt(ByVal Key As Byte(), ByVal IV As Byte(), ByVal CipherText As Byte()) As String
        Using lTripleDES As TripleDES = TripleDES.Create(), lDecryptor As ICryptoTransform = lTripleDES.CreateDecryptor(Key, IV)
            Return Encoding.UTF8.GetString(lDecryptor.TransformFinalBlock(CipherText, 0, CipherText.Length))
        End Using
    End Function

    ''' <summary>
    ''' The MD5 hash of the text as upper-case hex.
    ''' </summary>
    Friend Function StringToHash(ByVal Text As String) As String
        Using lMD5 As MD5 = MD5.Create()
            Return ByteToHexStr(lMD5.ComputeHash(Encoding.UTF8.GetBytes(Text)))
        End Using
    End Function

End Class
