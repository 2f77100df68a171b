Imports System.IO.Compression
Imports System.Security.Cryptography
Imports System.Xml

''' <summary>
''' The folder import, through DirInfo as FileImport.ProcessFileImport joins it, against the
''' web-service replacement.
''' </summary>
Public Class ImportTests
    Implements IDisposable

    ''' <summary>
    ''' Created before the constructor body runs, so this service exists before Reset is called;
    ''' xUnit builds the class anew for each test, so no state carries between tests.
    ''' </summary>
    Private m_objService As New MELBETIXFileImporter.FileImport
    Private m_strFolder As String

    Public Sub New()
        ' The timer is switched off first so the service never starts an import of its own while a
        ' test drives ProcessFileImport directly.
        Member(m_objService, "tmrFileImport").Enabled = False
        Reset()
        ' Every test watches this one folder; Watched, Import and the folder assertions all work
        ' relative to it.
        m_strFolder = Work("watched")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_objService.Dispose()
    End Sub

    ''' <summary>
    ''' Writes the INI for the watched folder with extra settings given as "Section/Key=value"
    ''' strings. It loads the INI as the importer would, fails the test with the validation message
    ''' if the INI is rejected, and only then runs one import pass over it.
    ''' </summary>
    Private Sub Import(ByVal ParamArray arrSettings() As String)
        WriteIni(m_strFolder, arrSettings)
        Dim objIni As New MELBETIXFileImporter.IniFile(IniPath)
        Assert.True(objIni.IsValid, objIni.ValidationError)
        CallPrivate(m_objService, "ProcessFileImport", objIni)
    End Sub

    ''' <summary>
    ''' Drops a file into the watched folder and returns its full path; content defaults to
    ''' "content", and passing "" gives a zero-length file.
    ''' </summary>
    Private Function Watched(ByVal strName As String, Optional ByVal strContent As String = "content") As String
        Dim strFile As String = Path.Combine(m_strFolder, strName)
        File.WriteAllText(strFile, strContent)
        Return strFile
    End Function

    ''' <summary>
    ''' Bare file names, sorted, so assertions do not depend on directory enumeration order;
    ''' subfolders are not listed.
    ''' </summary>
    Private Function Names(ByVal strFolder As String) As String()
        Return Directory.GetFiles(strFolder).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToArray
    End Function

    ''' <summary>
    ''' Only the store's files whose names start with "doc", so other files kept there do not affect
    ''' the comparison.
    ''' </summary>
    Private Function Stored() As String()
        Return Names(StoreDir).Where(Function(f) f.StartsWith("doc")).ToArray
    End Function

    ''' <summary>
    ''' The columns are the action, the files left in the watched folder and the files in the done
    ''' folder, each list separated by "|". A name already taken forces a numbered name: with
    ''' 05_a.pdf already in the done folder, MOVE lands the file as 1_05_a.pdf, and with
    ''' IMM_05_a.pdf already present, RENAME gives IMM_1_05_a.pdf.
    ''' </summary>
    <Theory>
    <InlineData("MOVE", "", "1_05_a.pdf|05_a.pdf")>
    <InlineData("RENAME", "IMM_05_a.pdf|IMM_1_05_a.pdf", "05_a.pdf")>
    <InlineData("DELETE", "", "05_a.pdf")>
    <InlineData("LEAVE", "05_a.pdf", "05_a.pdf")>
    Public Sub AnImportedFileIsHandledByTheDoneAction(ByVal strAction As String, ByVal strLeft As String, ByVal strDone As String)
        Dim strDoneDir As String = Work("done")
        ' This file is placed for every action, so the done folder always holds this name; only
        ' MOVE has to step around it.
        File.WriteAllText(Path.Combine(strDoneDir, "05_a.pdf"), "taken")
        Watched("05_a.pdf", "hello")
        ' Only RENAME needs a clash in the watched folder, where the renamed file would go.
        If strAction = "RENAME" Then Watched("IMM_05_a.pdf", "taken")

        Import("Folder1/DoneAction=" & strAction, "Folder1/DoneMoveDir=" & strDoneDir)

        Assert.Equal({"doc1.pdf", "doc1.xml"}, Stored)
        Assert.Equal("hello", File.ReadAllText(Path.Combine(StoreDir, "doc1.pdf")))
        Assert.Contains("<index><drawer>D7</drawer><name>05_a.pdf</name></index>", File.ReadAllText(Path.Combine(StoreDir, "doc1.xml")))
        ' RemoveEmptyEntries turns an empty list into no names at all; a plain Split of "" would
        ' give one empty name and could never match an emptied folder.
        Assert.Equal(strLeft.Split({"|"c}, StringSplitOptions.RemoveEmptyEntries).OrderBy(Function(f) f), Names(m_strFolder))
        Assert.Equal(strDone.Split("|"c).OrderBy(Function(f) f), Names(strDoneDir))
        ' Document ID 1 matches the doc1 files asserted above.
        Assert.Contains("Successfully imported file: " & m_strFolder & "\05_a.pdf and Document ID: 1", ReadLog("FileImport"))
    End Sub

    <Fact>
    Public Sub ZipSendsTheFileZipped()
        Watched("05_a.pdf", "hello")

        ' The zip folder is only a staging place: the archive reaches the store as doc1.zip, and
        ' the folder must be empty afterwards.
        Import("Folder1/Zip=True", "Folder1/ZipDir=" & Work("zip"))

        ' The index marks the document as zipped, and the archive must hold exactly one entry with
        ' the original name and content.
        Assert.Contains("zipped=""1""", File.ReadAllText(Path.Combine(StoreDir, "doc1.xml")))
        Using objZip As New ZipArchive(File.OpenRead(Path.Combine(StoreDir, "doc1.zip")))
            Assert.Equal("05_a.pdf", objZip.Entries.Single.Name)
            Assert.Equal("hello", New StreamReader(objZip.Entries.Single.Open).ReadToEnd)
        End Using
        Assert.Empty(Names(Work("zip")))
    End Sub

    <Fact>
    Public Sub AScriptErrorCodeAppliesTheErrorActionAndIsMailed()
        ' The script answers with return code 5 for any file. The mail asserted below carries the
        ' importer's own text for that failure, not the script's retmsg.
        File.WriteAllText(Path.Combine(Work("scripts"), "refuse.vbs"), "Function Refuse(strPath, strFile)" & vbCrLf & "  Refuse = ""<r><retcode>5</retcode><retmsg>Invalid File Name. Unable to find file section.</retmsg></r>""" & vbCrLf & "End Function" & vbCrLf)
        Watched("05_a.pdf")

        Import("Folder1/ScriptName=work/scripts/refuse.vbs", "Folder1/ScriptFunction=Refuse", "Folder1/ErrorAction=RENAME")

        Assert.Empty(Stored)
        Assert.Equal({"ERR_05_a.pdf"}, Names(m_strFolder))
        Assert.Contains("Invalid File Name - The file name did not include or has invalid File Section information.", Mails.Single)
    End Sub

    <Fact>
    Public Sub AScriptThatCannotRunIsLoggedAndTheFileMoved()
        ' Lookup is defined nowhere in the script, so running the function fails.
        File.WriteAllText(Path.Combine(Work("scripts"), "broken.vbs"), "Function GenIdxXML(strPath, strFile)" & vbCrLf & "  GenIdxXML = Lookup(strFile)" & vbCrLf & "End Function" & vbCrLf)
        Watched("05_a.pdf")
        Dim strErrorDir As String = Work("errors")

        Import("Folder1/ScriptName=work/scripts/broken.vbs", "Folder1/ErrorAction=MOVE", "Folder1/ErrorMoveDir=" & strErrorDir)

        Assert.Contains("Error executing the script function", ReadLog("FileImport"))
        Assert.Equal({"05_a.pdf"}, Names(strErrorDir))
        Assert.Single(Mails)
    End Sub

    <Fact>
    Public Sub ARefusedDocumentAppliesTheErrorAction()
        ' An empty file, which the store refuses; DELETE then removes it from the watched folder.
        Watched("05_a.pdf", "")

        Import("Folder1/ErrorAction=DELETE")

        Assert.Empty(Names(m_strFolder))
        Assert.Contains("(617) MELBETIX Error Code: 1 Message: The document has no content.", Mails.Single)
    End Sub

    <Fact>
    Public Sub AWrongAccountIsReportedAsInvalidCredentials()
        Watched("05_a.pdf")

        ' Replaces the account in General with one the store does not know.
        Import("General/MELBETIXUid=intruder", "Folder1/ErrorAction=RENAME")

        Assert.Empty(Stored)
        Assert.Equal({"ERR_05_a.pdf"}, Names(m_strFolder))
        Assert.Contains("Invalid Authentication Credentials", Mails.Single)
    End Sub

    <Fact>
    Public Sub OnlyWantedFilesOfIncludedFoldersAreTakenOnce()
        Watched("05_a.pdf")
        Watched("05_b.txt")
        Watched("ERR_05_c.pdf")
        Watched("IMM_05_d.pdf")
        File.WriteAllText(Path.Combine(Work("watched/sub"), "05_e.pdf"), "e")
        File.WriteAllText(Path.Combine(Work("watched/skip"), "05_f.pdf"), "f")
        ' Subfolders are searched, but the excluded skip folder is not. Only pdf files count, and
        ' names starting ERR_ or IMM_ are passed over. LocalFiles=1 brings in processed.xml, the
        ' list that makes the second pass take nothing again.
        Dim arrSettings As String() = {"Folder1/CheckSubFolder=True", "General/TotalExcludeFolders=1", "Exclude/Folder1=" & Path.Combine(m_strFolder, "skip"), "General/FileExtensions=pdf", "General/LocalFiles=1"}

        Import(arrSettings)
        Import(arrSettings)

        ' Two documents come from six files over two passes: 05_a.pdf becomes doc1 and
        ' sub/05_e.pdf becomes doc2, whose content "e" is checked next.
        Assert.Equal({"doc1.pdf", "doc1.xml", "doc2.pdf", "doc2.xml"}, Stored)
        Assert.Equal("e", File.ReadAllText(Path.Combine(StoreDir, "doc2.pdf")))
        Assert.Contains(m_strFolder & "\05_a.pdf", File.ReadAllText(Path.Combine(AppDir, "processed.xml")))
    End Sub

    <Fact>
    Public Sub AMissingProcessedListIsLoggedAndTheFileStillTaken()
        ' Without processed.xml the check against it throws; the log records the
        ' FileNotFoundException and the import carries on.
        File.Delete(Path.Combine(AppDir, "processed.xml"))
        Watched("05_a.pdf")

        Import("General/LocalFiles=1")

        Assert.Contains("Error in AlreadyProcessed. System.IO.FileNotFoundException", ReadLog("FileImport"))
        Assert.Equal({"doc1.pdf", "doc1.xml"}, Stored)
    End Sub

    <Fact>
    Public Sub AFailedMoveIsQueuedAndDoneAtALaterInterval()
        Dim strDoneDir As String = Work("done")
        ' A directory with the file's name makes the move into the done folder fail.
        Directory.CreateDirectory(Path.Combine(strDoneDir, "05_a.pdf"))
        Watched("05_a.pdf")
        Dim arrSettings As String() = {"Folder1/DoneAction=MOVE", "Folder1/DoneMoveDir=" & strDoneDir}

        Import(arrSettings)
        ' The failed move is written to handlefile.xml as a move entry with its source path, so it
        ' can be retried later.
        Dim objQueue As New XmlDocument
        objQueue.Load(Path.Combine(AppDir, "handlefile.xml"))
        Assert.Equal("move", objQueue.SelectSingleNode("/files/file/@action").Value)
        Assert.Equal(m_strFolder & "\05_a.pdf", objQueue.SelectSingleNode("/files/file/source").InnerText)
        Assert.Contains("Error Code 610", ReadLog("FileImport"))
        Directory.Delete(Path.Combine(strDoneDir, "05_a.pdf"))
        ' With the blocker gone, the next pass performs the queued move and removes the queue
        ' file, without importing the file a second time.
        Import(arrSettings)

        Assert.Equal({"doc1.pdf", "doc1.xml"}, Stored)
        Assert.Equal({"05_a.pdf"}, Names(strDoneDir))
        Assert.False(File.Exists(Path.Combine(AppDir, "handlefile.xml")))
    End Sub

    <Fact>
    Public Sub AMappedFolderIsImportedWithItsUserStoreAccount()
        Watched("05_a.pdf")
        ' The map account is stored as DPAPI ciphertext for the current user, base64 encoded; the
        ' same value serves as both user and password.
        Dim strUID As String = Convert.ToBase64String(ProtectedData.Protect(Text.Encoding.ASCII.GetBytes("mapuser"), Nothing, DataProtectionScope.CurrentUser))

        Import("Folder1/MapDrive=Z:", "Folder1/MapPath=\\fileserver\scans", "Folder1/MapUID=" & strUID, "Folder1/MapPWD=" & strUID)

        Assert.Equal({"doc1.pdf", "doc1.xml"}, Stored)
        Assert.DoesNotContain("Error Code 534", ReadLog("FileImport"))
    End Sub

    ''' <summary>
    ''' Each reply is fed straight into DirInfo's acknowledgement parser. The columns are the reply
    ''' XML, whether it is accepted, and a piece of text the log must contain.
    ''' </summary>
    <Theory>
    <InlineData("<other/>", False, "(613)")>
    <InlineData("<docs><doc id=""3"" status=""0""/></docs>", False, "Invalid Authentication Credentials")>
    <InlineData("<docs><doc id=""3"" status=""0""/>Error loading the XML</docs>", False, "GoFileRoom Server Error")>
    <InlineData("<docs><doc status=""0""><msg>m</msg></doc></docs>", False, "(615)")>
    <InlineData("<docs><doc id=""3"" status=""""><msg>m</msg></doc></docs>", False, "(616)")>
    <InlineData("<docs><doc id=""3"" status=""2""><msg>m</msg></doc></docs>", False, "(617) MELBETIX Error Code: 2 Message: m")>
    <InlineData("<docs><doc id=""3"" status=""0""><msg>m</msg></doc></docs>", True, "ProcessAcknowledgement")>
    Public Sub AcknowledgementsAreReadByTheirParts(ByVal strReply As String, ByVal blnAccepted As Boolean, ByVal strLogged As String)
        WriteIni(m_strFolder)
        Dim objDirInfo As New MELBETIXFileImporter.DirInfo
        ' DirInfo is used here without FileImport, so it is given its INI by hand.
        objDirInfo.objIniFile = New MELBETIXFileImporter.IniFile(IniPath)

        Assert.Equal(blnAccepted, CallPrivate(objDirInfo, "ProcessAcknowledgement", strReply, "a.pdf"))
        Assert.Contains(strLogged, ReadLog("FileImport"))
        ' Every rejected reply sends one mail; the accepted one sends none.
        Assert.Equal(If(blnAccepted, 0, 1), Mails.Length)
    End Sub

End Class
