''' <summary>
''' Records one client session. Construction assigns a new random Guid and the current UTC time.
''' TimeStamp stays writable so callers can refresh it, and Licence joins the host and the Guid with
''' a semicolon, as host;guid.
''' </summary>
Friend Class SessionInfo

    Private mHost As String
    Private mSessionID As Guid

    Friend Sub New(ByVal Host As String)
        MyBase.New()
        Me.mSessionID = Guid.NewGuid
        Me.TimeStamp = Now.ToUniversalTime
        Me.mHost = Host
    End Sub

    Friend ReadOnly Property Host As String
        Get
            Return Me.mHost
        End Get
    End Property

    Friend ReadOnly Property SessionID As Guid
        Get
            Return Me.mSessionID
        End Get
    End Property

    Friend Property TimeStamp As Date

    Friend ReadOnly Property Licence As String
        Get
            Return Me.mHost + ";" + Me.mSessionID.ToString
        End Get
    End Property
End Class
