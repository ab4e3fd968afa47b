' Loads settings from Settings.xml beside the executing assembly and exposes them through one
' lazily created shared instance, which callers reach through GetHandler because the constructor
' is private. The constructor reads each dataset row once. The license folder is always the
' LicenseFiles subfolder of the assembly directory, whether or not the XML exists.
Imports System.Reflection
Imports System.IO
Imports Norverio.LicenseService.Interfaces

Public Class SettingsHandler
    ''' <summary>
    ''' Holds the instance created on the first GetHandler call, which later calls reuse.
    ''' </summary>
    Private Shared mSettingsHandlerInstance As SettingsHandler
    Private mSettings As SettingsStore
    Private mLicenseFolder As String
    Private mServiceName As String
    Private mLogPath As String
    Private mRemotePort As String

    Private Sub New()
        Dim settingsPath As String = Path.GetDirectoryName([Assembly].GetExecutingAssembly().Location)
        settingsPath = Path.Combine(settingsPath, "Settings.xml")
        ' If the file is absent, ServiceName, LogPath and the port text all stay Nothing.
        If File.Exists(settingsPath) Then
            mSettings = New SettingsStore()
            mSettings.ReadXml(settingsPath)
            For Each aSetting As SettingsStore.SettingsRow In mSettings.Settings.Rows
                ' Names match case-insensitively, so "logPath" and "LOGPATH" both work. Unknown
                ' names are ignored, and a repeated name keeps the last row's value.
                Select Case aSetting.Name.ToUpperInvariant
                    Case "SERVICENAME"
                        mServiceName = aSetting.Value
                    Case "LOGPATH"
                        mLogPath = Environment.ExpandEnvironmentVariables(aSetting.Value)
                    Case "REMOTEPORT"
                        mRemotePort = aSetting.Value
                End Select
            Next
        End If

        mLicenseFolder = Path.GetDirectoryName([Assembly].GetExecutingAssembly().Location)
        mLicenseFolder = Path.Combine(mLicenseFolder, "LicenseFiles")
    End Sub

    Public ReadOnly Property ServiceName As String
        Get
            Return mServiceName
        End Get
    End Property

    Public ReadOnly Property LogPath As String
        Get
            Return mLogPath
        End Get
    End Property

    Public ReadOnly Property RemotePort As Integer
        Get
            ' The text is converted on every read, so non-numeric text such as "80a" throws
            ' InvalidCastException.
            Return CInt(mRemotePort)
        End Get
    End Property

    Public Shared Function GetHandler() As SettingsHandler
        If mSettingsHandlerInstance Is Nothing Then
            mSettingsHandlerInstance = New SettingsHandler()
        End If
        Return mSettingsHandlerInstance
    End Function

    Public ReadOnly Property LicenseFolder As String
        Get
            Return mLicenseFolder
        End Get
    End Property

End Class
