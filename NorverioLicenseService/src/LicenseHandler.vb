Imports System.IO
Imports System.Text
Imports log4net

''' <summary>
''' Singleton that decrypts client requests, matches them against license files read from the
''' configured folder, and hands out per-host seats held in memory. The trial methods keep their
''' state in a trial file instead.
''' </summary>
Friend Class LicenseHandler

    ''' <summary>
    ''' Shared instance created on the first call of GetHandler; every LicenseServer call goes
    ''' through it.
    ''' </summary>
    Private Shared sLicenseHandler As LicenseHandler

    Private Shared ReadOnly log As ILog = LogManager.GetLogger(Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' Seats in use. The outer key is the upper-cased product field of a GetLicense request, the
    ''' inner key the upper-cased host, and the value that host's session; entries leave only
    ''' through ReturnLicense or RecoverLicenses.
    ''' </summary>
    Private mActiveLicenses As New Dictionary(Of String, Dictionary(Of String, SessionInfo))

    ''' <summary>
    ''' Product code to license data, filled from the license files; it stays Nothing until the
    ''' first ReadLicenseFiles, which is why GetLicenseInfo and StatusInquiry test it first.
    ''' </summary>
    Private mLicenseInfoCache As Dictionary(Of String, LicenseInfo)

    Private mCryptoService As New CryptoService()

    Private Sub New()

    End Sub

    ''' <summary>
    ''' Parses every .lic file in the configured license folder with the key the client sent.
    ''' Calling it again is harmless for entries already seen, because AddSeats skips license IDs it
    ''' already holds.
    ''' </summary>
    Private Sub ReadLicenseFiles(ByVal Key As String)
        Dim lLicenseFolder As DirectoryInfo = New DirectoryInfo(
                SettingsHandler.GetHandler.LicenseFolder)

        ' Created before the folder check so that a missing folder still leaves an empty cache for
        ' GetLicenseInfo's second lookup.
        If mLicenseInfoCache Is Nothing Then mLicenseInfoCache = New Dictionary(Of String, LicenseInfo)

        If lLicenseFolder.Exists() Then
            For Each lFileInfo As FileInfo In lLicenseFolder.GetFiles("*.lic")
                ReadLicenseFile(lFileInfo.FullName, Key)
            Next
        Else
            log.Warn("License folder not found: " & lLicenseFolder.FullName)
        End If
    End Sub

    ''' <summary>
    ''' Splits a file into entries made of lines exactly 30 characters long. A 30-character line
    ''' starts or extends an entry, a shorter non-empty line is appended and ends it, and an empty
    ''' or longer line ends it without being appended. Example: lines of 30, 30 and 12 characters
    ''' give one 72-character entry, and short lines before the first 30-character line are ignored.
    ''' </summary>
    Private Sub ReadLicenseFile(ByVal FileName As String, ByVal Key As String)
        Dim lReader As StreamReader = Nothing
        Dim lLine As String
        Dim lIsBase64 As Boolean = False
        Dim lStrBuilder As String = ""

        If File.Exists(FileName) Then
            Try
                If log.IsDebugEnabled Then log.Debug("Read license file: " & FileName)
                '
                lReader = New StreamReader(FileName, Encoding.UTF8)
                '
                Do
                    lLine = lReader.ReadLine

                    ' handle empty or short lines in front of the license
                    ' and invalid long line in the license
                    If Not lIsBase64 And lLine.Length = 30 Then
                        lIsBase64 = True
                        lStrBuilder = lLine
                    ElseIf lIsBase64 And lLine.Length = 30 Then
                        lStrBuilder &= lLine
                    ElseIf lIsBase64 And lLine.Length > 0 And lLine.Length < 30 Then
                        lStrBuilder &= lLine
                        lIsBase64 = False
                        AddLicenseToCache(lStrBuilder, Key)
                    ElseIf lIsBase64 And Not lLine.Length = 30 Then
                        lIsBase64 = False
                        AddLicenseToCache(lStrBuilder, Key)
                    End If
                Loop Until lReader.EndOfStream

                ' handle no empty line at the end of file
                If lIsBase64 Then
                    lIsBase64 = False
                    AddLicenseToCache(lStrBuilder, Key)
                End If

            Catch ex As Exception
                log.Error(ex)
            Finally
                ' Closing in Finally releases the file even when a line fails and the exception is
                ' logged.
                If lReader IsNot Nothing Then lReader.Close()
            End Try

        Else
            log.Debug("License file not found: " & FileName)
        End If

    End Sub

    ''' <summary>
    ''' Decrypt and add a license file entry to the license cache.
    ''' </summary>
    ''' <param name="EncryptedData">
    ''' An encrypted license file entry. 
    ''' </param>
    ''' <param name="Key">
    ''' The key
    ''' </param>
    Private Sub AddLicenseToCache(ByVal EncryptedData As String, ByVal Key As String)
        ' The key arrives as a hex string in the client request and is turned into bytes for
        ' decryption with LICIV.
        Dim lKey As Byte() = mCryptoService.HexStrToByte(Key)
        Dim lDecryptMe As String
        Dim lLicStrings As String()

        Try
            lDecryptMe = mCryptoService.Decrypt(lKey, LICIV, mCryptoService.HexStrToByte(EncryptedData))
        Catch ex As Exception
            ' A failed decryption is not rethrown; its result cannot hold the eight fields checked
            ' below, so the entry is only logged as invalid.
            lDecryptMe = ""
        End Try
        lLicStrings = lDecryptMe.Split(";"c)

        ' An entry needs exactly eight semicolon-separated fields (upper bound 7): product name,
        ' product code, customer, server, machine ID, seat count, maintenance ticks and license
        ' GUID.
        If lLicStrings.GetUpperBound(0) = 7 Then

            Dim lProductName As String = Trim(lLicStrings(0))
            Dim lProductCode As String = Trim(lLicStrings(1))
            Dim lCustomerName As String = Trim(lLicStrings(2))
            Dim lServerName As String = Trim(lLicStrings(3))
            Dim lMachineID As String = Trim(lLicStrings(4))
            Dim lNumberOfSeats As String = Trim(lLicStrings(5))
            Dim lMaintenance As String = Trim(lLicStrings(6))
            Dim lLicenseID As String = Trim(lLicStrings(7))

            Try
                Dim lLicenseInfo As LicenseInfo = Nothing
                ' The first entry for a product code fixes the cached server name and machine ID.
                ' The entry is cached even when the checks below reject its seats, so such a
                ' product is found but has no seats.
                If Not mLicenseInfoCache.TryGetValue(lProductCode, lLicenseInfo) Then
                    lLicenseInfo = New LicenseInfo(lProductCode, lProductName, lServerName, lMachineID)
                    mLicenseInfoCache.Add(lProductCode, lLicenseInfo)
                End If

                Dim lServerName_ As String = My.Computer.Name
                Dim lMachineID_ As String = HardwareFingerprint.Value()

                ' Seats count only when both this computer's name and its hardware fingerprint
                ' match the entry, ignoring case; a machine ID mismatch is skipped without a log
                ' line.
                If lServerName_.ToUpperInvariant() = lServerName.ToUpperInvariant() Then
                    If lMachineID_.ToUpperInvariant() = lMachineID.ToUpperInvariant() Then
                        If log.IsDebugEnabled Then log.Debug("Maintenance: " & lMaintenance)
                        ' A non-numeric seat count or a malformed GUID throws here and is logged
                        ' by the Catch, leaving the product cached without this entry's seats.
                        lLicenseInfo.AddSeats(New Guid(lLicenseID), CInt(lNumberOfSeats), lMaintenance)
                    End If
                Else
                    If log.IsDebugEnabled Then log.Debug("Invalid server name: " & lServerName_ & "/" & lServerName)
                End If

            Catch ex As Exception
                log.Error(ex)
            End Try

        Else
            If log.IsDebugEnabled Then log.Debug("Invalid license file.")
        End If

    End Sub

    ''' <summary>
    ''' Looks the trimmed product code up in the cache. On a miss it rescans the whole license
    ''' folder with the client's key, then tries once more; products already cached are not re-read
    ''' here.
    ''' </summary>
    Private Function GetLicenseInfo(ByVal Key As String, _
                                    ByVal ProductCode As String) As LicenseInfo
        Dim lLicenseInfo As LicenseInfo = Nothing

        If mLicenseInfoCache Is Nothing OrElse
            Not mLicenseInfoCache.TryGetValue(ProductCode.Trim(), lLicenseInfo) Then
            ' no license in cache, read file(s)
            ReadLicenseFiles(Key)
            ' try to get license from cache again
            mLicenseInfoCache.TryGetValue(ProductCode.Trim(), lLicenseInfo)
        End If

        Return lLicenseInfo
    End Function

    ''' <summary>
    ''' Handles a hex-encoded encrypted request of host;product;key;ticks. It returns either the
    ''' encrypted session licence as hex or an ERROR text: [1] all seats in use, [2] maintenance
    ''' expired, [3] no matching license, [4] undecodable request or exception. Plain ERROR is
    ''' returned when no seat is counted.
    ''' </summary>
    Friend Function GetLicense(ByVal LicenseRequest As String) As String
        Dim lReturn As String = "ERROR"
        Dim lLicInf As String()
        Dim lSessionInfo As SessionInfo = Nothing

        Try
            Dim lDecryptMe As String = mCryptoService.Decrypt(modConstants.COMMKEY, _
                                                              modConstants.COMMIV, _
                                                              mCryptoService.HexStrToByte(LicenseRequest))

            lLicInf = lDecryptMe.Split(";"c)

            ' Exactly four fields are required; any other count is reported as error 4 with the
            ' count received.
            If lLicInf.GetLength(0) = 4 Then
                Dim lHost As String = lLicInf(0).ToUpperInvariant()
                Dim lProductName As String = lLicInf(1).ToUpperInvariant()
                Dim lKey As String = lLicInf(2)
                Dim lTimeStamp As String = lLicInf(3)

                ' The product field is matched against license product codes, and the client's key
                ' is what decrypts the license files.
                Dim lLicenseInfo As LicenseInfo = GetLicenseInfo(lKey, lProductName)

                If lLicenseInfo IsNot Nothing Then
                    ' The client timestamp is in ticks; a non-numeric value throws and ends in the
                    ' error 4 of the outer Catch.
                    Dim vTimeStamp As Date = New Date(CLng(lTimeStamp))
                    Dim vActiveLicenses As Dictionary(Of String, SessionInfo) = Nothing

                    If Not mActiveLicenses.TryGetValue(lProductName, vActiveLicenses) Then
                        vActiveLicenses = New Dictionary(Of String, SessionInfo)
                        mActiveLicenses.Add(lProductName, vActiveLicenses)
                    End If

                    ' A host that already holds a seat only has its session time refreshed, so
                    ' repeat requests never take a second seat; maintenance is not rechecked on
                    ' this path.
                    If vActiveLicenses.TryGetValue(lHost, lSessionInfo) Then
                        ' license already given to this client
                        lSessionInfo.TimeStamp = Now.ToUniversalTime
                    Else
                        ' check if maintenance is overdue for a seat
                        lLicenseInfo.Seats.Sort(New SortSeatsByMaintenance)

                        ' Seats are summed in the order set by SortSeatsByMaintenance until the
                        ' first block whose maintenance date is before the request time. Example:
                        ' blocks of 5 (valid) then 3 (expired) give vSeats 5 plus an error 2 text,
                        ' which a granted session still overwrites. If the expired block comes
                        ' first, vSeats stays 0 and error 2 is returned.
                        Dim vSeats As Integer = 0

                        For Each lSeatInfo As SeatInfo In lLicenseInfo.Seats
                            If vTimeStamp <= lSeatInfo.Maintenance Then
                                vSeats += lSeatInfo.Seats
                            Else
                                lReturn = "ERROR [" & 2 & "] Maintenance expired. (" & vTimeStamp.ToString("s").Substring(0, 10) & "," & lSeatInfo.Maintenance.ToString("s").Substring(0, 10) & ")"
                                log.Error(lReturn)
                                Exit For
                            End If
                        Next

                        ' license request can only be fulfilled if a seat is available
                        If vSeats > 0 Then
                            ' recover inactive licenses if no license is available
                            If vActiveLicenses.Count >= vSeats Then
                                RecoverLicenses(vActiveLicenses)
                            End If

                            ' Example: with 3 seats and 3 sessions, one of them idle for 500
                            ' minutes, RecoverLicenses drops that session, the count falls to 2
                            ' and this host gets the freed seat.
                            If vActiveLicenses.Count < vSeats Then
                                ' a license is available
                                lSessionInfo = New SessionInfo(lHost)
                                vActiveLicenses.Add(lHost, lSessionInfo)
                            Else
                                ' max user logins reached
                                lReturn = "ERROR [" & 1 & "] Maximum seats used. (" & vActiveLicenses.Count & "," & vSeats & ")"
                                log.Error(lReturn)
                            End If
                        End If
                    End If

                Else
                    lReturn = "ERROR [" & 3 & "] No license file found."
                    log.Error(lReturn)
                End If
            Else
                lReturn = "ERROR [" & 4 & "] Cannot decode request. (" & lLicInf.GetLength(0) & ")"
                log.Error(lReturn)
            End If

            ' Set only when a session was found or created; the encrypted licence then replaces
            ' any error text collected above.
            If lSessionInfo IsNot Nothing Then
                lReturn = CryptoService.ByteToHexStr(mCryptoService.Encrypt(modConstants.COMMKEY, _
                                                                            modConstants.COMMIV, _
                                                                            lSessionInfo.Licence))
            End If

        Catch ex As Exception
            ' Any exception from decoding, parsing or lookup is returned to the client as error 4
            ' with the exception text.
            log.Error(ex.ToString)
            lReturn = "ERROR [" & 4 & "] " & ex.ToString
        End Try

        Return lReturn
    End Function

    ''' <summary>
    ''' Returns the last known trial date for the specified product.
    ''' </summary>
    ''' <param name="Key">
    ''' Key
    ''' </param>
    ''' <param name="ProductCode">
    ''' Product code.
    ''' </param>
    ''' <param name="TrialFileName">
    ''' Name and path of the file to be read.
    ''' </param>
    ''' <returns>
    ''' The last known trial date for the specified product.
    ''' </returns>
    Private Function GetStoredTrialDate(ByVal Key As String, ByVal ProductCode As String, ByVal TrialFileName As String) As String
        Dim lReader As StreamReader = Nothing
        Dim lLine As String
        Dim lDecryptedLine As String
        Dim lFields As String()
        Dim lTrialDate As String = ""
        Dim lKey As Byte() = mCryptoService.HexStrToByte(Key)

        Try
            lReader = New StreamReader(TrialFileName, Encoding.UTF8)

            ' Each line is a hex-encoded record encrypted with the client's key and LICIV. The
            ' first line whose decrypted text begins with the product code, ignoring case, and has
            ' exactly two fields gives the date in ticks.
            Do
                lLine = lReader.ReadLine
                lDecryptedLine = mCryptoService.Decrypt(lKey, LICIV, mCryptoService.HexStrToByte(lLine))
                If lDecryptedLine.ToUpperInvariant().StartsWith(ProductCode.ToUpperInvariant()) Then
                    lFields = lDecryptedLine.Split(";"c)
                    If lFields.GetUpperBound(0) = 1 Then
                        lTrialDate = lFields(1)
                        Exit Do
                    End If
                End If
            Loop Until lReader.EndOfStream

        Catch ex As Exception
            ' A missing file or any line that throws stops the scan and is logged, so the caller
            ' gets the same empty result as for an unknown product.
            log.Error(ex)
        Finally
            If lReader IsNot Nothing Then lReader.Close()
        End Try

        Return lTrialDate
    End Function

    ''' <summary>
    ''' Trial handshake on a request of hash;product code;key. A hash equal to the hash of the fixed
    ''' marker text means a first request, which records the product's start ticks in trial.lic if
    ''' that file exists; later requests must carry the hash of the stored ticks. The reply is
    ''' always the encrypted pair ticks;hash(ticks), with ticks 0 when no trial date can be given.
    ''' </summary>
    Friend Function GetTrialLicense(ByVal LicenseRequest As String) As String
        Dim lReturn As String = "ERROR"
        Dim lDecryptMe As String

        Try
            Dim lLicInf As String() = mCryptoService.Decrypt(modConstants.COMMKEY, _
                                                             modConstants.COMMIV, _
                                                             mCryptoService.HexStrToByte(LicenseRequest)).Split(";"c)

            If lLicInf.GetLength(0) = 3 Then
                Dim lHash As String = lLicInf(0).ToUpperInvariant()
                Dim lProductCode As String = lLicInf(1).ToUpperInvariant()
                Dim lKey As String = lLicInf(2)
                Dim lTimeStamp As String = Nothing
                Dim lWriter As StreamWriter = Nothing

                Dim vKey As Byte() = mCryptoService.HexStrToByte(lKey)
                Dim lTrialFileName As String = Path.Combine(SettingsHandler.GetHandler.TrialFolder, "trial.lic")

                Dim vInitialRequestHash As String = mCryptoService.StringToHash("INITALTRIAL")

                If lHash = vInitialRequestHash Then
                    ' First login attempt
                    If File.Exists(lTrialFileName) Then
                        ' trial file already exists; check if the trial has started for the specified product
                        lTimeStamp = GetStoredTrialDate(lKey, lProductCode, lTrialFileName)

                        If lTimeStamp = "" Then
                            ' This product has not been used before.
                            Try
                                ' Opened in append mode so that records for other products stay in
                                ' the file; the new line uses the same key and LICIV that
                                ' GetStoredTrialDate decrypts with.
                                lWriter = New StreamWriter(lTrialFileName, True)
                                lTimeStamp = CStr(Now.Ticks())
                                lDecryptMe = lProductCode & ";" & lTimeStamp
                                Dim vEncryptMe As String = CryptoService.ByteToHexStr(mCryptoService.Encrypt(vKey, modConstants.LICIV, lDecryptMe))
                                lWriter.WriteLine(vEncryptMe)
                            Catch ex As Exception
                                log.Error(ex)
                            Finally
                                If lWriter IsNot Nothing Then lWriter.Close()
                            End Try
                        End If

                    Else
                        ' trial file not yet created
                        lTimeStamp = "0"
                    End If

                Else
                    ' Subsequent login attempts
                    lTimeStamp = GetStoredTrialDate(lKey, lProductCode, lTrialFileName)

                    ' The client proves it holds the original value by sending its hash; any
                    ' mismatch, such as an edited date, downgrades the reply to 0.
                    If mCryptoService.StringToHash(lTimeStamp) <> lHash Then
                        ' User attempts to change trial date
                        lTimeStamp = "0"
                    End If
                End If

                ' Sending the hash with the ticks lets the client return it as the first field of
                ' its next request.
                lReturn = CryptoService.ByteToHexStr(mCryptoService.Encrypt(COMMKEY, COMMIV, lTimeStamp & ";" & mCryptoService.StringToHash(lTimeStamp)))

            Else
                lReturn = "ERROR Invalid license request."
            End If

        Catch ex As Exception
            log.Error(ex.ToString)
            lReturn = "ERROR " & ex.ToString
        End Try

        Return lReturn
    End Function

    ''' <summary>
    ''' Frees the seat for a request of host;product;session GUID, but only when the GUID equals the
    ''' session stored for that host, so a stale or mismatched ID leaves the seat in place. Every
    ''' failure is swallowed and nothing is returned.
    ''' </summary>
    Friend Sub ReturnLicense(ByVal LicenseRequest As String)
        Try
            ' get host and product name from client
            Dim lLicInf As String() = mCryptoService.Decrypt(modConstants.COMMKEY, _
                                                             modConstants.COMMIV, _
                                                             mCryptoService.HexStrToByte(LicenseRequest)).Split(";"c)

            If lLicInf.GetLength(0) = 3 Then
                Dim lHost As String = lLicInf(0).ToUpperInvariant()
                Dim lProductName As String = lLicInf(1).ToUpperInvariant()
                Dim lSessionID As Guid = New Guid(lLicInf(2))

                Dim vLicence As SessionInfo = Nothing
                Dim vActiveLicences As Dictionary(Of String, SessionInfo) = Nothing

                If mActiveLicenses.TryGetValue(lProductName, vActiveLicences) AndAlso _
                    vActiveLicences.TryGetValue(lHost, vLicence) AndAlso _
                    vLicence.SessionID = lSessionID Then
                    ' remove client
                    vActiveLicences.Remove(lHost)
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Collects sessions idle longer than SESSIONTIMEOUT minutes (480, eight hours), measured in
    ''' UTC, then removes them in a second pass, since removing from a Dictionary while enumerating
    ''' its Values throws.
    ''' </summary>
    Private Sub RecoverLicenses(ByVal ActiveLicenses As Dictionary(Of String, SessionInfo))
        Dim lRecoverLic As New ArrayList

        ' check which license have to expire
        For Each vSessionInfo As SessionInfo In ActiveLicenses.Values
            Dim vTimeSpan As TimeSpan = Now().ToUniversalTime - vSessionInfo.TimeStamp

            If vTimeSpan.TotalMinutes > SESSIONTIMEOUT Then
                lRecoverLic.Add(vSessionInfo)
            End If
        Next

        ' remove expired licenses from active license list
        For Each vSessionInfo As SessionInfo In lRecoverLic
            ActiveLicenses.Remove(vSessionInfo.Host)
        Next
    End Sub

    ''' <summary>
    ''' Builds a text report for each cached product: its server, its machine ID, each seat block
    ''' with its maintenance date, and the count of sessions found under its product code in
    ''' mActiveLicenses.
    ''' </summary>
    Friend Function StatusInquiry() As String
        Dim lBuilder As New StringBuilder

        If mLicenseInfoCache IsNot Nothing AndAlso mLicenseInfoCache.Count > 0 Then
            For Each lLicenseInfo As LicenseInfo In mLicenseInfoCache.Values
                If lBuilder.Length > 0 Then lBuilder.AppendLine("--------------------------------------------------")
                lBuilder.Append("Product Name: ").AppendLine(lLicenseInfo.ProductName)
                lBuilder.Append("Server Name: ").AppendLine(lLicenseInfo.ServerName)
                lBuilder.Append("Machine ID: ").AppendLine(lLicenseInfo.MachineID)

                If lLicenseInfo.Seats.Count = 0 Then
                    lBuilder.AppendLine("Seats: 0")
                Else
                    For Each lSeatInfo As SeatInfo In lLicenseInfo.Seats
                        lBuilder.Append("Seats: ").Append(lSeatInfo.Seats)
                        lBuilder.Append(" - Mainenance: ").AppendLine(lSeatInfo.Maintenance.ToShortDateString)
                    Next
                End If

                Dim vUsedLicenses As Integer = 0
                Dim vActiveLicenses As Dictionary(Of String, SessionInfo) = Nothing
                If mActiveLicenses.TryGetValue(lLicenseInfo.ProductCode, vActiveLicenses) Then vUsedLicenses = vActiveLicenses.Count
                lBuilder.Append("Used Licenses: ").AppendLine(CStr(vUsedLicenses))
            Next
        Else
            ' The cache fills only when a GetLicense request triggers ReadLicenseFiles, hence the
            ' hint to run a client first.
            lBuilder.Append("No licenses found. Run client once to initalise license.")
        End If

        Return lBuilder.ToString()
    End Function

    ''' <summary>
    ''' Returns this computer's hardware fingerprint, the value a license entry's machine ID must
    ''' match, or an error 4 text.
    ''' </summary>
    Friend Function GetMachineID() As String
        Dim lReturn As String = "ERROR"

        Try
            lReturn = HardwareFingerprint.Value()
        Catch ex As Exception
            lReturn = "ERROR [" & 4 & "] " & ex.ToString
            log.Error(ex)
        End Try

        Return lReturn
    End Function

    ''' <summary>
    ''' Lazily creates the single handler; all state lives in this instance, so every remoting call
    ''' sees the same caches.
    ''' </summary>
    Friend Shared Function GetHandler() As LicenseHandler
        If sLicenseHandler Is Nothing Then sLicenseHandler = New LicenseHandler
        Return sLicenseHandler
    End Function

End Class
