Imports System.Data
Imports System.Windows.Forms

''' <summary>
''' The configuration tool's jobs, through its form's own handlers.
''' </summary>
Public Class ToolTests

    Private m_strFolder As String

    Public Sub New()
        Reset()
        m_strFolder = Work("watched")
    End Sub

    ''' <summary>
    ''' The INI path is set before Show because Show raises Load, and the tests read the filled tabs
    ''' straight after this returns.
    ''' </summary>
    Private Function OpenTool() As MeldaRen.Manage
        Dim objForm As New MeldaRen.Manage
        SetField(objForm, "m_strINIPath", IniPath)
        objForm.Show()
        Return objForm
    End Function

    ''' <summary>
    ''' Runs a button's handler; the quit message that Close and Save leave is taken here too.
    ''' </summary>
    Private Sub Click(ByVal objForm As MeldaRen.Manage, ByVal strHandler As String)
        ' The sender is Nothing and the event data empty, so a handler must not depend on either.
        CallPrivate(objForm, strHandler, Nothing, EventArgs.Empty)
        ' DoEvents runs whatever the handler posted to the message queue before the test looks at
        ' the form.
        Application.DoEvents()
    End Sub

    Private Function Rows(ByVal objForm As MeldaRen.Manage) As DataRowCollection
        ' Returns the table's own rows in stored order, not the grid's sorted view; after a sort
        ' the two differ.
        Return CType(Member(objForm, "dtgFolders").DataSource, DataTable).Rows
    End Function

    Private Sub SetText(ByVal objForm As MeldaRen.Manage, ByVal strControl As String, ByVal strText As String)
        ' Setting Text works for text boxes and combo boxes alike, which is how the done and error
        ' actions are chosen.
        CType(Member(objForm, strControl), Control).Text = strText
    End Sub

    <Fact>
    Public Sub OpenFillsEveryTabWithThePasswordsDecrypted()
        ' Both passwords must show decrypted: the mail one written here with EncryptMachine, and
        ' the account one as secret.
        WriteIni(m_strFolder, "General/TotalExcludeFolders=1", "Exclude/Folder1=/data/skip", "E-mail/Level=1", "E-mail/pwd=" & EncryptMachine("mailpw"))

        Dim objForm As MeldaRen.Manage = OpenTool()

        Assert.Equal("secret", Member(objForm, "txtGFRPWd").Text)
        Assert.Equal("mailpw", Member(objForm, "txtNTPassword").Text)
        ' Level 1 selects the second entry of the level list.
        Assert.Equal(1, Member(objForm, "cboLevel").SelectedIndex)
        Assert.Equal(m_strFolder, Rows(objForm)(0)("Folder"))
        Assert.Equal("/data/skip", Member(objForm, "lstExcludeFlds").Items(0))
        objForm.Close()
    End Sub

    <Fact>
    Public Sub FoldersTabAddsUpdatesAndDeletesRows()
        WriteIni(m_strFolder)
        Dim objForm As MeldaRen.Manage = OpenTool()
        Dim strOther As String = Work("other")

        SetText(objForm, "txtFolder", strOther)
        ' Without a drawer ID the add is refused with a single prompt, and no row is added.
        Assert.Equal({"Please enter Drawer ID."}, AnswerDialogs(Sub() Click(objForm, "btnAddFld_Click")))
        SetText(objForm, "txtDrawerID", "D8")
        SetText(objForm, "txtCabinetID", "C8")
        SetText(objForm, "txtDelimiter", "_")
        SetText(objForm, "cboDoneAction", "DELETE")
        SetText(objForm, "cboErrorAction", "LEAVE")
        ' With every field filled, the second folder row is added after the INI's own row.
        Click(objForm, "btnAddFld_Click")
        Assert.Equal(2, Rows(objForm).Count)

        Member(objForm, "tbcManageINI").SelectedIndex = 1
        Member(objForm, "dtgFolders").CurrentRowIndex = 1
        ' Double-clicking the current row, index 1, loads it back into the fields for editing.
        Click(objForm, "dtgFolders_DoubleClick")
        Assert.Equal(strOther, Member(objForm, "txtFolder").Text)
        SetText(objForm, "txtDrawerID", "D9")
        Click(objForm, "btnUpdateFld_Click")
        Assert.Equal("D9", Rows(objForm)(1)("DrawerID"))

        Member(objForm, "dtgFolders").CurrentRowIndex = 1
        ' Answering No keeps the row; the second attempt is answered Yes and names folder 2 with
        ' its new drawer ID.
        AnswerDialogs(Sub() Click(objForm, "btnDeleteFld_Click"), DialogResult.No)
        Assert.Equal(2, Rows(objForm).Count)
        Assert.Equal({"Do you want to delete folder 2 with Drawer ID: D9?"}, AnswerDialogs(Sub() Click(objForm, "btnDeleteFld_Click"), DialogResult.Yes))
        Assert.Equal(1, Rows(objForm).Count)

        ' The browser dialog is answered with this preset path, which the handler copies into the
        ' done move field.
        Member(objForm, "FolderBrowserDialog1").SelectedPath = strOther
        AnswerDialogs(Sub() Click(objForm, "btnDoneBrowse_Click"))
        Assert.Equal(strOther, Member(objForm, "txtDoneMoveFld").Text)
        objForm.Close()
    End Sub

    <Fact>
    Public Sub DoubleClickAndDeleteAfterAHeaderSortTakeTheHighlightedRow()
        ' Adds a second folder with drawer D8 beside Folder1's D7.
        WriteIni(m_strFolder, "General/Folders=2", "Folder2/MELBETIXDrawerID=D8", "Folder2/CheckSubFolder=False", "Folder2/Zip=False")
        Dim objForm As MeldaRen.Manage = OpenTool()
        Member(objForm, "tbcManageINI").SelectedIndex = 1
        ' Sorting the view by DrawerID descending puts D8 on top, while the table still holds D7
        ' first.
        CType(Member(objForm, "dtgFolders").DataSource, DataTable).DefaultView.Sort = "DrawerID DESC"

        Member(objForm, "dtgFolders").CurrentRowIndex = 0
        ' Grid row 0 is D8 after the sort, and both double-click and delete must act on that row,
        ' not on table row 0; the table is left holding only D7.
        Click(objForm, "dtgFolders_DoubleClick")
        Assert.Equal("D8", Member(objForm, "txtDrawerID").Text)
        Assert.Equal({"Do you want to delete folder 2 with Drawer ID: D8?"}, AnswerDialogs(Sub() Click(objForm, "btnDeleteFld_Click"), DialogResult.Yes))
        Assert.Equal("D7", Rows(objForm)(0)("DrawerID"))
        Assert.Equal(1, Rows(objForm).Count)
        objForm.Close()
    End Sub

    <Fact>
    Public Sub FolderTabIsCheckedBeforeARowIsAdded()
        WriteIni(m_strFolder)
        Dim objForm As MeldaRen.Manage = OpenTool()
        SetText(objForm, "txtFolder", m_strFolder)
        SetText(objForm, "txtDrawerID", "D1")
        SetText(objForm, "txtCabinetID", "C1")
        SetText(objForm, "txtDelimiter", "_")
        SetText(objForm, "cboDoneAction", "MOVE")
        SetText(objForm, "cboErrorAction", "LEAVE")
        ' With Zip checked and no zip folder, that prompt comes first. Once Zip is unchecked, MOVE
        ' without a done move folder is refused next, and no row is added either time.
        Member(objForm, "chkZip").Checked = True

        Assert.Equal({"Please enter zip folder."}, AnswerDialogs(Sub() Click(objForm, "btnAddFld_Click")))
        Member(objForm, "chkZip").Checked = False
        Assert.Equal({"Please enter done move folder."}, AnswerDialogs(Sub() Click(objForm, "btnAddFld_Click")))
        Assert.Equal(1, Rows(objForm).Count)
        objForm.Close()
    End Sub

    <Fact>
    Public Sub ExcludeTabAddsThroughTheFolderBrowserAndDeletes()
        WriteIni(m_strFolder)
        Dim objForm As MeldaRen.Manage = OpenTool()
        Dim objList As ListBox = Member(objForm, "lstExcludeFlds")

        ' The folder browser returns this path, which is added to the exclude list and later
        ' deleted after a Yes.
        Member(objForm, "FolderBrowserDialog1").SelectedPath = "/data/skip"
        AnswerDialogs(Sub() Click(objForm, "btnAddExc_Click"))
        Assert.Equal("/data/skip", objList.Items(0))

        objList.SelectedIndex = 0
        Assert.Equal({"Do you want to delete folder /data/skip?"}, AnswerDialogs(Sub() Click(objForm, "btnDeleteExc_Click"), DialogResult.Yes))
        Assert.Equal(0, objList.Items.Count)
        objForm.Close()
    End Sub

    <Fact>
    Public Sub ApplyWritesAnIniThatBothProgramsReadBack()
        WriteIni(m_strFolder, "General/Start=0800", "General/End=1700", "Database/DBPWD=" & EncryptMachine("dbpw"))
        Dim objForm As MeldaRen.Manage = OpenTool()
        ' An exclude folder added straight to the list, so Apply must write it as well.
        Member(objForm, "lstExcludeFlds").Items.Add("/data/skip")

        ' Apply saves and confirms. Reopening the tool, and loading the file as the importer does,
        ' must both read back the same times, passwords, exclude folder and watched folder.
        Assert.Equal({"INI file updated successfully."}, AnswerDialogs(Sub() Click(objForm, "btnApply_Click")))
        objForm.Close()

        Dim objAgain As MeldaRen.Manage = OpenTool()
        Assert.Equal("0800", Member(objAgain, "txtStart").Text)
        Assert.Equal("dbpw", Member(objAgain, "txtDBPassword").Text)
        Assert.Equal("/data/skip", Member(objAgain, "lstExcludeFlds").Items(0))
        objAgain.Close()
        Dim objIni As New MELBETIXFileImporter.IniFile(IniPath)
        Assert.True(objIni.IsValid, objIni.ValidationError)
        ' Passwords written by the tool must decrypt in the importer: the account's as secret and
        ' the database's as dbpw.
        Assert.Equal("secret", objIni.MELBETIXPassword)
        Assert.Equal("dbpw", objIni.DBPassword)
        Assert.Equal(m_strFolder, objIni.Folders("Folder1").Folder)
    End Sub

    <Fact>
    Public Sub ApplyIsRefusedWithTheFirstFault()
        WriteIni(m_strFolder)
        Dim objForm As MeldaRen.Manage = OpenTool()
        Dim strWritten As String = File.ReadAllText(IniPath)

        ' Apply checks the fields in order and stops at the first fault: a non-numeric interval,
        ' then start after end, then a bad e-mail address, then a folder that no longer exists,
        ' then a list with no folder. Each fault is fixed before the next is provoked.
        SetText(objForm, "txtInterval", "abc")
        Assert.Equal({"Interval time should be between 1-1440"}, AnswerDialogs(Sub() Click(objForm, "btnApply_Click")))
        SetText(objForm, "txtInterval", "15")
        SetText(objForm, "txtStart", "1000")
        SetText(objForm, "txtEnd", "0900")
        Assert.Equal({"Start time should be less than end time."}, AnswerDialogs(Sub() Click(objForm, "btnApply_Click")))
        SetText(objForm, "txtEnd", "1700")
        SetText(objForm, "txtCustEmailAdd", "nobody")
        Assert.Equal({"Please enter a valid customer email address."}, AnswerDialogs(Sub() Click(objForm, "btnApply_Click")))
        SetText(objForm, "txtCustEmailAdd", "customer@example.com")
        Directory.Delete(m_strFolder)
        Assert.Equal({"Invalid Folder " & m_strFolder}, AnswerDialogs(Sub() Click(objForm, "btnApply_Click")))
        Rows(objForm)(0).Delete()
        Assert.Equal({"You have attempted to save an invalid folder. Please check to ensure that a folder has been specified."}, AnswerDialogs(Sub() Click(objForm, "btnApply_Click")))
        ' None of the refused applies may have touched the file.
        Assert.Equal(strWritten, File.ReadAllText(IniPath))
        objForm.Close()
    End Sub

    <Fact>
    Public Sub CloseExitsWithoutSavingAndSaveSavesThenExits()
        WriteIni(m_strFolder, "General/Start=0800", "General/End=1700")
        Dim objForm As MeldaRen.Manage = OpenTool()
        Dim strWritten As String = File.ReadAllText(IniPath)
        SetText(objForm, "txtInterval", "30")

        ' Close discards the changed interval and leaves the INI exactly as written.
        Click(objForm, "btnClose_Click")
        Assert.Equal(strWritten, File.ReadAllText(IniPath))

        objForm = OpenTool()
        SetText(objForm, "txtInterval", "30")
        ' Save writes the interval of 30, confirms, and disposes the form.
        Assert.Equal({"INI file updated successfully."}, AnswerDialogs(Sub() Click(objForm, "btnSave_Click")))
        Assert.Equal("30", New MELBETIXFileImporter.IniFile(IniPath).GetString("General", "Interval", ""))
        Assert.True(objForm.IsDisposed)
    End Sub

    <Fact>
    Public Sub AnUnreadableIniIsLoggedWithItsCode()
        ' An INI holding only a General url. Opening the tool on it shows one message and logs the
        ' error code to the Manage log.
        File.WriteAllText(IniPath, "[General]" & vbCrLf & "url=" & BaseUrl & vbCrLf)

        Assert.Equal({"System error occurred. Check the log file for more details."}, AnswerDialogs(Sub() OpenTool().Close()))

        Assert.Contains("Error Code 501", ReadLog("Manage"))
    End Sub

End Class
