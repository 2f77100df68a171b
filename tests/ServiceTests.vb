Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading.Tasks

''' <summary>
''' The file importer service's intervals, through its own timer handler and the members it
''' calls, against the web-service replacement.
''' </summary>
Public Class ServiceTests
    Implements IDisposable

    ''' <summary>
    ''' Built after Reset and switched off at once, so no timer interval starts before a test asks
    ''' for one.
    ''' </summary>
    Private m_objService As MELBETIXFileImporter.FileImport

    Public Sub New()
        Reset()
        m_objService = New MELBETIXFileImporter.FileImport
        Member(m_objService, "tmrFileImport").Enabled = False
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Disabled again because OnStart or an interval run may have turned the timer back on.
        Member(m_objService, "tmrFileImport").Enabled = False
        m_objService.Dispose()
    End Sub

    Private Sub RunInterval()
        ' The elapsed handler is called directly with no sender or event data. Afterwards the
        ' timer is switched off so it cannot fire by itself, while the Interval the run chose
        ' stays for the test to read.
        CallPrivate(m_objService, "tmrFileImport_Elapsed", Nothing, Nothing)
        Member(m_objService, "tmrFileImport").Enabled = False
    End Sub

    <Fact>
    Public Sub StartRunsIntervalsThatSyncAndSleepAndStopEndsThem()
        WriteIni(Work("watched"), "General/url=" & BaseUrl & "/stale.asp")

        ' OnStart gets an empty argument array and must enable the timer; OnStop must disable it
        ' again before one interval is run by hand.
        CallPrivate(m_objService, "OnStart", New Object() {New String() {}})
        Assert.True(Member(m_objService, "tmrFileImport").Enabled)
        CallPrivate(m_objService, "OnStop")
        Assert.False(Member(m_objService, "tmrFileImport").Enabled)
        RunInterval()

        Dim strLog As String = ReadLog("FileImport")
        ' Splitting on a rule of 50 asterisks and subtracting one counts how often that rule
        ' appears; the log must hold exactly two.
        Assert.Equal(2, strLog.Split({New String("*"c, 50)}, StringSplitOptions.None).Length - 1)
        Assert.Contains("Starting interval", strLog)
        Assert.Contains("Interval complete - Sleeping for 15 minutes", strLog)
        ' 15 minutes in milliseconds, 900000, the sleep the log line reports.
        Assert.Equal(15 * 60000, Member(m_objService, "tmrFileImport").Interval)
        ' The url written as stale.asp must have been replaced by the sync during the interval.
        Assert.Equal(BaseUrl & "/insertdoc.asp", New MELBETIXFileImporter.IniFile(IniPath).GetString("General", "url", ""))
    End Sub

    ''' <summary>
    ''' Start and end are minute offsets passed through Clock to give the Start and End values, and
    ''' the interval is in minutes. The expected sleep is also in minutes, along with whether now
    ''' falls inside the window. With the window 60 to 120 minutes ahead, a zero interval expects 60
    ''' minutes and an interval of 15 expects 61.
    ''' </summary>
    <Theory>
    <InlineData(-60, -120, 15, 15, True)>
    <InlineData(60, 120, 15, 61, False)>
    <InlineData(-120, -60, 15, 1321, False)>
    <InlineData(-60, -120, 0, 1380, True)>
    <InlineData(60, 120, 0, 60, False)>
    Public Sub SleepDurationOverItsWindows(ByVal intStart As Integer, ByVal intEnd As Integer, ByVal intInterval As Integer, ByVal intMinutes As Integer, ByVal blnInside As Boolean)
        ' Waits past the minute boundary when it is near, so the clock cannot roll into the next
        ' minute between writing Start and End and the code reading the time.
        If DateTime.Now.Second > 55 Then Threading.Thread.Sleep(6000)
        WriteIni(Work("watched"), "General/Start=" & Clock(intStart), "General/End=" & Clock(intEnd), "General/Interval=" & intInterval)
        Dim objIni As New MELBETIXFileImporter.IniFile(IniPath)

        ' The expected value is a Long in milliseconds; 1321 minutes, for example, is 79260000.
        Assert.Equal(CLng(intMinutes) * 60000, CallPrivate(m_objService, "SleepDuration", objIni))
        Assert.Equal(blnInside, CallPrivate(m_objService, "IsInInterval", objIni))
    End Sub

    <Fact>
    Public Sub AnInvalidIniIsLoggedMailedAndTheNextIntervalStillSet()
        ' A blank Folder makes the INI invalid before any import runs.
        WriteIni(Work("watched"), "Folder1/Folder=")

        RunInterval()

        Assert.Contains("(100) System.Exception: System.Exception: Error reading INI file." & vbCrLf & "Folder cannot be blank for Folder1.", ReadLog("FileImport"))
        Assert.Equal(1, Mails.Length)
        ' Even though reading the INI failed, the run still sets the next interval to 15 minutes.
        Assert.Equal(15 * 60000, Member(m_objService, "tmrFileImport").Interval)
    End Sub

    <Fact>
    Public Sub NoFoldersIsLoggedTheSameWay()
        ' No folder is given, which the log reports as a folder count of 0.
        WriteIni(Nothing)

        RunInterval()

        Assert.Contains("(100) System.Exception: System.Exception: Error reading INI file." & vbCrLf & "Folders cannot be 0.", ReadLog("FileImport"))
        ' Here the next run is only 30000 ms, 30 seconds, away, not the 15 minutes seen when a
        ' folder is blank.
        Assert.Equal(30000, Member(m_objService, "tmrFileImport").Interval)
    End Sub

    <Fact>
    Public Sub AnIncompleteSyncReplyLeavesTheIniAsItWas()
        ' A local listener answers the sync with a url list holding only ids 0 and 47. SyncURL
        ' still reports success, yet the INI must stay byte for byte as written.
        Dim objListener As HttpListener = Serve(18092, "<urls><url id=""0"">" & BaseUrl & "/other.asp</url><url id=""47"">" & BaseUrl & "/other.asp</url></urls>")
        WriteIni(Work("watched"), "Sync/url=http://127.0.0.1:18092/sync")
        Dim strWritten As String = File.ReadAllText(IniPath)

        Assert.True(m_objService.SyncURL(New MELBETIXFileImporter.IniFile(IniPath)))

        ' Stopping the listener also ends its loop, through the exception GetContext then throws.
        objListener.Stop()
        Assert.Equal(strWritten, File.ReadAllText(IniPath))
    End Sub

    <Fact>
    Public Sub ASiteThatFailsTheTestIsACommunicationError()
        Dim strFolder As String = Work("watched")
        ' A file is waiting here, so the empty store shows that the failed site test kept anything
        ' from being uploaded.
        File.WriteAllText(Path.Combine(strFolder, "05_a.pdf"), "content")
        WriteIni(strFolder, "General/TestURL=" & BaseUrl & "/down.html")

        RunInterval()

        Assert.Contains("Communication Error - There was a communication error", ReadLog("FileImport"))
        Assert.Single(Mails)
        Assert.Empty(Directory.GetFiles(StoreDir, "doc*"))
    End Sub

    <Fact>
    Public Sub AFolderThatCannotBeReadIsLoggedAndMailed()
        ' A folder path whose files cannot be listed, so reading the folder fails.
        WriteIni("/proc/melbetix")

        RunInterval()

        Assert.Contains("Communication Error - There was an error accessing the files in the specified network directory.", ReadLog("FileImport"))
        Assert.Contains("There was an error accessing the files", Assert.Single(Mails))
    End Sub

    <Fact>
    Public Sub ErrorsAreMailedWithTheDecryptedAccountAndStatusOnlyAtLevelOne()
        ' At level 0 only error statuses are mailed.
        WriteIni(Work("watched"), "E-mail/Level=0")
        Dim objLogger As New MELBETIXFileImporter.Logger
        objLogger.objIniFile = New MELBETIXFileImporter.IniFile(IniPath)

        ' A plain status and a success message are logged without any mail at this level.
        objLogger.LogStatus("Just status", False)
        objLogger.LogError(0, "Successfully imported file: a")
        Assert.Empty(Mails)
        ' An error status is mailed once. The mail carries the INI's account decrypted into CDATA,
        ' and the text, resolution, file and detail each on its own labelled line.
        objLogger.LogStatus("It failed", True, "Do this", "a.pdf", "details")
        Assert.Single(Mails)
        Assert.Contains("<uid><![CDATA[user1]]></uid><pwd><![CDATA[secret]]></pwd>", Mails(0))
        Assert.Contains("It failed" & vbCrLf & "Resolution: Do this" & vbCrLf & "File: a.pdf" & vbCrLf & "Detail: details", Mails(0))

        ' The logger keeps its earlier IniFile object, so the new level can only take effect if
        ' the setting is read from the file at each call.
        WriteIni(Work("watched"), "E-mail/Level=1")
        ' At level 1 a success message sends a status mail as well.
        objLogger.LogError(0, "Successfully imported file: a")
        Assert.Equal(2, Mails.Length)
        Assert.Contains("MELBETIX File Import: - Status", String.Join("", Mails))
    End Sub

    <Fact>
    Public Sub AFailedMailIsLoggedNotRaised()
        ' The mail url points at a path the server answers as not found.
        WriteIni(Work("watched"), "E-mail/url=" & BaseUrl & "/nomail.asp")
        Dim objLogger As New MELBETIXFileImporter.Logger
        objLogger.objIniFile = New MELBETIXFileImporter.IniFile(IniPath)

        ' No exception escapes LogStatus; the failure shows up only in the log.
        objLogger.LogStatus("It failed", True)

        Assert.Contains("Error sending e-mail. System.Exception: Error emailing Not found: /nomail.asp", ReadLog("FileImport"))
    End Sub

    <Fact>
    Public Sub RequestsGoThroughTheProxyOfIWMProxyIni()
        Dim colRequests As New Collections.Generic.List(Of String)
        Dim objProxy As TcpListener = Proxy(18093, colRequests)
        ' The proxy settings come from IWMProxy.ini in the program folder and are read by the
        ' shared InitProxy call below.
        File.WriteAllText(Path.Combine(AppDir, "IWMProxy.ini"), "[Proxy]" & vbCrLf & "User=proxyuser" & vbCrLf & "Password=proxypw" & vbCrLf & "IPAddress=127.0.0.1" & vbCrLf & "Port=18093" & vbCrLf)
        WriteIni(Work("watched"), "General/TestURL=http://docs.test/status.html")
        Try
            MELBETIXFileImporter.FileImport.InitProxy()

            ' The site test must succeed through the proxy. The first request is refused with 407,
            ' so the last recorded request is the retry, carrying the absolute URL and Basic
            ' credentials built from user:password.
            Assert.True(CallPrivate(m_objService, "TestSite", New MELBETIXFileImporter.IniFile(IniPath)))
            Assert.Contains("GET http://docs.test/status.html HTTP/1.1" & vbCrLf, colRequests.Last)
            Assert.Contains("Proxy-Authorization: Basic " & Convert.ToBase64String(Encoding.ASCII.GetBytes("proxyuser:proxypw")), colRequests.Last)
        Finally
            objProxy.Stop()
            File.Delete(Path.Combine(AppDir, "IWMProxy.ini"))
            ' The proxy fields are emptied so that later requests in the same process do not head
            ' for the stopped proxy.
            For Each strField As String In {"m_strProxyUser", "m_strProxyPass", "m_strProxyIPAddress", "m_strProxyPort"}
                SetField(m_objService, strField, "")
            Next
        End Try
    End Sub

    <Fact>
    Public Sub InstallUtilRunsTheInstaller()
        ' Runs installutil under mono on the service executable in the program folder and captures
        ' its output.
        Dim objInstall As Process = Process.Start(New ProcessStartInfo("mono", "/usr/lib/mono/4.5/installutil.exe MELBETIXFileImporter.exe") With {.UseShellExecute = False, .WorkingDirectory = AppDir, .RedirectStandardOutput = True})
        ' The output is read to the end before waiting, so a full pipe cannot block the child
        ' process while WaitForExit waits on it.
        Dim strOutput As String = objInstall.StandardOutput.ReadToEnd()
        objInstall.WaitForExit()

        Assert.Equal(0, objInstall.ExitCode)
        Assert.Contains("OnCommitted", strOutput)
    End Sub

    ''' <summary>
    ''' Answers every request at the port with the reply given.
    ''' </summary>
    Private Function Serve(ByVal intPort As Integer, ByVal strReply As String) As HttpListener
        Dim objListener As New HttpListener
        objListener.Prefixes.Add("http://127.0.0.1:" & intPort & "/")
        objListener.Start()
        Task.Run(Sub()
                     Try
                         ' Each request gets the same reply in UTF-8, whatever its path or method.
                         ' The loop ends when Stop makes GetContext throw, and the empty Catch
                         ' absorbs that.
                         Do
                             Dim objContext As HttpListenerContext = objListener.GetContext()
                             Dim arrReply As Byte() = Encoding.UTF8.GetBytes(strReply)
                             objContext.Response.OutputStream.Write(arrReply, 0, arrReply.Length)
                             objContext.Response.Close()
                         Loop
                     Catch ex As Exception
                     End Try
                 End Sub)
        Return objListener
    End Function

    ''' <summary>
    ''' A proxy that asks for Basic credentials, records each request and answers "Success".
    ''' </summary>
    Private Function Proxy(ByVal intPort As Integer, ByVal colRequests As Collections.Generic.List(Of String)) As TcpListener
        Dim objListener As New TcpListener(IPAddress.Loopback, intPort)
        objListener.Start()
        Task.Run(Sub()
                     Try
                         Do
                             ' Connections are served one at a time. The request is read a byte at
                             ' a time up to the blank line that ends the headers, so any body is
                             ' not read.
                             Using objClient As TcpClient = objListener.AcceptTcpClient()
                                 Dim objStream As NetworkStream = objClient.GetStream()
                                 Dim sbRequest As New StringBuilder
                                 Do Until sbRequest.ToString.EndsWith(vbCrLf & vbCrLf)
                                     sbRequest.Append(ChrW(objStream.ReadByte()))
                                 Loop
                                 colRequests.Add(sbRequest.ToString)
                                 ' Requests without Proxy-Authorization get a 407 with a Basic
                                 ' challenge; those with it get 200 and the seven-byte body
                                 ' Success, matching Content-Length 7.
                                 Dim strReply As String = IIf(sbRequest.ToString.Contains("Proxy-Authorization:"), "HTTP/1.1 200 OK" & vbCrLf & "Content-Length: 7" & vbCrLf & "Connection: close" & vbCrLf & vbCrLf & "Success", "HTTP/1.1 407 Proxy Authentication Required" & vbCrLf & "Proxy-Authenticate: Basic realm=""proxy""" & vbCrLf & "Content-Length: 0" & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                                 Dim arrReply As Byte() = Encoding.ASCII.GetBytes(strReply)
                                 objStream.Write(arrReply, 0, arrReply.Length)
                                 ' Shutting the send side tells the client the reply is complete.
                                 ' The connection is then drained until the client closes it,
                                 ' waiting at most 5 seconds per read, before it is disposed.
                                 objClient.Client.Shutdown(SocketShutdown.Send)
                                 objStream.ReadTimeout = 5000
                                 Do While objStream.ReadByte() >= 0
                                 Loop
                             End Using
                         Loop
                     Catch ex As Exception
                     End Try
                 End Sub)
        Return objListener
    End Function

End Class
