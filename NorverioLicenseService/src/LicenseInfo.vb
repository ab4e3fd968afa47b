''' <summary>
''' Collects, for one product code, the server name and machine ID from the first license entry
''' seen, plus the seat blocks of every accepted entry. GetLicense sums these blocks to count
''' available seats, and StatusInquiry lists them.
''' </summary>
Friend Class LicenseInfo

    Private mProductCode As String
    Private mProductName As String
    Private mServerName As String
    Private mMachineID As String
    Private mMaintenance As Date
    ''' <summary>
    ''' GUIDs of license entries already accepted, so each entry contributes its seats once.
    ''' </summary>
    Private mLicenceIDList As List(Of Guid) = New List(Of Guid)
    Private _Seats As List(Of SeatInfo) = New List(Of SeatInfo)

    Friend Sub New(ByVal ProductCode As String, _
                   ByVal ProductName As String, _
                   ByVal ServerName As String, _
                   ByVal MachineID As String)
        mProductCode = ProductCode
        mProductName = ProductName
        mServerName = ServerName
        mMachineID = MachineID
    End Sub

    Public ReadOnly Property ProductCode() As String
        Get
            Return mProductCode
        End Get
    End Property

    Public ReadOnly Property ProductName() As String
        Get
            Return mProductName
        End Get
    End Property

    Public ReadOnly Property ServerName() As String
        Get
            Return mServerName
        End Get
    End Property

    Public ReadOnly Property MachineID() As String
        Get
            Return mMachineID
        End Get
    End Property

    Friend ReadOnly Property Seats As List(Of SeatInfo)
        Get
            Return _Seats
        End Get
    End Property

    Friend Sub AddSeats(ByVal LicenceID As Guid, _
                        ByVal Seats As Integer, _
                        ByVal Maintenance As String)
        ' Re-reading the license folder calls this again for known entries; a repeated GUID is
        ' ignored, so the seat totals do not grow.
        If Not mLicenceIDList.Contains(LicenceID) Then
            mLicenceIDList.Add(LicenceID)
            Me.Seats.Add(New SeatInfo(Seats, Maintenance))
        End If
    End Sub

End Class
