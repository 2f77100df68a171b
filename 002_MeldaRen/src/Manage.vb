' Edits an INI file that sits next to the executable, through a Windows Forms dialog. On load the
' form binds a read-only DataTable to the folder grid, then reads the INI into text boxes, that
' grid and the exclude list. Folder rows are edited through side fields: a double-click copies a
' row into them and records its index in m_intSelected, Add appends a new row, Update rewrites the
' recorded row, and Delete removes the current row. Save and Apply run ValidateINI and then
' UpdateINI, which rewrites the whole file from the form. UpdateINI numbers folder sections and
' exclude keys from 1 in table order, the same numbering ReadINIFile expects.
Imports System.IO
Imports System.Text
Imports DataProtection

Public Class Manage

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Every handler reports a failure with a generic message box and then logs it here under its
    ''' own code, from 501 to 513; Add and Update both use 507.
    ''' </summary>
    Private m_objLogger As New Logger
    ''' <summary>
    ''' Set only after ReadINIFile finishes every step, so a read that throws part way leaves it
    ''' False and a later call would read again. Once it is True, ReadINIFile returns at once.
    ''' </summary>
    Private bINIFileRead As Boolean = False
    ''' <summary>
    ''' The INI path is fixed to the application's startup folder. ReadINIFile and UpdateINI,
    ''' through Save and Apply, both use it.
    ''' </summary>
    Private m_strINIPath As String = System.Windows.Forms.Application.StartupPath & "\MELBETIX_FileImport.ini"
    ''' <summary>
    ''' Index into the table's Rows collection of the row loaded by the last double-click, or -1
    ''' when none is loaded. btnUpdateFld_Click refuses to run while it is negative, and ClearFldTab
    ''' resets it.
    ''' </summary>
    Private m_intSelected As Short = -1
    ''' <summary>
    ''' These URLs and the e-mail URL have no fields on the form. ReadINIFile loads them and
    ''' substitutes built-in defaults when they are blank, and UpdateINI writes them back unchanged.
    ''' </summary>
    Private m_strURL As String = ""
    Private m_strLookupURL As String = ""
    Private m_strTestURL As String = ""
    Private m_strEmailURL As String = ""
    Private m_strSyncURL As String = ""

    ''' <summary>
    ''' Windows Forms needs STAThread, above all for COM-backed dialogs such as the
    ''' FolderBrowserDialog used by the browse buttons.
    ''' </summary>
    <System.STAThread()> _
    Public Shared Sub Main()
        System.Windows.Forms.Application.Run(New Manage())
    End Sub

    ''' <summary>
    ''' CreateFolderGrd must run before ReadINIFile. The folder loop in ReadINIFile casts
    ''' dtgFolders.DataSource to DataTable and adds rows to it, which fails if no table is bound
    ''' yet.
    ''' </summary>
    Private Sub Manage_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CenterToScreen()
        CreateFolderGrd()

        ReadINIFile(m_strINIPath)
    End Sub


    ''' <summary>
    ''' Reads every section into the form in a fixed order inside one Try, and any conversion
    ''' failure stops the read at that point. For example, a missing or non-numeric E-mail Level
    ''' makes CInt("") throw. The e-mail, database, folder and exclude values after it then stay
    ''' unloaded, the error is logged as 501, and bINIFileRead stays False.
    ''' </summary>
    Private Sub ReadINIFile(ByVal strINIPath As String)
        Dim strDrawerID, strCabinetID, strZip, strChkSubFld As String
        Dim strDoneAction, strDoneMovedir, strErrMoveDir, strErrorAction As String
        Dim strFolder, strKey As String
        Dim strDelimiter, strScriptFn, strScriptName, strZipDir As String
        'vs 5.2 10/08/2013 Added counter LN
        Dim iFolderCnt As Short
        Dim objIniFile As IniFile

        Try

            If bINIFileRead = True Then
                Exit Sub
            End If

            objIniFile = New IniFile(strINIPath)

            'MELBETIX related 

            m_strURL = objIniFile.GetString("General", "url", "")

            ' A blank or whitespace-only value falls back to a built-in default, so the next save
            ' writes a URL for each of these keys.
            If m_strURL.Trim.Length = 0 Then
                m_strURL = "https://member2.docvault.example/enterdocs/insertdoc.asp"
            End If

            m_strLookupURL = objIniFile.GetString("General", "LookupURL", "")

            If m_strLookupURL.Trim.Length = 0 Then
                m_strLookupURL = "https://member2.docvault.example/getLookupValuesXml.asp"
            End If

            m_strTestURL = objIniFile.GetString("General", "TestURL", "")

            If m_strTestURL.Trim.Length = 0 Then
                m_strTestURL = "https://member2.docvault.example/status.html"
            End If

            m_strSyncURL = objIniFile.GetString("Sync", "url", "")

            If m_strSyncURL.Trim.Length = 0 Then
                m_strSyncURL = "https://member.docvault.example/sync_urls.asp"
            End If

            txtGFRUID.Text = objIniFile.GetString("General", "MELBETIXUid", "")
            ' Stored credentials are encrypted. Decrypt returns an empty string for an empty key
            ' without calling the decryptor.
            txtGFRPWd.Text = Decrypt(objIniFile.GetString("General", "MELBETIXPwd", ""))

            txtStart.Text = objIniFile.GetString("General", "Start", "")
            txtEnd.Text = objIniFile.GetString("General", "End", "")
            txtInterval.Text = objIniFile.GetString("General", "Interval", "")

            'email related
            cboLevel.SelectedIndex = CInt(objIniFile.GetString("E-mail", "Level", ""))
            txtCustEmailAdd.Text = objIniFile.GetString("E-mail", "customer_address", "")
            txtImmSupportAdd.Text = objIniFile.GetString("E-mail", "seltevio_support", "")

            ' Unlike the URL checks above, this test does not trim, so a value made only of spaces
            ' is kept as the e-mail URL.
            If objIniFile.GetString("E-mail", "url", "").Length > 0 Then
                m_strEmailURL = objIniFile.GetString("E-mail", "url", "")
            Else
                m_strEmailURL = "https://member2.docvault.example/MELBETIXEmail.asp"
            End If


            txtNTLoginID.Text = Decrypt(objIniFile.GetString("E-mail", "uid", ""))
            txtNTPassword.Text = Decrypt(objIniFile.GetString("E-mail", "pwd", ""))

            'database
            txtDSN.Text = objIniFile.GetString("Database", "DSN", "")
            txtDBUserName.Text = objIniFile.GetString("Database", "DBUser", "")

            ' An empty DBPWD leaves the password box blank without reaching Decrypt.
            If objIniFile.GetString("Database", "DBPWD", "").Length > 0 Then
                txtDBPassword.Text = Decrypt(objIniFile.GetString("Database", "DBPWD", ""))
            Else
                txtDBPassword.Text = ""
            End If

            txtDBClientName.Text = objIniFile.GetString("Database", "DBClientNameField", "")

            txtDBScript.Text = objIniFile.GetString("Database", "DBQuery", "")

            'vs 5.2 10/08/2013
            For iFolderCnt = 1 To CShort(objIniFile.GetString("General", "Folders", ""))
                strKey = "Folder" & iFolderCnt
                strFolder = objIniFile.GetString(strKey, "Folder", "")
                strChkSubFld = objIniFile.GetString(strKey, "CheckSubFolder", "")
                strDrawerID = objIniFile.GetString(strKey, "MELBETIXDrawerID", "")
                strCabinetID = objIniFile.GetString(strKey, "MELBETIXCabinetID", "")
                strScriptName = objIniFile.GetString(strKey, "ScriptName", "")
                strDelimiter = objIniFile.GetString(strKey, "Delimiter", "")
                strScriptFn = objIniFile.GetString(strKey, "ScriptFunction", "")
                strZipDir = objIniFile.GetString(strKey, "ZipDir", "")
                strZip = objIniFile.GetString(strKey, "Zip", "")
                strDoneAction = objIniFile.GetString(strKey, "DoneAction", "")
                strDoneMovedir = objIniFile.GetString(strKey, "DoneMoveDir", "")
                strErrorAction = objIniFile.GetString(strKey, "ErrorAction", "")
                strErrMoveDir = objIniFile.GetString(strKey, "ErrorMoveDir", "")
                FillFolder(CType(dtgFolders.DataSource, DataTable), strFolder, strChkSubFld, strDrawerID, strCabinetID, strScriptName, strScriptFn, strDelimiter, strZipDir, strZip, strDoneAction, strDoneMovedir, strErrorAction, strErrMoveDir)
            Next

            ' Exclude folders are keys Folder1 to FolderM inside the single [Exclude] section, not
            ' separate sections. TotalExcludeFolders gives M.
            For iFolderCnt = 1 To CShort(objIniFile.GetString("General", "TotalExcludeFolders", ""))
                strKey = "Folder" & iFolderCnt
                lstExcludeFlds.Items.Add(objIniFile.GetString("Exclude", strKey, ""))
            Next

            bINIFileRead = True

        Catch ex As Exception
            MsgBox("System error occurred. Check the log file for more details.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
            m_objLogger.LogError(501, ex.ToString)
        Finally
            objIniFile = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty string for empty input; otherwise it delegates to Encryption.Decrypt_DPAPI.
    ''' Errors show a message and are logged as 502.
    ''' </summary>
    Private Function Decrypt(ByVal strValue As String) As String
        Dim objEncrypt As Encryption
        Try
            If strValue.Length = 0 Then
                Return ""
            End If

            objEncrypt = New Encryption

            Return objEncrypt.Decrypt_DPAPI(strValue)
        Catch ex As Exception
            MsgBox("System error occurred. Check the log file for more details.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
            m_objLogger.LogError(502, ex.ToString)
        Finally
            objEncrypt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Unlike Decrypt, this passes empty input on to Encrypt_DPAPI, so UpdateINI encrypts blank
    ''' passwords too. Errors are logged as 503.
    ''' </summary>
    Private Function Encrypt(ByVal strValue As String) As String
        Dim objEncrypt As Encryption
        Try
            objEncrypt = New Encryption

            Return objEncrypt.Encrypt_DPAPI(strValue)
        Catch ex As Exception
            MsgBox("System error occurred. Check the log file for more details.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
            m_objLogger.LogError(503, ex.ToString)
        Finally
            objEncrypt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds the thirteen-column string table behind the folder grid. FillFolder, the double-click
    ''' handler, UpdateINI and ValidateINI all index rows by these column names, so renaming one
    ''' means changing every use. Every column is ReadOnly, which blocks editing in the grid but
    ''' still lets FillFolder fill a detached row before adding it; btnUpdateFld_Click lifts the
    ''' flag for a while through EnableItems.
    ''' </summary>
    Private Function CreateFolderGrd() As Boolean
        Dim dtFolder As DataTable
        Dim colFolder, colChSubFld, colDrawerID As DataColumn
        Dim colCbntID, colScriptName, colScriptFn As DataColumn
        Dim colDlmtr, colZpDir, colZip As DataColumn
        Dim colDoneAction, colDoneMoveDir As DataColumn
        Dim colErrorAction, colErrorMovDir As DataColumn

        Try
            dtFolder = New DataTable
            colFolder = New DataColumn
            colChSubFld = New DataColumn
            colDrawerID = New DataColumn
            colCbntID = New DataColumn
            colScriptName = New DataColumn
            colScriptFn = New DataColumn
            colDlmtr = New DataColumn
            colZpDir = New DataColumn
            colZip = New DataColumn
            colDoneAction = New DataColumn
            colDoneMoveDir = New DataColumn
            colErrorAction = New DataColumn
            colErrorMovDir = New DataColumn

            With colFolder
                .DataType = System.Type.GetType("System.String")
                .ColumnName = "Folder"
                .Caption = "Folder"
                .ReadOnly = True
                'vs5.1 09/17/2013
            End With
            dtFolder.Columns.Add(colFolder)


            With colChSubFld
                .DataType = System.Type.GetType("System.String")
                .ColumnName = "ChkSubFld"
                .Caption = "Check Sub Fld"
                .ReadOnly = True
                'vs5.1 09/17/2013
            End With
            dtFolder.Columns.Add(colChSubFld)

            With colDrawerID
                .DataType = System.Type.GetType("System.String")
                .ColumnName = "DrawerID"
                .Caption = "Drawer ID"
                .ReadOnly = True
            End With
            dtFolder.Columns.Add(colDrawerID)

            With colCbntID
                .DataType = System.Type.GetType("System.String")
                .ColumnName = "CabinetID"
                .Caption = "Cabinet ID"
                .ReadOnly = True
            End With
            dtFolder.Columns.Add(colCbntID)


            With colScriptName
                .DataType = System.Type.GetType("System.String")
                .ColumnName = "ScriptName"
                .Caption = "Script Name"
                .ReadOnly = True
            End With
            dtFolder.Columns.Add(colScriptName)

            With colScriptFn
                .DataType = System.Type.GetType("System.String")
                .ColumnName = "ScriptFn"
                .Caption = "Script Fn"
                .ReadOnly = True
            End With
            dtFolder.Columns.Add(colScriptFn)

            'vs5.0 07/23/2013
            With colDlmtr
                .DataType = System.Type.GetType("System.String")
                .ColumnName = "Delimiter"
                .Caption = "Delimiter"
                .ReadOnly = True
            End With
            dtFolder.Columns.Add(colDlmtr)

            With colZpDir
                .DataType = System.Type.GetType("System.String")
                .ColumnName = "ZipDir"
                .Caption = "Zip Dir"
                .ReadOnly = True
            End With
            dtFolder.Columns.Add(colZpDir)

            With colZip
                .DataType = System.Type.GetType("System.String")
                .ColumnName = "Zip"
                .Caption = "Zip"
                .ReadOnly = True
            End With
            dtFolder.Columns.Add(colZip)


            With colDoneAction
                .DataType = System.Type.GetType("System.String")
                .ColumnName = "DoneAction"
                .Caption = "Done Action"
                .ReadOnly = True
            End With
            dtFolder.Columns.Add(colDoneAction)

            With colDoneMoveDir
                .DataType = System.Type.GetType("System.String")
                .ColumnName = "DoneMoveDir"
                .Caption = "Done Move Dir"
                .ReadOnly = True
            End With
            dtFolder.Columns.Add(colDoneMoveDir)

            With colErrorAction
                .DataType = System.Type.GetType("System.String")
                .ColumnName = "ErrorAction"
                .Caption = "Error Action"
                .ReadOnly = True
            End With
            dtFolder.Columns.Add(colErrorAction)

            With colErrorMovDir
                .DataType = System.Type.GetType("System.String")
                .ColumnName = "ErrorMoveDir"
                .Caption = "Error Move Dir"
                .ReadOnly = True
            End With
            dtFolder.Columns.Add(colErrorMovDir)

            ' The grid binding keeps the table alive, so clearing the local variables in Finally
            ' does not discard it.
            dtgFolders.DataSource = dtFolder
            Return True

        Catch ex As Exception
            MsgBox("System error occurred. Check the log file for more details.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
            m_objLogger.LogError(504, ex.ToString)
        Finally
            dtFolder = Nothing
            colFolder = Nothing
            colChSubFld = Nothing
            colDrawerID = Nothing
            colCbntID = Nothing
            colScriptName = Nothing
            colScriptFn = Nothing
            colZpDir = Nothing
            colZip = Nothing
            colDoneAction = Nothing
            colDoneMoveDir = Nothing
            colErrorAction = Nothing
            colErrorMovDir = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Appends one folder row built from the given strings. The values are set on the detached row
    ''' returned by NewRow, which the ReadOnly columns allow, and only then is the row added;
    ''' setting them after Rows.Add would throw. Errors are logged as 505.
    ''' </summary>
    Private Function FillFolder(ByVal dtFolder As DataTable, ByVal strFolder As String, ByVal ChSubFld As String, ByVal strDrawerID As String, ByVal strCabinetID As String, ByVal strScriptName As String, ByVal strScriptFn As String, ByVal strDelimiter As String, ByVal strZipDir As String, ByVal strZip As String, ByVal strDoneAction As String, ByVal strDoneMoveDir As String, ByVal strErrorAction As String, ByVal strErrorMoveDir As String) As Boolean
        Dim drFolder As DataRow
        Try
            drFolder = dtFolder.NewRow()

            With drFolder
                .Item("Folder") = strFolder
                .Item("ChkSubFld") = ChSubFld
                .Item("DrawerID") = strDrawerID
                .Item("CabinetID") = strCabinetID
                .Item("ScriptName") = strScriptName
                .Item("ScriptFn") = strScriptFn
                .Item("Delimiter") = strDelimiter
                .Item("ZipDir") = strZipDir
                .Item("Zip") = strZip
                .Item("DoneAction") = strDoneAction
                .Item("DoneMoveDir") = strDoneMoveDir
                .Item("ErrorAction") = strErrorAction
                .Item("ErrorMoveDir") = strErrorMoveDir
            End With
            dtFolder.Rows.Add(drFolder)
        Catch ex As Exception
            MsgBox("System error occurred. Check the log file for more details.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
            m_objLogger.LogError(505, ex.ToString)
        Finally
            drFolder = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies the current grid row into the edit fields and remembers its index for Update. With an
    ''' empty grid the row index is -1, and DefaultView(-1) raises the IndexOutOfRangeException handled
    ''' below.
    ''' </summary>
    Private Sub dtgFolders_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtgFolders.DoubleClick
        Dim drFolder As DataRow
        Dim dtFolder As DataTable

        'vs5.0  07/23/2013
        Try
            dtFolder = dtgFolders.DataSource
            drFolder = dtFolder.DefaultView(dtgFolders.CurrentRowIndex).Row
            With drFolder
                txtFolder.Text = .Item("Folder")
                'vs5.1 09/17/2013
                If Convert.ToBoolean(.Item("ChkSubFld")) Then
                    chkSubFolder.Checked = True
                Else
                    chkSubFolder.Checked = False
                End If

                txtDrawerID.Text = .Item("DrawerID")
                txtCabinetID.Text = .Item("CabinetID")

                txtScriptFileName.Text = .Item("ScriptName")
                txtScriptFnName.Text = .Item("ScriptFn")
                txtZipFolder.Text = .Item("ZipDir")
                txtDelimiter.Text = .Item("Delimiter")

                ' The zip folder field and its browse button follow the Zip flag, and the folder
                ' text is dropped when zipping is off, matching chkZip_CheckedChanged.
                If Convert.ToBoolean(.Item("Zip")) Then
                    chkZip.Checked = True
                    txtZipFolder.Enabled = True
                    btnZipFldBrowse.Enabled = True
                Else
                    chkZip.Checked = False
                    txtZipFolder.Enabled = False
                    btnZipFldBrowse.Enabled = False
                    txtZipFolder.Text = ""
                End If

                cboDoneAction.Text = .Item("DoneAction")
                txtDoneMoveFld.Text = .Item("DoneMoveDir")
                cboErrorAction.Text = .Item("ErrorAction")
                txtErrMoveFld.Text = .Item("ErrorMoveDir")

                ' Stores the position in Rows rather than in the view, because btnUpdateFld_Click
                ' looks the row up with dtFolder.Rows(m_intSelected).
                m_intSelected = dtFolder.Rows.IndexOf(drFolder)

            End With

        Catch inderr As IndexOutOfRangeException
            MsgBox("Please select a valid row.")
            Exit Sub
        Catch ex As Exception
            MsgBox("System error occurred. Check the log file for more details.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
            m_objLogger.LogError(506, ex.ToString)
        Finally
            dtFolder = Nothing
            drFolder = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Checks the edit fields in a fixed order, stops at the first empty one and focuses it; every
    ''' failing branch leaves with the default False. The zip folder is required only when Zip is
    ''' ticked, and a move folder only when its action is MOVE in any letter case. Returns True when
    ''' all checks pass.
    ''' </summary>
    Private Function ValidateFolderTab() As Boolean

        'vs5.0 07/23/2013
        If txtFolder.Text.Trim.Length = 0 Then
            'vs5.2 10/08/2013
            MsgBox("Please enter  folder name.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
            txtFolder.Focus()
            Exit Function
        ElseIf txtDrawerID.Text.Trim.Length = 0 Then
            MsgBox("Please enter Drawer ID.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
            txtDrawerID.Focus()
            Exit Function
        ElseIf txtCabinetID.Text.Trim.Length = 0 Then
            MsgBox("Please enter Cabinet ID.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
            txtCabinetID.Focus()
            Exit Function
        ElseIf txtScriptFileName.Text.Trim.Length = 0 Then
            MsgBox("Please enter script file name.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
            txtScriptFileName.Focus()
            Exit Function
        ElseIf txtScriptFnName.Text.Trim.Length = 0 Then
            MsgBox("Please enter script function name.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
            txtScriptFnName.Focus()
            Exit Function
        ElseIf cboDoneAction.Text.Trim.Length = 0 Then
            MsgBox("Please choose a Done action.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
            cboDoneAction.Focus()
            Exit Function
        ElseIf cboErrorAction.Text.Trim.Length = 0 Then
            MsgBox("Please choose an Error action.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
            cboErrorAction.Focus()
            Exit Function
        ElseIf txtDelimiter.Text.Trim.Length = 0 Then
            MsgBox("Please enter a Delimiter.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
            txtDelimiter.Focus()
            Exit Function
        ElseIf chkZip.Checked And txtZipFolder.Text.Trim.Length = 0 Then
            'vs5 02/28/2013
            MsgBox("Please enter zip folder.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
            txtZipFolder.Focus()
            Exit Function
        ElseIf (cboDoneAction.Text.ToUpper.Trim = "MOVE") And txtDoneMoveFld.Text.Trim.Length = 0 Then
            MsgBox("Please enter done move folder.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
            txtDoneMoveFld.Focus()
            Exit Function
        ElseIf (cboErrorAction.Text.ToUpper.Trim = "MOVE") And txtErrMoveFld.Text.Trim.Length = 0 Then
            MsgBox("Please enter error move folder.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
            txtErrMoveFld.Focus()
            Exit Function
        End If

        Return True

    End Function

    ''' <summary>
    ''' Validates the edit fields, then appends them as a new row, storing the two check boxes as
    ''' "True" or "False" text. m_intSelected plays no part here, so Add after a double-click
    ''' creates another row rather than replacing the loaded one.
    ''' </summary>
    Private Sub btnAddFld_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddFld.Click
        Try
            If Not ValidateFolderTab() Then Exit Sub

            'vs5.0 7/23/2013
            FillFolder(CType(dtgFolders.DataSource, DataTable), txtFolder.Text, chkSubFolder.Checked.ToString, txtDrawerID.Text, txtCabinetID.Text, txtScriptFileName.Text, txtScriptFnName.Text, txtDelimiter.Text, txtZipFolder.Text, chkZip.Checked.ToString, cboDoneAction.Text, txtDoneMoveFld.Text, cboErrorAction.Text, txtErrMoveFld.Text)
            ClearFldTab()

        Catch ex As Exception
            MsgBox("System error occurred. Check the log file for more details.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
            m_objLogger.LogError(507, ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Writes the edit fields back into the row recorded by the last double-click, after the same
    ''' field checks that Add uses.
    ''' </summary>
    Private Sub btnUpdateFld_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdateFld.Click
        Dim drFolder As DataRow
        Dim dtFolder As DataTable

        Try
            If Not ValidateFolderTab() Then Exit Sub

            If m_intSelected < 0 Then
                MsgBox("Please select a folder to update.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
                dtgFolders.Focus()
                Exit Sub
            End If

            dtFolder = dtgFolders.DataSource
            drFolder = dtFolder.Rows(m_intSelected)

            ' EnableItems with False clears ReadOnly on every column so the existing row can be
            ' changed, and the later call with True restores it.
            EnableItems(dtFolder, False)

            With drFolder
                .Item("Folder") = txtFolder.Text
                'vs5.1 09/17/2013
                .Item("ChkSubFld") = chkSubFolder.Checked.ToString
                .Item("DrawerID") = txtDrawerID.Text
                .Item("CabinetID") = txtCabinetID.Text
                .Item("ScriptName") = txtScriptFileName.Text
                .Item("ScriptFn") = txtScriptFnName.Text
                'vs5.0 07/23/2013
                .Item("Delimiter") = txtDelimiter.Text
                .Item("ZipDir") = txtZipFolder.Text
                .Item("Zip") = chkZip.Checked.ToString
                .Item("DoneAction") = cboDoneAction.Text
                .Item("DoneMoveDir") = txtDoneMoveFld.Text
                .Item("ErrorAction") = cboErrorAction.Text
                .Item("ErrorMoveDir") = txtErrMoveFld.Text
            End With

            EnableItems(dtFolder, True)

            ClearFldTab()

        Catch ex As Exception
            MsgBox("System error occurred. Check the log file for more details.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
            m_objLogger.LogError(507, ex.ToString)
        Finally
            dtFolder = Nothing
            drFolder = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Sets every column's ReadOnly to bStatus, so True locks the table and False unlocks it.
    ''' Errors are logged as 508.
    ''' </summary>
    Private Sub EnableItems(ByRef dtList As DataTable, ByVal bStatus As Boolean)
        Dim dcolList As DataColumn
        Try
            For Each dcolList In dtList.Columns
                dcolList.ReadOnly = bStatus
            Next
        Catch ex As Exception
            MsgBox("System error occurred. Check the log file for more details.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, "Manage MELBETIX Client Sync INI")
            m_objLogger.LogError(508, ex.ToString)
        Finally
            dcolList = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Resets the edit fields for the next entry and drops the selection by setting m_intSelected
    ''' to -1. The script file and function are refilled with fixed default names rather than
    ''' cleared. When an action had been chosen, setting its combo to index -1 raises
    ''' SelectedIndexChanged, which then sees empty text and enables the move-folder fields.
    ''' </summary>
    Private Function ClearFldTab() As Boolean
        Try
            txtFolder.Text = ""
            'vs5.1 09/17/2013
            chkSubFolder.Checked = False
            txtDrawerID.Text = ""
            txtCabinetID.Text = ""
            txtScriptFileName.Text = "script_tax.vbs"
            txtScriptFnName.Text = "GenIdxXML"
            'vs5.0 07/23/2013
            txtZipFolder.Text = ""
            txtDelimiter.Text = ""
            cboDoneAction.SelectedIndex = -1
            txtDoneMoveFld.Text = ""
            cboErrorAction.SelectedIndex = -1
            'vs5.1 09/17/2013
            txtErrMoveFld.Text = ""
            m_intSelected = -1
        Catch ex As Exception
            MsgBox("System error occurred. Check the log file for more details.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, "Manage MELBETIX Client Sync INI")
            m_objLogger.LogError(509, ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' All browse buttons share FolderBrowserDialog1, and the dialog result is not checked. The
    ''' field changes only when SelectedPath is non-empty, and Reset afterwards clears SelectedPath,
    ''' so a later cancelled browse leaves the field as it was instead of reusing the previous
    ''' choice.
    ''' </summary>
    Private Sub btnFldBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFldBrowse.Click

        'vs5.0 04/03/2013
        FolderBrowserDialog1.ShowDialog()

        If FolderBrowserDialog1.SelectedPath <> "" Then
            txtFolder.Text = FolderBrowserDialog1.SelectedPath
        End If

        FolderBrowserDialog1.Reset()

    End Sub
    Private Sub btnZipFldBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnZipFldBrowse.Click

        'vs5.0 04/03/2013
        FolderBrowserDialog1.ShowDialog()

        If FolderBrowserDialog1.SelectedPath <> "" Then
            txtZipFolder.Text = FolderBrowserDialog1.SelectedPath
        End If

        FolderBrowserDialog1.Reset()
    End Sub

    Private Sub btnDoneBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDoneBrowse.Click

        'vs5.0 04/03/2013
        FolderBrowserDialog1.ShowDialog()

        If FolderBrowserDialog1.SelectedPath <> "" Then
            txtDoneMoveFld.Text = FolderBrowserDialog1.SelectedPath
        End If

        FolderBrowserDialog1.Reset()
    End Sub

    Private Sub btnErrBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnErrBrowse.Click

        'vs5.0 04/03/2013
        FolderBrowserDialog1.ShowDialog()

        If FolderBrowserDialog1.SelectedPath <> "" Then
            txtErrMoveFld.Text = FolderBrowserDialog1.SelectedPath
        End If

        FolderBrowserDialog1.Reset()
    End Sub

    ''' <summary>
    ''' Same browse pattern, except that the chosen path is appended to the exclude list; a path
    ''' already in the list is added again.
    ''' </summary>
    Private Sub btnAddExc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddExc.Click

        'vs5.0 04/03/2013
        FolderBrowserDialog1.ShowDialog()

        If FolderBrowserDialog1.SelectedPath <> "" Then
            lstExcludeFlds.Items.Add(FolderBrowserDialog1.SelectedPath)
        End If

        FolderBrowserDialog1.Reset()
    End Sub

    ''' <summary>
    ''' Deletes the grid's current row after a Yes answer. The number shown is Rows.IndexOf plus 1,
    ''' which is the FolderN number that row would get if the file were written now.
    ''' </summary>
    Private Sub btnDeleteFld_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteFld.Click
        Dim dtFolder As DataTable
        Dim drFolder As DataRow
        Dim strMessage As String

        Try
            If dtgFolders.CurrentRowIndex < 0 Then
                MsgBox("Please select a folder to delete.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
                dtgFolders.Focus()
                Exit Sub
            End If

            dtFolder = dtgFolders.DataSource
            drFolder = dtFolder.DefaultView(dtgFolders.CurrentRowIndex).Row

            strMessage = String.Format("Do you want to delete folder {0} with Drawer ID: {1}?", dtFolder.Rows.IndexOf(drFolder) + 1, drFolder.Item("DrawerID"))

            If MsgBox(strMessage, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Me.Text) = MsgBoxResult.No Then

                Exit Sub
            End If

            ' Rows here are only ever added, never accepted, so DataRow.Delete removes the row
            ' from Rows at once instead of just marking it Deleted, and the later rows move down
            ' by one. ClearFldTab then drops m_intSelected, which could now point at a different
            ' row.
            drFolder.Delete()
            ClearFldTab()
        Catch ex As Exception
            MsgBox("System error occurred. Check the log file for more details.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, "Manage MELBETIX Client Sync INI")
            m_objLogger.LogError(510, ex.ToString)
        Finally
            dtFolder = Nothing
            drFolder = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing when no item is selected; otherwise it asks for confirmation and removes the
    ''' selected path.
    ''' </summary>
    Private Sub btnDeleteExc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteExc.Click
        Dim strMessage As String

        If lstExcludeFlds.SelectedIndex < 0 Then
            Exit Sub
        End If

        strMessage = String.Format("Do you want to delete folder {0}?", lstExcludeFlds.Items(lstExcludeFlds.SelectedIndex))

        If MsgBox(strMessage, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Me.Text) = MsgBoxResult.No Then

            Exit Sub
        End If

        lstExcludeFlds.Items.RemoveAt(lstExcludeFlds.SelectedIndex)
        lstExcludeFlds.Refresh()
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Application.Exit()
    End Sub

    ''' <summary>
    ''' Validates, writes the file and then exits the application whether or not the write
    ''' succeeded; btnApply_Click runs the same steps without exiting.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click

        If Not ValidateINI() Then
            Exit Sub
        End If

        If UpdateINI(m_strINIPath) Then
            MsgBox("INI file updated successfully.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
        Else
            MsgBox("Error updating the INI file.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
        End If

        Application.Exit()

    End Sub

    ''' <summary>
    ''' Builds the whole file text in memory and overwrites the file with File.CreateText, so keys
    ''' not produced here are not kept. Sections come in the order General, E-mail, Sync, Database,
    ''' Folder1 to FolderN, Exclude; N is the table's row count. Returns True after writing; any
    ''' exception shows a message, is logged as 511, and the function returns False.
    ''' </summary>
    Private Function UpdateINI(ByVal strINIPath As String) As Boolean
        Dim objIniFile As IniFile
        Dim sbIniText As StringBuilder = New StringBuilder
        Dim dtFolder As DataTable
        Dim strFolder As String
        Dim x As Short
        Dim objFileStream As StreamWriter
        Dim objFile As File

        Try
            'vs5.1 09/17/2013
            objIniFile = New IniFile(strINIPath)
            dtFolder = dtgFolders.DataSource

            sbIniText.AppendFormat("[General]{0}", vbNewLine)
            sbIniText.AppendFormat("Folders={0}{1}", dtFolder.Rows.Count, vbNewLine)
            sbIniText.AppendFormat("TotalExcludeFolders={0}{1}", lstExcludeFlds.Items.Count, vbNewLine)
            sbIniText.AppendFormat("url={0}{1}", Me.m_strURL, vbNewLine)
            sbIniText.AppendFormat("LookupURL={0}{1}", Me.m_strLookupURL, vbNewLine)
            sbIniText.AppendFormat("TestURL={0}{1}", Me.m_strTestURL, vbNewLine)
            sbIniText.AppendFormat("MELBETIXUid={0}{1}", txtGFRUID.Text, vbNewLine)
            sbIniText.AppendFormat("MELBETIXPwd={0}{1}", Encrypt(txtGFRPWd.Text), vbNewLine)
            sbIniText.AppendFormat("Start={0}{1}", txtStart.Text, vbNewLine)
            sbIniText.AppendFormat("End={0}{1}", txtEnd.Text, vbNewLine)
            sbIniText.AppendFormat("Interval={0}{1}", txtInterval.Text, vbNewLine)

            'email
            sbIniText.Append(vbNewLine)

            sbIniText.AppendFormat("[E-mail]{0}", vbNewLine)
            ' Level is stored as the combo's index and ReadINIFile restores it with SelectedIndex
            ' = CInt(...), so reordering the combo's items changes what a saved file means.
            sbIniText.AppendFormat("Level={0}{1}", cboLevel.SelectedIndex, vbNewLine)
            sbIniText.AppendFormat("customer_address={0}{1}", txtCustEmailAdd.Text, vbNewLine)
            sbIniText.AppendFormat("seltevio_support={0}{1}", txtImmSupportAdd.Text, vbNewLine)
            sbIniText.AppendFormat("url={0}{1}", Me.m_strEmailURL, vbNewLine)
            sbIniText.AppendFormat("uid={0}{1}", Encrypt(txtNTLoginID.Text), vbNewLine)
            sbIniText.AppendFormat("pwd={0}{1}", Encrypt(txtNTPassword.Text), vbNewLine)


            sbIniText.Append(vbNewLine)
            sbIniText.AppendFormat("[Sync]{0}", vbNewLine)
            sbIniText.AppendFormat("url={0}{1}", Me.m_strSyncURL, vbNewLine)

            'database 
            sbIniText.Append(vbNewLine)
            sbIniText.AppendFormat("[Database]{0}", vbNewLine)
            sbIniText.AppendFormat("DSN={0}{1}", txtDSN.Text, vbNewLine)
            sbIniText.AppendFormat("DBUser={0}{1}", txtDBUserName.Text, vbNewLine)
            sbIniText.AppendFormat("DBPWD={0}{1}", Encrypt(txtDBPassword.Text), vbNewLine)

            sbIniText.AppendFormat("DBClientNameField={0}{1}", txtDBClientName.Text, vbNewLine)
            sbIniText.AppendFormat("DBQuery={0}{1}", txtDBScript.Text, vbNewLine)

            ' For x = 0 To -1 runs no iterations, so an empty table writes no folder sections;
            ' ValidateINI rejects zero rows before that can happen. Because + binds tighter than
            ' &, the name is "Folder" followed by x + 1, so the third row becomes [Folder3].
            For x = 0 To CShort(dtFolder.Rows.Count - 1)
                strFolder = "Folder" & x + 1
                sbIniText.Append(vbNewLine)
                sbIniText.AppendFormat("[{0}]{1}", strFolder, vbNewLine)
                sbIniText.AppendFormat("Folder={0}{1}", dtFolder.Rows(x).Item("Folder"), vbNewLine)

                sbIniText.AppendFormat("CheckSubFolder={0}{1}", dtFolder.Rows(x).Item("ChkSubFld"), vbNewLine)
                sbIniText.AppendFormat("MELBETIXDrawerID={0}{1}", dtFolder.Rows(x).Item("DrawerID"), vbNewLine)
                sbIniText.AppendFormat("MELBETIXCabinetID={0}{1}", dtFolder.Rows(x).Item("CabinetID"), vbNewLine)
                sbIniText.AppendFormat("ScriptName={0}{1}", dtFolder.Rows(x).Item("ScriptName"), vbNewLine)
                sbIniText.AppendFormat("ScriptFunction={0}{1}", dtFolder.Rows(x).Item("ScriptFn"), vbNewLine)

                sbIniText.AppendFormat("Delimiter={0}{1}", dtFolder.Rows(x).Item("Delimiter"), vbNewLine)
                sbIniText.AppendFormat("ZipDir={0}{1}", dtFolder.Rows(x).Item("ZipDir"), vbNewLine)
                sbIniText.AppendFormat("Zip={0}{1}", dtFolder.Rows(x).Item("Zip"), vbNewLine)
                sbIniText.AppendFormat("DoneAction={0}{1}", dtFolder.Rows(x).Item("DoneAction"), vbNewLine)
                sbIniText.AppendFormat("DoneMoveDir={0}{1}", dtFolder.Rows(x).Item("DoneMoveDir"), vbNewLine)
                sbIniText.AppendFormat("ErrorAction={0}{1}", dtFolder.Rows(x).Item("ErrorAction"), vbNewLine)
                sbIniText.AppendFormat("ErrorMoveDir={0}{1}", dtFolder.Rows(x).Item("ErrorMoveDir"), vbNewLine)

            Next

            sbIniText.Append(vbNewLine)
            sbIniText.AppendFormat("[{0}]{1}", "Exclude", vbNewLine)

            ' Exclude keys use the same FolderN pattern inside [Exclude]; an empty list writes
            ' only the section header.
            For x = 0 To CShort(lstExcludeFlds.Items.Count - 1)
                strFolder = "Folder" & x + 1
                sbIniText.AppendFormat("{0}={1}{2}", strFolder, lstExcludeFlds.Items(x), vbNewLine)
            Next

            ' WriteLine adds one more line break after the text, which already ends with one.
            objFileStream = File.CreateText(strINIPath)
            objFileStream.WriteLine(sbIniText.ToString)
            objFileStream.Flush()
            objFileStream.Close()

            ' After the file is written, the encrypted credentials and the e-mail URL are written
            ' again to the same keys through the IniFile object.
            objIniFile.WriteString("General", "MELBETIXPwd", Encrypt(txtGFRPWd.Text))
            objIniFile.WriteString("E-mail", "url", m_strEmailURL)
            objIniFile.WriteString("E-mail", "uid", Encrypt(txtNTLoginID.Text))
            objIniFile.WriteString("E-mail", "pwd", Encrypt(txtNTPassword.Text))
            objIniFile.WriteString("Database", "DBPWD", Encrypt(txtDBPassword.Text))

            Return True

        Catch ex As Exception
            MsgBox("System error occurred. Check the log file for more details.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
            m_objLogger.LogError(511, ex.ToString)
        Finally
            objIniFile = Nothing
            dtFolder = Nothing
            objFileStream = Nothing
            objFile = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The DirectoryInfo is built outside the Try, so a malformed path throws to the caller, and
    ''' ValidateINI logs it as 513; only the Exists call is guarded here.
    ''' </summary>
    Private Function CheckIfFolderExits(ByVal strFolderPath As String) As Boolean
        Dim objDir As DirectoryInfo

        objDir = New DirectoryInfo(strFolderPath)
        Try
            Return objDir.Exists

        Catch ex As Exception
            MsgBox("System error occurred. Check the log file for more details.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
            m_objLogger.LogError(512, ex.ToString)
        Finally
            objDir = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Checks the general fields, the e-mail tab and every folder row in order. On the first
    ''' failure it switches to the tab that holds the field, focuses it and exits with the default
    ''' False. Start and end must be whole numbers from 1 to 2359 with start not after end, so 800
    ''' and 1730 pass while 1730 and 800 fail. The interval may be 1 to 1440, or exactly 0.
    ''' </summary>
    Private Function ValidateINI() As Boolean

        Dim iStartTime, iEndTime, iInterval As Short
        Dim dtFolder As DataTable

        Try
            If txtGFRUID.Text.Trim.Length = 0 Then
                MsgBox("Please enter MELBETIX User ID.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
                tbcManageINI.SelectedTab = tapGeneral
                txtGFRUID.Focus()
                Exit Function

            ElseIf txtGFRPWd.Text.Trim.Length = 0 Then
                MsgBox("Please enter MELBETIX Password.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
                tbcManageINI.SelectedTab = tapGeneral
                txtGFRPWd.Focus()
                Exit Function

            ElseIf txtStart.Text.Trim.Length = 0 Then
                MsgBox("Please enter start time.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
                tbcManageINI.SelectedTab = tapGeneral
                txtStart.Focus()
                Exit Function

            ElseIf txtEnd.Text.Trim.Length = 0 Then
                MsgBox("Please enter end time.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
                tbcManageINI.SelectedTab = tapGeneral
                txtEnd.Focus()
                Exit Function

            ElseIf txtInterval.Text.Trim.Length = 0 Then
                MsgBox("Please enter interval.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
                tbcManageINI.SelectedTab = tapGeneral
                txtInterval.Focus()
                Exit Function

                'vs5.1 09/17/2013
            ElseIf Not IsNumeric(txtStart.Text) Then
                MsgBox("Start time should be between 1-2400", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
                tbcManageINI.SelectedTab = tapGeneral
                txtStart.Focus()
                Exit Function
            ElseIf Not IsNumeric(txtEnd.Text) Then
                MsgBox("End time should be between 1-2400", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
                tbcManageINI.SelectedTab = tapGeneral
                txtEnd.Focus()
                Exit Function
            ElseIf Not IsNumeric(txtInterval.Text) Then
                MsgBox("Interval time should be between 1-1440", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
                tbcManageINI.SelectedTab = tapGeneral
                txtInterval.Focus()
                Exit Function
            End If

            ' IsNumeric accepted the text above, but CShort still throws OverflowException for
            ' values outside the Short range, such as 40000. The catch at the end then logs 513
            ' and the save is abandoned.
            iStartTime = CShort(txtStart.Text)

            iEndTime = CShort(txtEnd.Text)

            iInterval = CShort(txtInterval.Text)

            'vs5.1 09/17/2013
            If iStartTime < 1 Or iStartTime > 2359 Then
                MsgBox("Start time should be between 1-2359", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
                tbcManageINI.SelectedTab = tapGeneral
                txtStart.Focus()
                Exit Function
            ElseIf iEndTime < 1 Or iEndTime > 2359 Then
                MsgBox("End time should be between 1-2359", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
                tbcManageINI.SelectedTab = tapGeneral
                txtEnd.Focus()
                Exit Function
            ElseIf (iInterval < 1 Or iInterval > 1440) And (iInterval <> 0) Then
                MsgBox("Interval time should be between 1-1440", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
                tbcManageINI.SelectedTab = tapGeneral
                txtInterval.Focus()
                Exit Function
            ElseIf iStartTime > iEndTime Then
                MsgBox("Start time should be less than end time.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
                tbcManageINI.SelectedTab = tapGeneral
                txtStart.Focus()
                Exit Function
            ElseIf cboLevel.SelectedIndex < 0 Then
                MsgBox("Please select the error level.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
                tbcManageINI.SelectedTab = tapEmail
                cboLevel.Focus()
                Exit Function
            ElseIf Not isValidEmail(txtCustEmailAdd.Text) Then
                MsgBox("Please enter a valid customer email address.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
                tbcManageINI.SelectedTab = tapEmail
                txtCustEmailAdd.Focus()
                Exit Function
            ElseIf Not isValidEmail(txtImmSupportAdd.Text) Then
                MsgBox("Please enter a valid seltevio email address.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
                tbcManageINI.SelectedTab = tapEmail
                txtImmSupportAdd.Focus()
                Exit Function
            End If

            dtFolder = dtgFolders.DataSource
            Dim strFolder As String

            ' At least one folder row is required before anything is written.
            If dtFolder.Rows.Count = 0 Then
                MsgBox("You have attempted to save an invalid folder. Please check to ensure that a folder has been specified.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
                tbcManageINI.SelectedTab = tapFolders
                dtgFolders.Focus()
                Exit Function
            End If

            ' Each row is checked again here because rows loaded from the INI never went through
            ' ValidateFolderTab. Folders that are set must also exist on disk, by
            ' CheckIfFolderExits: the watched folder always, the zip folder when Zip is true, and
            ' each move folder when its action is MOVE.
            For x As Short = 0 To CShort(dtFolder.Rows.Count - 1)

                strFolder = "Folder" & x + 1

                If dtFolder.Rows(x).Item("Folder").Trim.Length = 0 Then
                    MsgBox("Please enter folder.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
                    tbcManageINI.SelectedTab = tapFolders
                    dtgFolders.Focus()
                    Exit Function
                ElseIf Not CheckIfFolderExits(dtFolder.Rows(x).Item("Folder")) Then
                    MsgBox(String.Format("Invalid Folder {0}", dtFolder.Rows(x).Item("Folder")), MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
                    tbcManageINI.SelectedTab = tapFolders
                    dtgFolders.Focus()
                    Exit Function
                ElseIf dtFolder.Rows(x).Item("DrawerID").Trim.Length = 0 Then
                    MsgBox("Please enter drawer ID.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
                    tbcManageINI.SelectedTab = tapFolders
                    dtgFolders.Focus()
                    Exit Function
                ElseIf dtFolder.Rows(x).Item("CabinetID").Trim.Length = 0 Then
                    MsgBox("Please enter cabinet ID.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
                    tbcManageINI.SelectedTab = tapFolders
                    dtgFolders.Focus()
                    Exit Function
                ElseIf dtFolder.Rows(x).Item("ScriptName").Trim.Length = 0 Then
                    MsgBox("Please enter script file name.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
                    tbcManageINI.SelectedTab = tapFolders
                    dtgFolders.Focus()
                    Exit Function
                ElseIf dtFolder.Rows(x).Item("ScriptFn").Trim.Length = 0 Then
                    MsgBox("Please enter script function name.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
                    tbcManageINI.SelectedTab = tapFolders
                    dtgFolders.Focus()
                    Exit Function
                ElseIf Convert.ToBoolean(dtFolder.Rows(x).Item("Zip")) Then
                    If dtFolder.Rows(x).Item("ZipDir").Trim.Length = 0 Then
                        MsgBox("Please enter zip dir.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
                        tbcManageINI.SelectedTab = tapFolders
                        dtgFolders.Focus()
                        Exit Function
                        'vs5.1 09/17/2013
                    ElseIf Not CheckIfFolderExits(dtFolder.Rows(x).Item("ZipDir")) Then
                        MsgBox(String.Format("Invalid Zip Folder {0}", dtFolder.Rows(x).Item("ZipDir")), MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
                        tbcManageINI.SelectedTab = tapFolders
                        dtgFolders.Focus()
                        Exit Function
                    End If
                End If

                If dtFolder.Rows(x).Item("DoneAction").Trim.Length = 0 Then
                    MsgBox("Please select done action.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
                    tbcManageINI.SelectedTab = tapFolders
                    dtgFolders.Focus()
                    Exit Function
                ElseIf dtFolder.Rows(x).Item("DoneAction").Trim = "MOVE" Then
                    If dtFolder.Rows(x).Item("DoneMoveDir").Trim.Length = 0 Then
                        MsgBox("Please select done move folder.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
                        tbcManageINI.SelectedTab = tapFolders
                        dtgFolders.Focus()
                        Exit Function
                        'vs5.1 09/17/2013
                    ElseIf Not CheckIfFolderExits(dtFolder.Rows(x).Item("DoneMoveDir")) Then
                        MsgBox(String.Format("Invalid done move folder {0}", dtFolder.Rows(x).Item("DoneMoveDir")), MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
                        tbcManageINI.SelectedTab = tapFolders
                        dtgFolders.Focus()
                        Exit Function
                    End If
                End If

                If dtFolder.Rows(x).Item("ErrorAction").Trim.Length = 0 Then
                    MsgBox("Please select error action.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
                    tbcManageINI.SelectedTab = tapFolders
                    dtgFolders.Focus()
                    Exit Function
                ElseIf dtFolder.Rows(x).Item("ErrorAction").Trim = "MOVE" Then
                    If dtFolder.Rows(x).Item("ErrorMoveDir").Trim.Length = 0 Then
                        MsgBox("Please select error move folder.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
                        tbcManageINI.SelectedTab = tapFolders
                        dtgFolders.Focus()
                        Exit Function
                        'vs5.1 09/17/2013
                    ElseIf Not CheckIfFolderExits(dtFolder.Rows(x).Item("ErrorMoveDir")) Then
                        MsgBox(String.Format("Invalid error move folder {0}", dtFolder.Rows(x).Item("ErrorMoveDir")), MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
                        tbcManageINI.SelectedTab = tapFolders
                        dtgFolders.Focus()
                        Exit Function
                    End If
                End If
            Next
            Return True
        Catch ex As Exception
            MsgBox("System error occurred. Check the log file for more details.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
            m_objLogger.LogError(513, ex.ToString)
        Finally
            dtFolder = Nothing
        End Try
    End Function
    Private Function isValidEmail(ByVal strEmail As String) As Boolean
        Try
            If System.Text.RegularExpressions.Regex.IsMatch(strEmail, "\w+([-+.]\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*") Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Runs the same validate-and-write sequence as btnSave_Click, but the form stays open
    ''' afterwards.
    ''' </summary>
    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApply.Click
        If Not ValidateINI() Then
            Exit Sub
        End If

        If UpdateINI(m_strINIPath) Then
            MsgBox("INI file updated successfully.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
        Else
            MsgBox("Error updating the INI file.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
        End If
    End Sub

    ''' <summary>
    ''' Keeps the zip folder field and its browse button enabled only while Zip is ticked, and
    ''' clears the folder when Zip is unticked so a stale path is not saved with zipping off.
    ''' </summary>
    Private Sub chkZip_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkZip.CheckedChanged
        txtZipFolder.Enabled = chkZip.Checked
        btnZipFldBrowse.Enabled = chkZip.Checked
        If chkZip.Checked = False Then
            txtZipFolder.Text = ""
        End If
    End Sub

    Private Sub tapFolders_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tapFolders.Click


    End Sub

    ''' <summary>
    ''' Disables the done move folder and its browse button when the action is delete or rename in
    ''' any letter case; any other text, including none, enables them. The folder text itself is
    ''' left as it is.
    ''' </summary>
    Private Sub cboDoneAction_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboDoneAction.SelectedIndexChanged
        txtDoneMoveFld.Enabled = Not (cboDoneAction.Text.ToLower = "delete" Or cboDoneAction.Text.ToLower = "rename")
        btnDoneBrowse.Enabled = Not (cboDoneAction.Text.ToLower = "delete" Or cboDoneAction.Text.ToLower = "rename")
    End Sub

    Private Sub txtDelimiter_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDelimiter.TextChanged

    End Sub

    Private Sub lblDelimiter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblDelimiter.Click

    End Sub

    Private Sub txtGFRUID_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtGFRUID.TextChanged

    End Sub

    Private Sub Label29_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Applies the same enable rule to the error move folder and its browse button, based on the
    ''' error action.
    ''' </summary>
    Private Sub cboErrorAction_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboErrorAction.SelectedIndexChanged
        txtErrMoveFld.Enabled = Not (cboErrorAction.Text.ToLower = "delete" Or cboErrorAction.Text.ToLower = "rename")
        btnErrBrowse.Enabled = Not (cboErrorAction.Text.ToLower = "delete" Or cboErrorAction.Text.ToLower = "rename")
    End Sub
End Class
