Imports Norverio.LicenseService.Interfaces
Imports System.Runtime.Remoting.Channels.Tcp
Imports System.Runtime.Remoting.Channels
Imports System.ServiceProcess
Imports System.Net

Public Class frmMain

    Private mLicenseServer As ILicenseServer
    Private mChannel As TcpClientChannel
    Private mSettings As SettingsHandler = SettingsHandler.GetHandler

    Public Sub New()
        InitializeComponent()
        ' The window icon is made from the handle of the bitmap resource.
        Icon = System.Drawing.Icon.FromHandle(My.Resources.license_key.GetHicon)
    End Sub

    Private Sub frmMain_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        txtServiceName.Text = mSettings.ServiceName
        txtServerName.Text = My.Computer.Name
        txtLogFileFolder.Text = mSettings.LogPath
        txtLicenseFolder.Text = mSettings.LicenseFolder
        txtPort.Text = CStr(mSettings.RemotePort)
        Try
            InitLicenseServer()
            ' GetObject only builds a proxy and does not contact the server, so a missing or
            ' blocked service first fails here, on the MachineID read.
            txtMachineID.Text = mLicenseServer.MachineID
        Catch ex As Exception
            txtMachineID.Text = "Service not available."
            MessageBox.Show("Can't connect with the LicenseService. Please ensure that the service is available and that it is not blocked by the firewall." + vbNewLine + vbNewLine + "Internal message: " + ex.Message, "LicenseManager - Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try


    End Sub

    Private Sub InitLicenseServer()
        ' The guard keeps the channel from being registered twice, because registering a second
        ' channel with the same name throws.
        If mLicenseServer Is Nothing Then
            ' The URL always targets the local host's DNS name, with the port taken from settings.
            Dim hostName As String = Dns.GetHostName
            Dim port As Integer = SettingsHandler.GetHandler.RemotePort

            ' Instantiate the channel using a IDictionary.
            Dim properties As IDictionary = New Hashtable()
            Dim binaryProviders As New BinaryClientFormatterSinkProvider()

            ' Set the IDictionary properties.
            properties("port") = 0
            ' Port 0 means this client channel does not listen on a fixed port.
            properties("name") = "NorverioLicenseServerChannel"
            ' Instantiate the channel using the IDictionary.
            mChannel = New TcpClientChannel(properties, binaryProviders)

            ' Register the channel.
            ChannelServices.RegisterChannel(mChannel, False)

            ' Register as client for remote object and instantiate the object
            Dim serverUrl As String = "tcp://" + hostName + ":" + Trim(Str(port)) + "/NorverioLicenseServer"
            mLicenseServer = Activator.GetObject(GetType(ILicenseServer), serverUrl)
        End If
    End Sub

    Private Sub btnStatusInquiry_Click(sender As System.Object, e As System.EventArgs) Handles btnStatusInquiry.Click
        Try
            InitLicenseServer()
            ' Each answer is prepended under a sortable timestamp, so the newest is on top. The
            ' empty case avoids trailing blank lines.
            If txtStatus.Text = "" Then
                txtStatus.Text = Date.Now.ToString("s") + vbNewLine + mLicenseServer.StatusInquiry()
            Else
                txtStatus.Text = Date.Now.ToString("s") + vbNewLine + mLicenseServer.StatusInquiry() + vbNewLine + vbNewLine + txtStatus.Text
            End If
        Catch ex As Exception
            MessageBox.Show("Can't connect with the LicenseService. Please ensure that the service is available and that it is not blocked by the firewall." + vbNewLine + vbNewLine + "Internal message: " + ex.Message, "LicenseManager - Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub btnRestartService_Click(sender As System.Object, e As System.EventArgs) Handles btnRestartService.Click
        Try
            Cursor.Current = Cursors.WaitCursor

            Using myServiceController As New System.ServiceProcess.ServiceController(SettingsHandler.GetHandler.ServiceName)

                ' Only Running and Stopped are handled. Pending or paused states end with a
                ' message and no change.
                Select Case myServiceController.Status
                    Case ServiceProcess.ServiceControllerStatus.Running
                        myServiceController.[Stop]()
                        ' Start throws unless the service is already stopped, so this waits on the UI
                        ' thread, at most 30 seconds; a service that is still stopping then ends in the Catch.
                        myServiceController.WaitForStatus(ServiceProcess.ServiceControllerStatus.Stopped, TimeSpan.FromSeconds(30))
                        myServiceController.Start()
                    Case ServiceProcess.ServiceControllerStatus.Stopped
                        ' A stopped service is simply started, and the success message below still
                        ' says restarted.
                        myServiceController.Start()
                    Case Else
                        MsgBox("Cannot restart license service. Please use windows administrative tools to restart service.")
                        Exit Sub
                End Select
            End Using
            Cursor.Current = Cursors.Default
            MsgBox(SettingsHandler.GetHandler.ServiceName + " was successfully restarted.")

        Catch ex As Exception
            ' Errors from Stop, Start or the timed-out wait, such as missing rights, all end here
            ' as a plain message box.
            MsgBox(ex.Message)
        End Try
    End Sub
End Class
