''' <summary>
''' Starts the service in a process of its own, as the README starts it, from this folder, and
''' shows the window once: the window registers its client channel once per process.
''' </summary>
Public Class ServiceAndWindow
    Implements IDisposable

    ''' <summary>
    ''' One window shared by every test through the class fixture, so each test reads the text boxes
    ''' as frmMain_Load filled them.
    ''' </summary>
    Friend ReadOnly Window As frmMain
    ''' <summary>
    ''' mono-service writes the service's process ID into this file, and Dispose reads it back to
    ''' stop that process.
    ''' </summary>
    Private ReadOnly mLockFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "service.lock")

    Public Sub New()
        ' "-d:." together with the WorkingDirectory below makes the service run in the test output
        ' folder.
        Dim lStart As New ProcessStartInfo("mono-service", "-d:. -l:" & mLockFile & " NorverioLicenseService.exe")
        lStart.WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory
        lStart.UseShellExecute = False
        ' WaitForExit waits only for the launcher, so the service's port may not be listening yet;
        ' the loop below covers that gap.
        Process.Start(lStart).WaitForExit()

        ' The window opens a modal box when the service does not answer, so it waits for the port.
        For i As Integer = 1 To 100
            Try
                ' Opening and closing a connection at once is enough to show that the port
                ' listens; 100 tries 200 ms apart give about 20 seconds before the last
                ' SocketException is rethrown.
                Using lClient As New Net.Sockets.TcpClient("localhost", SettingsHandler.GetHandler.RemotePort)
                End Using
                Exit For
            Catch ex As Net.Sockets.SocketException
                If i = 100 Then Throw
                Threading.Thread.Sleep(200)
            End Try
        Next

        Window = New frmMain()
        Window.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Window.Close()
        Dim lService As Process = Process.GetProcessById(CInt(File.ReadAllText(mLockFile)))
        ' kill sends its default signal, and the WaitForExit below waits until that process has
        ' ended, so the port is free again.
        Process.Start("kill", CStr(lService.Id)).WaitForExit()
        lService.WaitForExit()
    End Sub
End Class

Public Class frmMainTests
    Implements IClassFixture(Of ServiceAndWindow)

    Private ReadOnly mWindow As frmMain

    Public Sub New(ByVal Fixture As ServiceAndWindow)
        mWindow = Fixture.Window
    End Sub

    <Fact>
    Public Sub SettingsTab_ShowsTheSettingsAndTheMachineIDOfTheService()
        Assert.Equal("NorverioLicenseService", mWindow.txtServiceName.Text)
        Assert.Equal("8095", mWindow.txtPort.Text)
        Assert.Equal(Environment.MachineName, mWindow.txtServerName.Text)
        ' 32 upper-case hex characters are the MD5 hex form that the service answers as its
        ' machine ID.
        Assert.Matches("^[0-9A-F]{32}$", mWindow.txtMachineID.Text)
        Assert.Equal(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LicenseFiles"), mWindow.txtLicenseFolder.Text)
        Assert.Equal("Logs", mWindow.txtLogFileFolder.Text)
    End Sub

    <Fact>
    Public Sub StatusInquiry_PutsEachAnswerUnderATimeStampOnTopOfTheEarlierOnes()
        mWindow.tcMain.SelectedTab = mWindow.tabStatus
        mWindow.btnStatusInquiry.PerformClick()
        mWindow.btnStatusInquiry.PerformClick()

        Dim lLines As String() = mWindow.txtStatus.Lines
        Dim lStatus As String = "No licenses found. Run client once to initalise license."
        ' Two inquiries give stamp, status, blank, stamp, status: five lines, newest first.
        Assert.Equal(5, lLines.Length)
        Assert.Matches("^\d{4}-\d\d-\d\dT\d\d:\d\d:\d\d$", lLines(0))
        Assert.Equal({lStatus, "", lStatus}, {lLines(1), lLines(2), lLines(4)})
        ' The sortable stamps compare correctly as text, so the top stamp is never earlier than
        ' the one below it.
        Assert.True(lLines(0) >= lLines(3))
    End Sub

End Class
