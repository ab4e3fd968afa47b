''' <summary>
''' Holds the key and IVs for encrypting client messages and license or trial records, plus the
''' session timeout in minutes.
''' </summary>
Module modConstants
    Friend COMMKEY As Byte() = New Byte() {0, 0, 0, 0, 0, 0, 0, 0, _
                                           0, 0, 0, 0, 0, 0, 0, 0, _
                                           0, 0, 0, 0, 0, 0, 0, 0}

    Friend COMMIV As Byte() = New Byte() {0, 0, 0, 0, 0, 0, 0, 0}

    Friend LICIV As Byte() = New Byte() {0, 0, 0, 0, 0, 0, 0, 0}

    Public Const SESSIONTIMEOUT As Integer = 480
End Module
