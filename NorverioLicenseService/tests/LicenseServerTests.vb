''' <summary>
''' Calls the service as a client product does: over .NET Remoting, on the port and under the name
''' that Service.OnStart publishes. The keys in modConstants are set to the tests' own first, and
''' licensed seats are put in the licence cache as if the licence check had passed.
''' </summary>
Public Class LicenseServerTests

    ''' <summary>
    ''' Path.Combine keeps an absolute LogPath as it is and puts a relative one under the test
    ''' folder.
    ''' </summary>
    Private Shared ReadOnly sLogFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, SettingsHandler.GetHandler.LogPath, "NorverioLicenseService.log")
    ''' <summary>
    ''' Shared fields are initialised in the order they are written, so sLogFile is already set when
    ''' StartService deletes the log; the service starts once for the whole class.
    ''' </summary>
    Private Shared ReadOnly sServer As ILicenseServer = StartService()
    ''' <summary>
    ''' 48 hex characters, which HexStrToByte turns into 24 bytes: the key that LicenseEntry
    ''' encrypts licence entries with, and that each request carries as its third field.
    ''' </summary>
    Private Shared ReadOnly sLicenseKey As String = "0123456789ABCDEFFEDCBA98765432100011223344556677"

    Private ReadOnly mCrypto As New CryptoService()
    Private ReadOnly mTrialFile As String = Path.Combine(SettingsHandler.GetHandler.TrialFolder, "trial.lic")

    Private Shared Function StartService() As ILicenseServer
        ' The keys are replaced before OnStart, because the requests built here and the service's
        ' own decoding both read these fields; the 24-byte key and the 8-byte IVs are the sizes
        ' TripleDES takes.
        modConstants.COMMKEY = New Byte() {1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15, 16, 17, 18, 19, 20, 21, 22, 23, 24}
        modConstants.COMMIV = New Byte() {8, 7, 6, 5, 4, 3, 2, 1}
        modConstants.LICIV = New Byte() {1, 3, 5, 7, 9, 11, 13, 15}
        ' Removing the old log means the log test reads only what this start and the later calls
        ' write.
        File.Delete(sLogFile)
        StartNewService()
        ' A client channel with no port only sends; it is registered only once, because shared
        ' initialisers run once per type.
        ChannelServices.RegisterChannel(New TcpClientChannel(), False)
        ' GetObject only builds a proxy, so the first remote call in a test is the first contact
        ' with the service.
        Return CType(Activator.GetObject(GetType(ILicenseServer), "tcp://localhost:" & SettingsHandler.GetHandler.RemotePort & "/NorverioLicenseServer"), ILicenseServer)
    End Function

    ''' <summary>
    ''' Starts a new Service as the service host does: through its OnStart.
    ''' </summary>
    Private Shared Sub StartNewService()
        ' OnStart is protected, so it is called through reflection; any exception it throws
        ' arrives wrapped in TargetInvocationException, which the port test depends on.
        GetType(Service).GetMethod("OnStart", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(New Service(), New Object() {New String() {}})
    End Sub

    Public Sub New()
        ' Each test starts with a new handler, no licence files and no trial file.
        GetType(LicenseHandler).GetField("sLicenseHandler", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, Nothing)
        ' Passing True deletes the folder together with every licence file in it.
        If Directory.Exists(SettingsHandler.GetHandler.LicenseFolder) Then Directory.Delete(SettingsHandler.GetHandler.LicenseFolder, True)
        File.Delete(mTrialFile)
    End Sub

    Private Function Request(ParamArray Fields As String()) As String
        ' The fields are joined with semicolons, TripleDES-encrypted with COMMKEY and COMMIV, and
        ' sent as upper-case hex.
        Return CryptoService.ByteToHexStr(mCrypto.Encrypt(modConstants.COMMKEY, modConstants.COMMIV, String.Join(";", Fields)))
    End Function

    Private Function Answer(ByVal EncodedAnswer As String) As String()
        ' Only encrypted answers can go through here: an ERROR text is not hex, so the tests
        ' compare those answers directly instead.
        Return mCrypto.Decrypt(modConstants.COMMKEY, modConstants.COMMIV, mCrypto.HexStrToByte(EncodedAnswer)).Split(";"c)
    End Function

    Private Function LicenseRequest(ByVal Host As String, ByVal ProductCode As String, ByVal TimeStamp As Date) As String
        ' The fourth field is the request time in ticks, which the service compares with the
        ' maintenance date.
        Return Request(Host, ProductCode, sLicenseKey, CStr(TimeStamp.Ticks))
    End Function

    Private Shared Sub AddLicensedSeats(ByVal ProductCode As String, ByVal Seats As Integer, ByVal Maintenance As Date)
        Dim lCache As New Dictionary(Of String, LicenseInfo)
        ' The cache is keyed by the upper-case product code; requests sent with prod1 still find
        ' this entry.
        lCache.Add(ProductCode, New LicenseInfo(ProductCode, "Product " & ProductCode, "LICENSED-SERVER", "LICENSED-ID"))
        ' The maintenance date is passed as ticks text, in the same form as the maintenance field
        ' of a licence entry.
        lCache(ProductCode).AddSeats(Guid.NewGuid(), Seats, CStr(Maintenance.Ticks))
        ' The new dictionary replaces the handler's whole cache; GetHandler here builds the fresh
        ' handler left by the constructor's reset.
        GetType(LicenseHandler).GetField("mLicenseInfoCache", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(LicenseHandler.GetHandler(), lCache)
    End Sub

    ''' <summary>
    ''' A licence file entry for another server, as the licence tool writes it: the encrypted fields
    ''' as hex.
    ''' </summary>
    Private Function LicenseEntry(ByVal ProductCode As String) As String
        ' The fields in order are product name, code, customer, server, machine ID, seats (5),
        ' maintenance ticks one year ahead, and a GUID.
        Dim lFields As String = "Product " & ProductCode & ";" & ProductCode & ";Customer;OTHER-SERVER;OTHER-ID;5;" & Date.Today.AddYears(1).Ticks & ";" & Guid.NewGuid().ToString()
        ' Licence entries are encrypted with the licence key and LICIV, not with COMMKEY.
        Return CryptoService.ByteToHexStr(mCrypto.Encrypt(mCrypto.HexStrToByte(sLicenseKey), modConstants.LICIV, lFields))
    End Function

    Private Shared Function Lines30(ByVal Hex As String) As String
        Dim lLines As New List(Of String)
        ' For example, 70 hex characters give lines of 30, 30 and 10 characters, and the shorter
        ' last line ends the entry.
        For i As Integer = 0 To Hex.Length - 1 Step 30
            lLines.Add(Hex.Substring(i, Math.Min(30, Hex.Length - i)))
        Next
        Return String.Join(vbNewLine, lLines)
    End Function

    Private Shared Sub WriteLicenseFile(ByVal Text As String)
        ' CreateDirectory does nothing when the folder already exists, and it recreates the folder
        ' after the constructor has deleted it.
        Directory.CreateDirectory(SettingsHandler.GetHandler.LicenseFolder)
        File.WriteAllText(Path.Combine(SettingsHandler.GetHandler.LicenseFolder, "customer.lic"), Text)
    End Sub

    <Fact>
    Public Sub OnStart_WritesTheLogIntoTheLogPathFolder()
        sServer.StatusInquiry()
        ' FileShare.ReadWrite lets the reader open the log while the running service may still
        ' hold it open for writing.
        Using lReader As New StreamReader(New FileStream(sLogFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            Dim lLog As String = lReader.ReadToEnd()
            Assert.Contains("Service startet!", lLog)
            Assert.Contains("Settings.RemotePort : 8095", lLog)
        End Using
    End Sub

    <Fact>
    Public Sub OnStart_FailsWhileThePortIsTaken()
        ' The service that the tests started holds RemotePort, so a second start cannot listen.
        Dim lError As TargetInvocationException = Assert.Throws(Of TargetInvocationException)(AddressOf StartNewService)
        ' The listening error is the inner exception of the reflection wrapper.
        Assert.IsType(Of System.Net.Sockets.SocketException)(lError.InnerException)
    End Sub

    <Fact>
    Public Sub MachineID_AnswersTheSameHardwareIdOnEveryCall()
        Dim lMachineID As String = sServer.MachineID()
        Assert.Matches("^[0-9A-F]{32}$", lMachineID)
        Assert.Equal(lMachineID, sServer.MachineID())
    End Sub

    <Fact>
    Public Sub StatusInquiry_ListsEachProductWithItsSeatsAndUsedLicenses()
        ' With no licence file and an empty cache, the service answers this fixed text.
        Assert.Equal("No licenses found. Run client once to initalise license.", sServer.StatusInquiry())
        Dim lMaintenance As Date = Date.Today.AddDays(30)
        AddLicensedSeats("PROD1", 2, lMaintenance)
        ' Even though the request uses lower-case prod1, it is counted as a used licence of PROD1.
        sServer.GetLicense(LicenseRequest("client-a", "prod1", Date.Now))

        Dim lStatus As String = sServer.StatusInquiry()
        Assert.Contains("Product Name: Product PROD1" & Environment.NewLine & "Server Name: LICENSED-SERVER" & Environment.NewLine & "Machine ID: LICENSED-ID", lStatus)
        ' The maintenance date is shown as a short date, so its format follows the current
        ' culture.
        Assert.Contains("Seats: 2 - Mainenance: " & lMaintenance.ToShortDateString, lStatus)
        Assert.Contains("Used Licenses: 1", lStatus)
    End Sub

    <Fact>
    Public Sub GetLicense_GivesEachHostASessionWhileSeatsAreFree()
        AddLicensedSeats("PROD1", 1, Date.Today.AddDays(30))
        Dim lSession As String() = Answer(sServer.GetLicense(LicenseRequest("client-a", "PROD1", Date.Now)))
        ' The host comes back upper-cased, and the second field must parse as a GUID: the session
        ' ID.
        Assert.Equal("CLIENT-A", lSession(0))
        Guid.Parse(lSession(1))

        ' The same host keeps its session; another one finds no free seat.
        Assert.Equal(lSession, Answer(sServer.GetLicense(LicenseRequest("client-a", "PROD1", Date.Now))))
        ' A second host on a one-seat licence is refused with error 1 as plain text, not
        ' encrypted.
        Assert.Equal("ERROR [1] Maximum seats used. (1,1)", sServer.GetLicense(LicenseRequest("client-b", "PROD1", Date.Now)))
    End Sub

    <Fact>
    Public Sub GetLicense_RefusesARequestAfterTheMaintenanceDate()
        AddLicensedSeats("PROD1", 1, New Date(2026, 1, 31))
        ' A request dated 1 Feb 2026 against maintenance ending 31 Jan 2026 is refused after one
        ' day; the message shows the request date, then the maintenance date, as yyyy-MM-dd.
        Assert.StartsWith("ERROR [2] Maintenance expired. (2026-02-01,2026-01-31)", sServer.GetLicense(LicenseRequest("client-a", "PROD1", New Date(2026, 2, 1))))
    End Sub

    <Fact>
    Public Sub GetLicense_RefusesWithoutLicenseFileUndecodableRequestsAndLicensesForAnotherServer()
        Assert.Equal("ERROR [3] No license file found.", sServer.GetLicense(LicenseRequest("client-a", "PROD1", Date.Now)))
        ' A request of three fields, without the time stamp, cannot be decoded.
        Assert.Equal("ERROR [4] Cannot decode request. (3)", sServer.GetLicense(Request("client-a", "PROD1", sLicenseKey)))
        ' Text that is not hex fails before decryption and also gives error 4.
        Assert.StartsWith("ERROR [4] ", sServer.GetLicense("not hex"))

        WriteLicenseFile(Lines30(LicenseEntry("PROD1")))
        ' An entry for another server is loaded and listed with 0 seats, and a request against it
        ' answers a bare ERROR.
        Assert.Equal("ERROR", sServer.GetLicense(LicenseRequest("client-a", "PROD1", Date.Now)))
        Assert.Contains("Server Name: OTHER-SERVER" & Environment.NewLine & "Machine ID: OTHER-ID" & Environment.NewLine & "Seats: 0", sServer.StatusInquiry())
    End Sub

    <Fact>
    Public Sub LicenseFile_JoinsThe30CharacterLinesOfEachEntry()
        ' Short lines before an entry are skipped; an entry ends at a shorter line, an empty line
        ' or the end of the file.
        WriteLicenseFile("License" & vbNewLine & Lines30(LicenseEntry("PROD1")) & vbNewLine & vbNewLine &
                         Lines30(LicenseEntry("PROD2")))
        sServer.GetLicense(LicenseRequest("client-a", "PROD1", Date.Now))
        sServer.GetLicense(LicenseRequest("client-a", "PROD2", Date.Now))

        Dim lStatus As String = sServer.StatusInquiry()
        ' Both products appear only if the header line, the empty separator line and the
        ' 30-character split were all handled.
        Assert.Contains("Product Name: Product PROD1", lStatus)
        Assert.Contains("Product Name: Product PROD2", lStatus)
    End Sub

    <Fact>
    Public Sub ReturnLicense_FreesTheSeatOfTheReturnedSession()
        AddLicensedSeats("PROD1", 1, Date.Today.AddDays(30))
        Dim lSession As String() = Answer(sServer.GetLicense(LicenseRequest("client-a", "PROD1", Date.Now)))

        ' Returning a session ID the host was never given frees nothing, so the seat stays taken.
        sServer.ReturnLicense(Request("client-a", "PROD1", Guid.NewGuid().ToString()))
        Assert.StartsWith("ERROR [1] ", sServer.GetLicense(LicenseRequest("client-b", "PROD1", Date.Now)))

        ' Only the session ID from the earlier answer releases the seat.
        sServer.ReturnLicense(Request("client-a", "PROD1", lSession(1)))
        Assert.Equal("CLIENT-B", Answer(sServer.GetLicense(LicenseRequest("client-b", "PROD1", Date.Now)))(0))
    End Sub

    <Fact>
    Public Sub GetTrialLicense_StartsTheTrialOnceAndAnswersItsDate()
        ' The hash of INITALTRIAL is what a client sends before it holds a trial date.
        Dim lInitialHash As String = mCrypto.StringToHash("INITALTRIAL")
        ' The trial file must exist, even if empty, for a trial to start; without it the answer is
        ' the zero date, as the next test shows.
        File.WriteAllText(mTrialFile, "")

        Dim lTrial As String() = Answer(sServer.GetTrialLicense(Request(lInitialHash, "prod1", sLicenseKey)))
        ' The answer holds the start ticks and the MD5 of those ticks, so the client can detect a
        ' changed date.
        Assert.Equal(mCrypto.StringToHash(lTrial(0)), lTrial(1))
        ' The trial starts at the moment of the first request.
        Assert.InRange(New Date(CLng(lTrial(0))), Date.Now.AddMinutes(-1), Date.Now)
        ' The known hash, and even the initial hash again, return the same date: the trial starts
        ' only once per product, and prod1 and PROD1 count as the same product.
        Assert.Equal(lTrial, Answer(sServer.GetTrialLicense(Request(lTrial(1), "PROD1", sLicenseKey))))
        Assert.Equal(lTrial, Answer(sServer.GetTrialLicense(Request(lInitialHash, "PROD1", sLicenseKey))))
        File.Delete(mTrialFile)
    End Sub

    <Fact>
    Public Sub GetTrialLicense_KeepsADatePerProductAndAnswersZeroWhenTheDateWasChanged()
        Dim lInitialHash As String = mCrypto.StringToHash("INITALTRIAL")
        ' The zero date with its hash stands for no trial.
        Dim lZero As String() = {"0", mCrypto.StringToHash("0")}
        Assert.Equal(lZero, Answer(sServer.GetTrialLicense(Request(lInitialHash, "PROD1", sLicenseKey))))

        File.WriteAllText(mTrialFile, "")
        Dim lTrial1 As String() = Answer(sServer.GetTrialLicense(Request(lInitialHash, "PROD1", sLicenseKey)))
        ' The pause makes the two start times differ in ticks.
        Threading.Thread.Sleep(20)
        Dim lTrial2 As String() = Answer(sServer.GetTrialLicense(Request(lInitialHash, "PROD2", sLicenseKey)))
        Assert.NotEqual(lTrial1(0), lTrial2(0))
        Assert.Equal(lTrial1, Answer(sServer.GetTrialLicense(Request(lTrial1(1), "PROD1", sLicenseKey))))
        Assert.Equal(lTrial2, Answer(sServer.GetTrialLicense(Request(lTrial2(1), "PROD2", sLicenseKey))))

        ' A hash that belongs to another product's date counts as a changed date, so the answer is
        ' zero.
        Assert.Equal(lZero, Answer(sServer.GetTrialLicense(Request(lTrial2(1), "PROD1", sLicenseKey))))
        ' A request of only two fields gets a plain error text back.
        Assert.Equal("ERROR Invalid license request.", sServer.GetTrialLicense(Request(lInitialHash, "PROD1")))
        File.Delete(mTrialFile)
    End Sub

End Class
