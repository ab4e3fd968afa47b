''' <summary>
''' The remote interface of the licence service; LicenseServer implements it and clients call it
''' through .NET Remoting.
''' </summary>
Public Interface ILicenseServer
    Function GetLicense(ByVal LicenseRequest As String) As String
    Sub ReturnLicense(ByVal LicenseRequest As String)
    Function StatusInquiry() As String
    Function GetTrialLicense(ByVal LicenseRequest As String) As String
    Function MachineID() As String
End Interface
