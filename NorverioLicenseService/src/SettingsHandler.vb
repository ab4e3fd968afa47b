Imports System.IO
Imports System.Reflection

Imports Norverio.LicenseService.Interfaces

''' <summary>
''' Holds the service's settings, read once from Settings.xml beside the assembly, together with the
''' licence and trial folders, in one shared instance. Each constructor step runs in its own Try, so
''' a step that fails leaves only its own fields unset, and the later steps still run.
''' </summary>
Public Class SettingsHandler

    Private Shared mSettingsHandlerInstance As SettingsHandler

    Private mSettings As SettingsStore
    Private mLicenseFolder As String
    Private mTrialFolder As String
    Private mServiceName As String
    Private mLogPath As String
    Private mRemotePort As String
    ''' <summary>
    ''' Stays Nothing when the event source cannot be checked or created, and then every log write
    ''' in the constructor is skipped.
    ''' </summary>
    Private mEventLog As EventLog = Nothing

    Private Sub New()
        Try
            ' The source is registered with the Application log only on the first start on a
            ' machine; later starts find it and just open the log.
            If Not EventLog.SourceExists("Talratra.LicenseService", ".") Then
                EventLog.CreateEventSource(New EventSourceCreationData("Talratra.LicenseService", "Application"))
            End If
            mEventLog = New EventLog("Application", ".", "Talratra.LicenseService")
        Catch ex As Exception

        End Try

        Dim lSettingsFile As String
        Try
            lSettingsFile = Path.GetDirectoryName(Assembly.GetExecutingAssembly.Location)
            lSettingsFile = Path.Combine(lSettingsFile, "Settings.xml")
            If File.Exists(lSettingsFile) Then
                mSettings = New SettingsStore
                mSettings.ReadXml(lSettingsFile)

                For Each aRow As SettingsStore.SettingsRow In mSettings.Settings.Rows
                    ' Names match regardless of case, unknown names are ignored, and a repeated
                    ' name keeps its last value.
                    Select Case aRow.Name.ToUpperInvariant
                        Case "SERVICENAME"
                            mServiceName = aRow.Value
                        Case "LOGPATH"
                            ' Expansion happens only here, so a value such as %TEMP%\Logs is
                            ' stored as the full path.
                            mLogPath = Environment.ExpandEnvironmentVariables(aRow.Value)
                        Case "REMOTEPORT"
                            mRemotePort = aRow.Value
                    End Select
                Next
            End If
        Catch ex As Exception
            ' The message names the settings path, so a file that exists but cannot be read can be
            ' found in the event log.
            If mEventLog IsNot Nothing Then mEventLog.WriteEntry("Error 1: [SettingsFile:" & lSettingsFile & "]" & vbNewLine & ex.ToString)
        End Try

        Try
            mLicenseFolder = Path.GetDirectoryName(Assembly.GetExecutingAssembly.Location)
            mLicenseFolder = Path.Combine(mLicenseFolder, "LicenseFiles")
        Catch ex As Exception
            If mEventLog IsNot Nothing Then mEventLog.WriteEntry("Error 2: [LicenseFolder: " & mLicenseFolder & "]" & vbNewLine & ex.ToString)

        End Try

        Try
            mTrialFolder = System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData)
            ' The trial folder depends on ServiceName from the settings step; if ServiceName is
            ' Nothing, Path.Combine throws, Error 3 is logged, and mTrialFolder keeps the bare
            ' CommonApplicationData path.
            mTrialFolder = Path.Combine(mTrialFolder, mServiceName)
            If Not Directory.Exists(mTrialFolder) Then
                Directory.CreateDirectory(mTrialFolder)
            End If
        Catch ex As Exception
            If mEventLog IsNot Nothing Then mEventLog.WriteEntry("Error 3: [CommonApplicationDataPath:" & mTrialFolder & "][ServiceName:" & mServiceName & "]" & vbNewLine & ex.ToString)
        End Try

        ' A single entry records the resolved paths, so a wrong folder shows up in the event log.
        If mEventLog IsNot Nothing Then mEventLog.WriteEntry("SettingsInitalized " &
                                  "[SettingsFile:" & lSettingsFile & "]" &
                                  "[LicenseFolder: " & mLicenseFolder & "]" &
                                  "[TrialFolder:" & mTrialFolder & "]")
    End Sub

    ReadOnly Property ServiceName As String
        Get
            Return Me.mServiceName
        End Get
    End Property

    ReadOnly Property LogPath As String
        Get
            Return Me.mLogPath
        End Get
    End Property

    ReadOnly Property LicenseFolder As String
        Get
            Return Me.mLicenseFolder
        End Get
    End Property

    ReadOnly Property TrialFolder As String
        Get
            Return Me.mTrialFolder
        End Get
    End Property

    ReadOnly Property RemotePort As Int32
        Get
            ' Converted on every read: "8095" gives 8095, a missing setting gives 0, and
            ' non-numeric text throws InvalidCastException.
            Return CInt(Me.mRemotePort)
        End Get
    End Property

    ''' <summary>
    ''' The first call runs the constructor, which may create the event source and the trial folder;
    ''' every later call returns that same instance.
    ''' </summary>
    Public Shared Function GetHandler() As SettingsHandler
        If mSettingsHandlerInstance Is Nothing Then
            mSettingsHandlerInstance = New SettingsHandler
        End If
        Return mSettingsHandlerInstance
    End Function
End Class
