Partial Class Manage
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents tbcManageINI As System.Windows.Forms.TabControl
    Friend WithEvents tapEmail As System.Windows.Forms.TabPage
    Friend WithEvents tapFolders As System.Windows.Forms.TabPage
    Friend WithEvents tapExclude As System.Windows.Forms.TabPage
    Friend WithEvents tapGeneral As System.Windows.Forms.TabPage
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtGFRUID As System.Windows.Forms.TextBox
    Friend WithEvents txtGFRPWd As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents txtStart As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtEnd As System.Windows.Forms.TextBox
    Friend WithEvents txtInterval As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtNTPassword As System.Windows.Forms.TextBox
    Friend WithEvents txtNTLoginID As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtImmSupportAdd As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents txtCustEmailAdd As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents cboLevel As System.Windows.Forms.ComboBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents txtErrMoveFld As System.Windows.Forms.TextBox
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents txtDBUserName As System.Windows.Forms.TextBox
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents txtDSN As System.Windows.Forms.TextBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents lblDelimiter As System.Windows.Forms.Label
    Friend WithEvents txtDBClientName As System.Windows.Forms.TextBox
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents txtDBScript As System.Windows.Forms.TextBox
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents txtDoneMoveFld As System.Windows.Forms.TextBox
    Friend WithEvents chkSubFolder As System.Windows.Forms.CheckBox
    Friend WithEvents chkZip As System.Windows.Forms.CheckBox
    Friend WithEvents txtFolder As System.Windows.Forms.TextBox
    Friend WithEvents btnAddExc As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnFldBrowse As System.Windows.Forms.Button
    Friend WithEvents txtZipFolder As System.Windows.Forms.TextBox
    Friend WithEvents btnZipFldBrowse As System.Windows.Forms.Button
    Friend WithEvents txtDrawerID As System.Windows.Forms.TextBox
    Friend WithEvents txtCabinetID As System.Windows.Forms.TextBox
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents txtScriptFileName As System.Windows.Forms.TextBox
    Friend WithEvents cboErrorAction As System.Windows.Forms.ComboBox
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents txtScriptFnName As System.Windows.Forms.TextBox
    Friend WithEvents btnDeleteExc As System.Windows.Forms.Button
    Friend WithEvents cboDoneAction As System.Windows.Forms.ComboBox
    Friend WithEvents btnDoneBrowse As System.Windows.Forms.Button
    Friend WithEvents btnErrBrowse As System.Windows.Forms.Button
    Friend WithEvents dtgFolders As System.Windows.Forms.DataGrid
    Friend WithEvents btnAddFld As System.Windows.Forms.Button
    Friend WithEvents btnUpdateFld As System.Windows.Forms.Button
    Friend WithEvents btnDeleteFld As System.Windows.Forms.Button
    Friend WithEvents lstExcludeFlds As System.Windows.Forms.ListBox
    Friend WithEvents btnApply As System.Windows.Forms.Button
    Friend WithEvents txtDelimiter As System.Windows.Forms.TextBox
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents tapDatabase As System.Windows.Forms.TabPage
    Friend WithEvents txtDBPassword As System.Windows.Forms.TextBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.tbcManageINI = New System.Windows.Forms.TabControl
        Me.tapGeneral = New System.Windows.Forms.TabPage
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.txtEnd = New System.Windows.Forms.TextBox
        Me.txtInterval = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtStart = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtGFRPWd = New System.Windows.Forms.TextBox
        Me.txtGFRUID = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.tapFolders = New System.Windows.Forms.TabPage
        Me.txtDelimiter = New System.Windows.Forms.TextBox
        Me.lblDelimiter = New System.Windows.Forms.Label
        Me.btnDeleteFld = New System.Windows.Forms.Button
        Me.btnUpdateFld = New System.Windows.Forms.Button
        Me.btnAddFld = New System.Windows.Forms.Button
        Me.dtgFolders = New System.Windows.Forms.DataGrid
        Me.btnErrBrowse = New System.Windows.Forms.Button
        Me.btnDoneBrowse = New System.Windows.Forms.Button
        Me.txtErrMoveFld = New System.Windows.Forms.TextBox
        Me.txtDoneMoveFld = New System.Windows.Forms.TextBox
        Me.cboErrorAction = New System.Windows.Forms.ComboBox
        Me.cboDoneAction = New System.Windows.Forms.ComboBox
        Me.txtScriptFnName = New System.Windows.Forms.TextBox
        Me.txtScriptFileName = New System.Windows.Forms.TextBox
        Me.txtCabinetID = New System.Windows.Forms.TextBox
        Me.txtDrawerID = New System.Windows.Forms.TextBox
        Me.btnZipFldBrowse = New System.Windows.Forms.Button
        Me.txtZipFolder = New System.Windows.Forms.TextBox
        Me.btnFldBrowse = New System.Windows.Forms.Button
        Me.txtFolder = New System.Windows.Forms.TextBox
        Me.Label23 = New System.Windows.Forms.Label
        Me.Label22 = New System.Windows.Forms.Label
        Me.Label21 = New System.Windows.Forms.Label
        Me.Label20 = New System.Windows.Forms.Label
        Me.chkZip = New System.Windows.Forms.CheckBox
        Me.Label19 = New System.Windows.Forms.Label
        Me.Label18 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.chkSubFolder = New System.Windows.Forms.CheckBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.tapExclude = New System.Windows.Forms.TabPage
        Me.btnDeleteExc = New System.Windows.Forms.Button
        Me.btnAddExc = New System.Windows.Forms.Button
        Me.lstExcludeFlds = New System.Windows.Forms.ListBox
        Me.Label24 = New System.Windows.Forms.Label
        Me.tapEmail = New System.Windows.Forms.TabPage
        Me.txtNTPassword = New System.Windows.Forms.TextBox
        Me.txtNTLoginID = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.txtImmSupportAdd = New System.Windows.Forms.TextBox
        Me.Label16 = New System.Windows.Forms.Label
        Me.txtCustEmailAdd = New System.Windows.Forms.TextBox
        Me.Label15 = New System.Windows.Forms.Label
        Me.cboLevel = New System.Windows.Forms.ComboBox
        Me.Label14 = New System.Windows.Forms.Label
        Me.tapDatabase = New System.Windows.Forms.TabPage
        Me.txtDBPassword = New System.Windows.Forms.TextBox
        Me.txtDBUserName = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label25 = New System.Windows.Forms.Label
        Me.txtDBScript = New System.Windows.Forms.TextBox
        Me.Label26 = New System.Windows.Forms.Label
        Me.txtDBClientName = New System.Windows.Forms.TextBox
        Me.Label27 = New System.Windows.Forms.Label
        Me.txtDSN = New System.Windows.Forms.TextBox
        Me.Label28 = New System.Windows.Forms.Label
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog
        Me.btnSave = New System.Windows.Forms.Button
        Me.btnClose = New System.Windows.Forms.Button
        Me.btnApply = New System.Windows.Forms.Button
        Me.tbcManageINI.SuspendLayout()
        Me.tapGeneral.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.tapFolders.SuspendLayout()
        CType(Me.dtgFolders, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tapExclude.SuspendLayout()
        Me.tapEmail.SuspendLayout()
        Me.tapDatabase.SuspendLayout()
        Me.SuspendLayout()
        '
        'tbcManageINI
        '
        Me.tbcManageINI.Controls.Add(Me.tapGeneral)
        Me.tbcManageINI.Controls.Add(Me.tapFolders)
        Me.tbcManageINI.Controls.Add(Me.tapExclude)
        Me.tbcManageINI.Controls.Add(Me.tapEmail)
        Me.tbcManageINI.Controls.Add(Me.tapDatabase)
        Me.tbcManageINI.Location = New System.Drawing.Point(8, 8)
        Me.tbcManageINI.Name = "tbcManageINI"
        Me.tbcManageINI.SelectedIndex = 0
        Me.tbcManageINI.Size = New System.Drawing.Size(728, 392)
        Me.tbcManageINI.TabIndex = 0
        '
        'tapGeneral
        '
        Me.tapGeneral.Controls.Add(Me.GroupBox1)
        Me.tapGeneral.Controls.Add(Me.txtGFRPWd)
        Me.tapGeneral.Controls.Add(Me.txtGFRUID)
        Me.tapGeneral.Controls.Add(Me.Label6)
        Me.tapGeneral.Controls.Add(Me.Label5)
        Me.tapGeneral.Location = New System.Drawing.Point(4, 22)
        Me.tapGeneral.Name = "tapGeneral"
        Me.tapGeneral.Size = New System.Drawing.Size(720, 366)
        Me.tapGeneral.TabIndex = 4
        Me.tapGeneral.Text = "General"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtEnd)
        Me.GroupBox1.Controls.Add(Me.txtInterval)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.txtStart)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Location = New System.Drawing.Point(16, 88)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(272, 120)
        Me.GroupBox1.TabIndex = 6
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Scheduling"
        '
        'txtEnd
        '
        Me.txtEnd.Location = New System.Drawing.Point(120, 80)
        Me.txtEnd.MaxLength = 4
        Me.txtEnd.Name = "txtEnd"
        Me.txtEnd.TabIndex = 5
        Me.txtEnd.Text = ""
        '
        'txtInterval
        '
        Me.txtInterval.Location = New System.Drawing.Point(120, 52)
        Me.txtInterval.MaxLength = 4
        Me.txtInterval.Name = "txtInterval"
        Me.txtInterval.TabIndex = 3
        Me.txtInterval.Text = ""
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(40, 55)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(56, 15)
        Me.Label7.TabIndex = 2
        Me.Label7.Text = "Interval"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(40, 83)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(40, 15)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "End"
        '
        'txtStart
        '
        Me.txtStart.Location = New System.Drawing.Point(120, 24)
        Me.txtStart.MaxLength = 4
        Me.txtStart.Name = "txtStart"
        Me.txtStart.TabIndex = 1
        Me.txtStart.Text = ""
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(40, 27)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(64, 15)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Start"
        '
        'txtGFRPWd
        '
        Me.txtGFRPWd.Location = New System.Drawing.Point(136, 56)
        Me.txtGFRPWd.Name = "txtGFRPWd"
        Me.txtGFRPWd.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtGFRPWd.Size = New System.Drawing.Size(200, 20)
        Me.txtGFRPWd.TabIndex = 5
        Me.txtGFRPWd.Text = ""
        '
        'txtGFRUID
        '
        Me.txtGFRUID.Location = New System.Drawing.Point(136, 24)
        Me.txtGFRUID.Name = "txtGFRUID"
        Me.txtGFRUID.Size = New System.Drawing.Size(200, 20)
        Me.txtGFRUID.TabIndex = 3
        Me.txtGFRUID.Text = ""
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(16, 56)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(100, 15)
        Me.Label6.TabIndex = 4
        Me.Label6.Text = "MELBETIX Password"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(16, 24)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(100, 15)
        Me.Label5.TabIndex = 2
        Me.Label5.Text = "MELBETIX User ID"
        '
        'tapFolders
        '
        Me.tapFolders.Controls.Add(Me.txtDelimiter)
        Me.tapFolders.Controls.Add(Me.lblDelimiter)
        Me.tapFolders.Controls.Add(Me.btnDeleteFld)
        Me.tapFolders.Controls.Add(Me.btnUpdateFld)
        Me.tapFolders.Controls.Add(Me.btnAddFld)
        Me.tapFolders.Controls.Add(Me.dtgFolders)
        Me.tapFolders.Controls.Add(Me.btnErrBrowse)
        Me.tapFolders.Controls.Add(Me.btnDoneBrowse)
        Me.tapFolders.Controls.Add(Me.txtErrMoveFld)
        Me.tapFolders.Controls.Add(Me.txtDoneMoveFld)
        Me.tapFolders.Controls.Add(Me.cboErrorAction)
        Me.tapFolders.Controls.Add(Me.cboDoneAction)
        Me.tapFolders.Controls.Add(Me.txtScriptFnName)
        Me.tapFolders.Controls.Add(Me.txtScriptFileName)
        Me.tapFolders.Controls.Add(Me.txtCabinetID)
        Me.tapFolders.Controls.Add(Me.txtDrawerID)
        Me.tapFolders.Controls.Add(Me.btnZipFldBrowse)
        Me.tapFolders.Controls.Add(Me.txtZipFolder)
        Me.tapFolders.Controls.Add(Me.btnFldBrowse)
        Me.tapFolders.Controls.Add(Me.txtFolder)
        Me.tapFolders.Controls.Add(Me.Label23)
        Me.tapFolders.Controls.Add(Me.Label22)
        Me.tapFolders.Controls.Add(Me.Label21)
        Me.tapFolders.Controls.Add(Me.Label20)
        Me.tapFolders.Controls.Add(Me.chkZip)
        Me.tapFolders.Controls.Add(Me.Label19)
        Me.tapFolders.Controls.Add(Me.Label18)
        Me.tapFolders.Controls.Add(Me.Label13)
        Me.tapFolders.Controls.Add(Me.chkSubFolder)
        Me.tapFolders.Controls.Add(Me.Label12)
        Me.tapFolders.Controls.Add(Me.Label11)
        Me.tapFolders.Controls.Add(Me.Label10)
        Me.tapFolders.Location = New System.Drawing.Point(4, 22)
        Me.tapFolders.Name = "tapFolders"
        Me.tapFolders.Size = New System.Drawing.Size(720, 366)
        Me.tapFolders.TabIndex = 2
        Me.tapFolders.Text = "Folders"
        '
        'txtDelimiter
        '
        Me.txtDelimiter.Location = New System.Drawing.Point(112, 192)
        Me.txtDelimiter.Name = "txtDelimiter"
        Me.txtDelimiter.Size = New System.Drawing.Size(121, 20)
        Me.txtDelimiter.TabIndex = 31
        Me.txtDelimiter.Text = ""
        '
        'lblDelimiter
        '
        Me.lblDelimiter.Location = New System.Drawing.Point(16, 192)
        Me.lblDelimiter.Name = "lblDelimiter"
        Me.lblDelimiter.Size = New System.Drawing.Size(88, 15)
        Me.lblDelimiter.TabIndex = 30
        Me.lblDelimiter.Text = "Delimiter"
        '
        'btnDeleteFld
        '
        Me.btnDeleteFld.Location = New System.Drawing.Point(614, 200)
        Me.btnDeleteFld.Name = "btnDeleteFld"
        Me.btnDeleteFld.TabIndex = 28
        Me.btnDeleteFld.Text = "Delete"
        '
        'btnUpdateFld
        '
        Me.btnUpdateFld.Location = New System.Drawing.Point(531, 200)
        Me.btnUpdateFld.Name = "btnUpdateFld"
        Me.btnUpdateFld.TabIndex = 27
        Me.btnUpdateFld.Text = "Update"
        '
        'btnAddFld
        '
        Me.btnAddFld.Location = New System.Drawing.Point(448, 200)
        Me.btnAddFld.Name = "btnAddFld"
        Me.btnAddFld.TabIndex = 26
        Me.btnAddFld.Text = "Add"
        '
        'dtgFolders
        '
        Me.dtgFolders.CaptionVisible = False
        Me.dtgFolders.DataMember = ""
        Me.dtgFolders.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dtgFolders.Location = New System.Drawing.Point(16, 224)
        Me.dtgFolders.Name = "dtgFolders"
        Me.dtgFolders.Size = New System.Drawing.Size(680, 128)
        Me.dtgFolders.TabIndex = 29
        '
        'btnErrBrowse
        '
        Me.btnErrBrowse.Location = New System.Drawing.Point(624, 156)
        Me.btnErrBrowse.Name = "btnErrBrowse"
        Me.btnErrBrowse.TabIndex = 25
        Me.btnErrBrowse.Text = "Browse"
        '
        'btnDoneBrowse
        '
        Me.btnDoneBrowse.Location = New System.Drawing.Point(624, 127)
        Me.btnDoneBrowse.Name = "btnDoneBrowse"
        Me.btnDoneBrowse.TabIndex = 20
        Me.btnDoneBrowse.Text = "Browse"
        '
        'txtErrMoveFld
        '
        Me.txtErrMoveFld.Location = New System.Drawing.Point(384, 157)
        Me.txtErrMoveFld.Name = "txtErrMoveFld"
        Me.txtErrMoveFld.Size = New System.Drawing.Size(232, 20)
        Me.txtErrMoveFld.TabIndex = 24
        Me.txtErrMoveFld.Text = ""
        '
        'txtDoneMoveFld
        '
        Me.txtDoneMoveFld.Location = New System.Drawing.Point(384, 128)
        Me.txtDoneMoveFld.Name = "txtDoneMoveFld"
        Me.txtDoneMoveFld.Size = New System.Drawing.Size(232, 20)
        Me.txtDoneMoveFld.TabIndex = 19
        Me.txtDoneMoveFld.Text = ""
        '
        'cboErrorAction
        '
        Me.cboErrorAction.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboErrorAction.Items.AddRange(New Object() {"MOVE", "RENAME", "DELETE", "LEAVE"})
        Me.cboErrorAction.Location = New System.Drawing.Point(112, 157)
        Me.cboErrorAction.Name = "cboErrorAction"
        Me.cboErrorAction.Size = New System.Drawing.Size(121, 21)
        Me.cboErrorAction.TabIndex = 22
        '
        'cboDoneAction
        '
        Me.cboDoneAction.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDoneAction.Items.AddRange(New Object() {"MOVE", "RENAME", "DELETE"})
        Me.cboDoneAction.Location = New System.Drawing.Point(112, 128)
        Me.cboDoneAction.Name = "cboDoneAction"
        Me.cboDoneAction.Size = New System.Drawing.Size(121, 21)
        Me.cboDoneAction.TabIndex = 17
        '
        'txtScriptFnName
        '
        Me.txtScriptFnName.Location = New System.Drawing.Point(384, 100)
        Me.txtScriptFnName.Name = "txtScriptFnName"
        Me.txtScriptFnName.TabIndex = 15
        Me.txtScriptFnName.Text = "GenIdxXML"
        '
        'txtScriptFileName
        '
        Me.txtScriptFileName.Location = New System.Drawing.Point(112, 100)
        Me.txtScriptFileName.Name = "txtScriptFileName"
        Me.txtScriptFileName.Size = New System.Drawing.Size(121, 20)
        Me.txtScriptFileName.TabIndex = 13
        Me.txtScriptFileName.Text = "script_tax.vbs"
        '
        'txtCabinetID
        '
        Me.txtCabinetID.Location = New System.Drawing.Point(384, 72)
        Me.txtCabinetID.Name = "txtCabinetID"
        Me.txtCabinetID.Size = New System.Drawing.Size(136, 20)
        Me.txtCabinetID.TabIndex = 11
        Me.txtCabinetID.Text = ""
        '
        'txtDrawerID
        '
        Me.txtDrawerID.Location = New System.Drawing.Point(112, 72)
        Me.txtDrawerID.Name = "txtDrawerID"
        Me.txtDrawerID.Size = New System.Drawing.Size(121, 20)
        Me.txtDrawerID.TabIndex = 9
        Me.txtDrawerID.Text = ""
        '
        'btnZipFldBrowse
        '
        Me.btnZipFldBrowse.Enabled = False
        Me.btnZipFldBrowse.Location = New System.Drawing.Point(448, 43)
        Me.btnZipFldBrowse.Name = "btnZipFldBrowse"
        Me.btnZipFldBrowse.TabIndex = 6
        Me.btnZipFldBrowse.Text = "Browse"
        '
        'txtZipFolder
        '
        Me.txtZipFolder.Enabled = False
        Me.txtZipFolder.Location = New System.Drawing.Point(112, 44)
        Me.txtZipFolder.Name = "txtZipFolder"
        Me.txtZipFolder.Size = New System.Drawing.Size(328, 20)
        Me.txtZipFolder.TabIndex = 5
        Me.txtZipFolder.Text = ""
        '
        'btnFldBrowse
        '
        Me.btnFldBrowse.Location = New System.Drawing.Point(448, 15)
        Me.btnFldBrowse.Name = "btnFldBrowse"
        Me.btnFldBrowse.TabIndex = 2
        Me.btnFldBrowse.Text = "Browse"
        '
        'txtFolder
        '
        Me.txtFolder.Location = New System.Drawing.Point(112, 16)
        Me.txtFolder.Name = "txtFolder"
        Me.txtFolder.Size = New System.Drawing.Size(328, 20)
        Me.txtFolder.TabIndex = 1
        Me.txtFolder.Text = ""
        '
        'Label23
        '
        Me.Label23.Location = New System.Drawing.Point(256, 160)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(120, 15)
        Me.Label23.TabIndex = 23
        Me.Label23.Text = "Move Folder"
        '
        'Label22
        '
        Me.Label22.Location = New System.Drawing.Point(16, 160)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(88, 15)
        Me.Label22.TabIndex = 21
        Me.Label22.Text = "Error Action"
        '
        'Label21
        '
        Me.Label21.Location = New System.Drawing.Point(256, 131)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(120, 15)
        Me.Label21.TabIndex = 18
        Me.Label21.Text = "Move Folder"
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(16, 131)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(88, 15)
        Me.Label20.TabIndex = 16
        Me.Label20.Text = "Done Action"
        '
        'chkZip
        '
        Me.chkZip.Location = New System.Drawing.Point(536, 47)
        Me.chkZip.Name = "chkZip"
        Me.chkZip.Size = New System.Drawing.Size(64, 15)
        Me.chkZip.TabIndex = 7
        Me.chkZip.Text = "Zip"
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(16, 47)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(88, 15)
        Me.Label19.TabIndex = 4
        Me.Label19.Text = "Zip Folder"
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(256, 103)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(120, 15)
        Me.Label18.TabIndex = 14
        Me.Label18.Text = "Script Function Name"
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(16, 103)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(88, 15)
        Me.Label13.TabIndex = 12
        Me.Label13.Text = "Script File Name"
        '
        'chkSubFolder
        '
        Me.chkSubFolder.Location = New System.Drawing.Point(536, 19)
        Me.chkSubFolder.Name = "chkSubFolder"
        Me.chkSubFolder.Size = New System.Drawing.Size(120, 15)
        Me.chkSubFolder.TabIndex = 3
        Me.chkSubFolder.Text = "Sub Folder"
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(256, 75)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(120, 15)
        Me.Label12.TabIndex = 10
        Me.Label12.Text = "MELBETIX Cabinet ID"
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(16, 75)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(88, 15)
        Me.Label11.TabIndex = 8
        Me.Label11.Text = "MELBETIX Drawer ID"
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(16, 19)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(88, 15)
        Me.Label10.TabIndex = 0
        Me.Label10.Text = "Folder"
        '
        'tapExclude
        '
        Me.tapExclude.Controls.Add(Me.btnDeleteExc)
        Me.tapExclude.Controls.Add(Me.btnAddExc)
        Me.tapExclude.Controls.Add(Me.lstExcludeFlds)
        Me.tapExclude.Controls.Add(Me.Label24)
        Me.tapExclude.Location = New System.Drawing.Point(4, 22)
        Me.tapExclude.Name = "tapExclude"
        Me.tapExclude.Size = New System.Drawing.Size(720, 366)
        Me.tapExclude.TabIndex = 3
        Me.tapExclude.Text = "Exclude"
        '
        'btnDeleteExc
        '
        Me.btnDeleteExc.Location = New System.Drawing.Point(509, 40)
        Me.btnDeleteExc.Name = "btnDeleteExc"
        Me.btnDeleteExc.TabIndex = 2
        Me.btnDeleteExc.Text = "Delete"
        '
        'btnAddExc
        '
        Me.btnAddExc.Location = New System.Drawing.Point(424, 40)
        Me.btnAddExc.Name = "btnAddExc"
        Me.btnAddExc.TabIndex = 1
        Me.btnAddExc.Text = "Add"
        '
        'lstExcludeFlds
        '
        Me.lstExcludeFlds.Location = New System.Drawing.Point(24, 63)
        Me.lstExcludeFlds.Name = "lstExcludeFlds"
        Me.lstExcludeFlds.Size = New System.Drawing.Size(560, 238)
        Me.lstExcludeFlds.TabIndex = 3
        '
        'Label24
        '
        Me.Label24.Location = New System.Drawing.Point(24, 40)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(200, 15)
        Me.Label24.TabIndex = 0
        Me.Label24.Text = "List of Folders to be excluded"
        '
        'tapEmail
        '
        Me.tapEmail.Controls.Add(Me.txtNTPassword)
        Me.tapEmail.Controls.Add(Me.txtNTLoginID)
        Me.tapEmail.Controls.Add(Me.Label8)
        Me.tapEmail.Controls.Add(Me.Label9)
        Me.tapEmail.Controls.Add(Me.txtImmSupportAdd)
        Me.tapEmail.Controls.Add(Me.Label16)
        Me.tapEmail.Controls.Add(Me.txtCustEmailAdd)
        Me.tapEmail.Controls.Add(Me.Label15)
        Me.tapEmail.Controls.Add(Me.cboLevel)
        Me.tapEmail.Controls.Add(Me.Label14)
        Me.tapEmail.Location = New System.Drawing.Point(4, 22)
        Me.tapEmail.Name = "tapEmail"
        Me.tapEmail.Size = New System.Drawing.Size(720, 366)
        Me.tapEmail.TabIndex = 1
        Me.tapEmail.Text = "Email"
        '
        'txtNTPassword
        '
        Me.txtNTPassword.Location = New System.Drawing.Point(152, 152)
        Me.txtNTPassword.Name = "txtNTPassword"
        Me.txtNTPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtNTPassword.Size = New System.Drawing.Size(160, 20)
        Me.txtNTPassword.TabIndex = 11
        Me.txtNTPassword.Text = ""
        '
        'txtNTLoginID
        '
        Me.txtNTLoginID.Location = New System.Drawing.Point(152, 120)
        Me.txtNTLoginID.Name = "txtNTLoginID"
        Me.txtNTLoginID.Size = New System.Drawing.Size(160, 20)
        Me.txtNTLoginID.TabIndex = 9
        Me.txtNTLoginID.Text = ""
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(40, 152)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(100, 15)
        Me.Label8.TabIndex = 10
        Me.Label8.Text = "Password"
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(40, 128)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(100, 15)
        Me.Label9.TabIndex = 8
        Me.Label9.Text = "Login ID"
        '
        'txtImmSupportAdd
        '
        Me.txtImmSupportAdd.Location = New System.Drawing.Point(152, 88)
        Me.txtImmSupportAdd.Name = "txtImmSupportAdd"
        Me.txtImmSupportAdd.Size = New System.Drawing.Size(200, 20)
        Me.txtImmSupportAdd.TabIndex = 5
        Me.txtImmSupportAdd.Text = ""
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(40, 88)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(96, 26)
        Me.Label16.TabIndex = 4
        Me.Label16.Text = "Seltevio  Support eMail"
        '
        'txtCustEmailAdd
        '
        Me.txtCustEmailAdd.Location = New System.Drawing.Point(152, 56)
        Me.txtCustEmailAdd.Name = "txtCustEmailAdd"
        Me.txtCustEmailAdd.Size = New System.Drawing.Size(200, 20)
        Me.txtCustEmailAdd.TabIndex = 3
        Me.txtCustEmailAdd.Text = ""
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(40, 56)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(100, 15)
        Me.Label15.TabIndex = 2
        Me.Label15.Text = "Customer email"
        '
        'cboLevel
        '
        Me.cboLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboLevel.Items.AddRange(New Object() {"Errors Only", "Success and errors"})
        Me.cboLevel.Location = New System.Drawing.Point(152, 24)
        Me.cboLevel.Name = "cboLevel"
        Me.cboLevel.Size = New System.Drawing.Size(121, 21)
        Me.cboLevel.TabIndex = 1
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(40, 24)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(100, 15)
        Me.Label14.TabIndex = 0
        Me.Label14.Text = "Level"
        '
        'tapDatabase
        '
        Me.tapDatabase.Controls.Add(Me.txtDBPassword)
        Me.tapDatabase.Controls.Add(Me.txtDBUserName)
        Me.tapDatabase.Controls.Add(Me.Label1)
        Me.tapDatabase.Controls.Add(Me.Label25)
        Me.tapDatabase.Controls.Add(Me.txtDBScript)
        Me.tapDatabase.Controls.Add(Me.Label26)
        Me.tapDatabase.Controls.Add(Me.txtDBClientName)
        Me.tapDatabase.Controls.Add(Me.Label27)
        Me.tapDatabase.Controls.Add(Me.txtDSN)
        Me.tapDatabase.Controls.Add(Me.Label28)
        Me.tapDatabase.Location = New System.Drawing.Point(4, 22)
        Me.tapDatabase.Name = "tapDatabase"
        Me.tapDatabase.Size = New System.Drawing.Size(720, 366)
        Me.tapDatabase.TabIndex = 5
        Me.tapDatabase.Text = "Database"
        '
        'txtDBPassword
        '
        Me.txtDBPassword.Location = New System.Drawing.Point(160, 104)
        Me.txtDBPassword.Name = "txtDBPassword"
        Me.txtDBPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtDBPassword.Size = New System.Drawing.Size(160, 20)
        Me.txtDBPassword.TabIndex = 21
        Me.txtDBPassword.Text = ""
        '
        'txtDBUserName
        '
        Me.txtDBUserName.Location = New System.Drawing.Point(160, 72)
        Me.txtDBUserName.Name = "txtDBUserName"
        Me.txtDBUserName.Size = New System.Drawing.Size(160, 20)
        Me.txtDBUserName.TabIndex = 19
        Me.txtDBUserName.Text = ""
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(32, 104)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(112, 15)
        Me.Label1.TabIndex = 20
        Me.Label1.Text = "DB Password"
        '
        'Label25
        '
        Me.Label25.Location = New System.Drawing.Point(32, 72)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(112, 15)
        Me.Label25.TabIndex = 18
        Me.Label25.Text = "DB UserName"
        '
        'txtDBScript
        '
        Me.txtDBScript.Location = New System.Drawing.Point(160, 168)
        Me.txtDBScript.Multiline = True
        Me.txtDBScript.Name = "txtDBScript"
        Me.txtDBScript.Size = New System.Drawing.Size(456, 168)
        Me.txtDBScript.TabIndex = 17
        Me.txtDBScript.Text = ""
        '
        'Label26
        '
        Me.Label26.Location = New System.Drawing.Point(32, 176)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(112, 15)
        Me.Label26.TabIndex = 16
        Me.Label26.Text = "DB Query"
        '
        'txtDBClientName
        '
        Me.txtDBClientName.Location = New System.Drawing.Point(160, 136)
        Me.txtDBClientName.Name = "txtDBClientName"
        Me.txtDBClientName.Size = New System.Drawing.Size(200, 20)
        Me.txtDBClientName.TabIndex = 15
        Me.txtDBClientName.Text = ""
        '
        'Label27
        '
        Me.Label27.Location = New System.Drawing.Point(32, 136)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(112, 26)
        Me.Label27.TabIndex = 14
        Me.Label27.Text = "DB ClientName Field"
        '
        'txtDSN
        '
        Me.txtDSN.Location = New System.Drawing.Point(160, 40)
        Me.txtDSN.Name = "txtDSN"
        Me.txtDSN.Size = New System.Drawing.Size(200, 20)
        Me.txtDSN.TabIndex = 13
        Me.txtDSN.Text = ""
        '
        'Label28
        '
        Me.Label28.Location = New System.Drawing.Point(32, 40)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(112, 15)
        Me.Label28.TabIndex = 12
        Me.Label28.Text = "DSN"
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(335, 408)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.TabIndex = 2
        Me.btnSave.Text = "Save"
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(418, 408)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.TabIndex = 3
        Me.btnClose.Text = "Close"
        '
        'btnApply
        '
        Me.btnApply.Location = New System.Drawing.Point(252, 408)
        Me.btnApply.Name = "btnApply"
        Me.btnApply.TabIndex = 1
        Me.btnApply.Text = "Apply"
        '
        'Manage
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(744, 437)
        Me.Controls.Add(Me.btnApply)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.tbcManageINI)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Manage"
        Me.Text = "File Import Configuration"
        Me.tbcManageINI.ResumeLayout(False)
        Me.tapGeneral.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.tapFolders.ResumeLayout(False)
        CType(Me.dtgFolders, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tapExclude.ResumeLayout(False)
        Me.tapEmail.ResumeLayout(False)
        Me.tapDatabase.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
