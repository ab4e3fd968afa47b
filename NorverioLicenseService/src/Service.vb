Imports System.ComponentModel
Imports System.Management
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp
Imports log4net

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class Service
    Inherits System.ServiceProcess.ServiceBase
    Private Shared ReadOnly log As ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Private mChannel As TcpServerChannel
    Private mLicenseServer As LicenseServer
    Private mRemoteObject As System.Runtime.Remoting.ObjRef

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist vom Komponenten-Designer erforderlich.
        InitializeComponent()

        Me.ServiceName = SettingsHandler.GetHandler.ServiceName

    End Sub

    Protected Overrides Sub OnStart(ByVal args() As String)
        Try
            Dim lSettings As SettingsHandler = SettingsHandler.GetHandler
            log4net.GlobalContext.Properties("LogPath") = lSettings.LogPath
            log4net.Config.XmlConfigurator.Configure(New IO.FileInfo(IO.Path.Combine(IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.Location), "log4net.config")))

            If log.IsInfoEnabled Then log.Info("Service startet!")
            If log.IsInfoEnabled Then log.Info("Settings.ServiceName : " & lSettings.ServiceName)
            If log.IsInfoEnabled Then log.Info("Settings.LogPath : " & lSettings.LogPath)
            If log.IsInfoEnabled Then log.Info("Settings.RemotePort : " & lSettings.RemotePort)

            InitRemotingServer()
        Catch ex As Exception
            If log.IsErrorEnabled Then log.Error(ex.ToString)
            EventLog.WriteEntry(ex.ToString)
            Throw
        End Try
    End Sub

    Protected Overrides Sub OnStop()
        If log.IsInfoEnabled Then log.Info("Service stopped!")

        If log.IsErrorEnabled Then log.Error("OnStop 1")
        RemotingServices.Disconnect(mLicenseServer)
        If log.IsErrorEnabled Then log.Error("OnStop 2")
        Me.mLicenseServer = Nothing
        If log.IsErrorEnabled Then log.Error("OnStop 3")
        ChannelServices.UnregisterChannel(Me.mChannel)
    End Sub

    Private Sub InitRemotingServer()
        Try

            Dim lPort As Integer = SettingsHandler.GetHandler.RemotePort
            Dim lProvider As BinaryServerFormatterSinkProvider = New BinaryServerFormatterSinkProvider
            lProvider.TypeFilterLevel = Runtime.Serialization.Formatters.TypeFilterLevel.Low
            Dim lProperties As IDictionary = New Hashtable
            lProperties.Item("port") = lPort
            lProperties.Item("name") = "NorverioLicenseServerChannel"

            mChannel = New Tcp.TcpServerChannel(lProperties, lProvider)
            ChannelServices.RegisterChannel(Me.mChannel, False)


            mLicenseServer = New LicenseServer
            mRemoteObject = RemotingServices.Marshal(mLicenseServer, "NorverioLicenseServer")

        Catch ex As Exception
            If log.IsErrorEnabled Then log.Error(ex.ToString)
            EventLog.WriteEntry(ex.ToString)
            Throw
        End Try
    End Sub

    'Der Haupteinstiegspunkt des Prozesses
    <System.MTAThread()> _
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Shared Sub Main()
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ' HINWEIS: Die Liste der Dienste enthält alle Dienste, die denselben
        ' Prozess verwenden wie dieses Programm und somit ausgeführt werden.
        ' Fügen Sie bei Verwendung von weiteren Diensten, die von diesem
        ' Dienst isoliert werden, zusätzliche Instanzen dieser Dienste in die Liste
        ' auf dieselbe Art und Weise hinzu, wie das hier geschehen ist.
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New Service}

        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    'Wird vom Komponenten-Designer benötigt
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Komponenten-Designer erforderlich.
    'Das Bearbeiten ist mit dem Komponenten-Designer möglich.
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
        Me.ServiceName = "Service1"
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
