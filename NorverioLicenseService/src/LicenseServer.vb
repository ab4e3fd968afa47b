Imports Norverio.LicenseService.Interfaces
Imports log4net

''' <summary>
''' Remoting endpoint for ILicenseServer. Each method logs debug markers and forwards to the single
''' LicenseHandler from GetHandler, so all clients share one set of caches and sessions.
''' </summary>
Public Class LicenseServer
    Inherits MarshalByRefObject
    Implements ILicenseServer

    Private Shared ReadOnly log As ILog = LogManager.GetLogger(Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Public Function GetLicense(ByVal LicenseRequest As String) As String Implements ILicenseServer.GetLicense
        If log.IsDebugEnabled Then log.Debug("[Start]")
        ' The result is either the hex-encoded encrypted licence or an ERROR text built by the
        ' handler.
        GetLicense = LicenseHandler.GetHandler.GetLicense(LicenseRequest)
        If log.IsDebugEnabled Then log.Debug("[End]")
    End Function

    Public Sub ReturnLicense(ByVal LicenseRequest As String) Implements ILicenseServer.ReturnLicense
        If log.IsDebugEnabled Then log.Debug("[Start]")
        LicenseHandler.GetHandler.ReturnLicense(LicenseRequest)
        If log.IsDebugEnabled Then log.Debug("[End]")
    End Sub

    Public Function StatusInquiry() As String Implements ILicenseServer.StatusInquiry
        If log.IsDebugEnabled Then log.Debug("[Start]")
        StatusInquiry = LicenseHandler.GetHandler.StatusInquiry()
        If log.IsDebugEnabled Then log.Debug("[End]")
    End Function

    Public Function GetTrialLicense(ByVal LicenseRequest As String) As String Implements ILicenseServer.GetTrialLicense
        If log.IsDebugEnabled Then log.Debug("[Start]")
        GetTrialLicense = LicenseHandler.GetHandler.GetTrialLicense(LicenseRequest)
        If log.IsDebugEnabled Then log.Debug("[End]")
    End Function

    ''' <summary>
    ''' Returning Nothing gives this MarshalByRefObject an infinite remoting lease, so the server
    ''' object is not collected between client calls.
    ''' </summary>
    Public Overloads Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function

    Public Function MachineID() As String Implements ILicenseServer.MachineID
        If log.IsDebugEnabled Then log.Debug("[Start]")
        MachineID = LicenseHandler.GetHandler.GetMachineID()
        If log.IsDebugEnabled Then log.Debug("[End]")
    End Function

End Class
