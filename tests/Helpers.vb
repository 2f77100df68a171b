Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.Reflection
Imports System.Windows.Forms

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: the programs' folder (the tests' own output folder), the web-service
''' replacement started as the service's peer, INI files, the logs and private members.
''' </summary>
Public Module Helpers

    Public ReadOnly AppDir As String = AppDomain.CurrentDomain.BaseDirectory
    Public ReadOnly IniPath As String = Path.Combine(AppDir, "MELBETIX_FileImport.ini")
    Public ReadOnly WorkDir As String = Path.Combine(AppDir, "work")
    Public ReadOnly StoreDir As String = Path.Combine(WorkDir, "store")
    Public Const Port As Integer = 18091
    Public ReadOnly BaseUrl As String = "http://127.0.0.1:" & Port
    Private m_objWebService As Process

    ''' <summary>
    ''' Starts the web-service replacement once, with the account user1/secret, and empties the
    ''' work folder, the log and the retry queue for the next test.
    ''' </summary>
    Public Sub Reset()
        If m_objWebService Is Nothing Then
            m_objWebService = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" {1} user1 secret ""{2}""", Path.Combine(AppDir, "WebService.exe"), Port, StoreDir)) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            m_objWebService.StandardOutput.ReadLine()
            AddHandler AppDomain.CurrentDomain.DomainUnload, Sub() m_objWebService.Kill()
        End If
        If Directory.Exists(WorkDir) Then Directory.Delete(WorkDir, True)
        Directory.CreateDirectory(StoreDir)
        If Directory.Exists(Path.Combine(AppDir, "Log")) Then Directory.Delete(Path.Combine(AppDir, "Log"), True)
        File.Delete(Path.Combine(AppDir, "handlefile.xml"))
        File.WriteAllText(Path.Combine(AppDir, "processed.xml"), "<processed></processed>")
    End Sub

    Public Function Work(ByVal strName As String) As String
        Dim strPath As String = Path.Combine(WorkDir, strName)
        Directory.CreateDirectory(strPath)
        Return strPath
    End Function

    Public Function EncryptMachine(ByVal strValue As String) As String
        Return New MeldaRen.Encryption().Encrypt_DPAPI(strValue)
    End Function

    ''' <summary>
    ''' Writes the service's INI, pointed at the web-service replacement, with one folder (when
    ''' strFolder is given) and the settings given as "Section/Key=Value" replacing the defaults.
    ''' </summary>
    Public Sub WriteIni(ByVal strFolder As String, ByVal ParamArray arrSettings() As String)
        Dim colSections As New Dictionary(Of String, List(Of String))
        Dim arrDefaults As String() = {
            "General/Folders=" & IIf(strFolder Is Nothing, "0", "1"), "General/TotalExcludeFolders=0",
            "General/url=" & BaseUrl & "/insertdoc.asp", "General/LookupURL=" & BaseUrl & "/getLookupValuesXml.asp",
            "General/TestURL=" & BaseUrl & "/status.html", "General/MELBETIXUid=user1",
            "General/MELBETIXPwd=" & EncryptMachine("secret"), "General/Start=" & Clock(-60), "General/End=" & Clock(-120), "General/Interval=15",
            "E-mail/Level=0", "E-mail/customer_address=customer@example.com", "E-mail/seltevio_support=support@example.com",
            "E-mail/url=" & BaseUrl & "/MELBETIXEmail.asp", "Sync/url=" & BaseUrl & "/sync_urls.asp",
            "Folder1/Folder=" & strFolder, "Folder1/CheckSubFolder=False", "Folder1/MELBETIXDrawerID=D7",
            "Folder1/MELBETIXCabinetID=C1", "Folder1/ScriptName=script_tax.vbs", "Folder1/ScriptFunction=GenIdxXML",
            "Folder1/Delimiter=_", "Folder1/Zip=False", "Folder1/DoneAction=LEAVE", "Folder1/ErrorAction=LEAVE"}
        Dim colValues As New Dictionary(Of String, String)
        For Each strSetting As String In arrDefaults.Concat(arrSettings)
            Dim intEquals As Integer = strSetting.IndexOf("="c)
            colValues(strSetting.Substring(0, intEquals)) = strSetting.Substring(intEquals + 1)
        Next
        Dim sbIni As New System.Text.StringBuilder
        For Each strSection As String In colValues.Keys.Select(Function(k) k.Split("/"c)(0)).Distinct
            If strSection = "Folder1" And strFolder Is Nothing Then Continue For
            sbIni.Append("[" & strSection & "]" & vbCrLf)
            For Each strKey As String In colValues.Keys.Where(Function(k) k.StartsWith(strSection & "/"))
                sbIni.Append(strKey.Split("/"c)(1) & "=" & colValues(strKey) & vbCrLf)
            Next
        Next
        File.WriteAllText(IniPath, sbIni.ToString)
    End Sub

    ''' <summary>
    ''' HHMM of now moved by the minutes given, the form the INI keeps its times in. The
    ''' default window, from an hour ago to two hours ago the next day, holds now at any hour.
    ''' </summary>
    Public Function Clock(ByVal intMinutes As Integer) As String
        Return DateTime.Now.AddMinutes(intMinutes).ToString("HHmm")
    End Function

    Public Function ReadLog(ByVal strPrefix As String) As String
        Dim strLog As String = Path.Combine(AppDir, "Log", strPrefix & " " & DateTime.Now.Year & "-" & DateTime.Now.Month & ".log")
        Return IIf(File.Exists(strLog), File.ReadAllText(strLog), "")
    End Function

    Public Function Mails() As String()
        Return Directory.GetFiles(StoreDir, "mail*.xml").Select(Function(f) File.ReadAllText(f)).ToArray
    End Function

    Public Function CallPrivate(ByVal objTarget As Object, ByVal strName As String, ByVal ParamArray arrArgs() As Object) As Object
        Try
            Return objTarget.GetType.GetMethod(strName, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(objTarget, arrArgs)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    ''' <summary>
    ''' A control or field of the form, or any private field.
    ''' </summary>
    Public Function Member(ByVal objTarget As Object, ByVal strName As String) As Object
        Dim objProperty As PropertyInfo = objTarget.GetType.GetProperty(strName, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
        If Not objProperty Is Nothing Then Return objProperty.GetValue(objTarget)
        Return objTarget.GetType.GetField(strName, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Static).GetValue(objTarget)
    End Function

    Public Sub SetField(ByVal objTarget As Object, ByVal strName As String, ByVal objValue As Object)
        objTarget.GetType.GetField(strName, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Static).SetValue(objTarget, objValue)
    End Sub

    ''' <summary>
    ''' Runs the action while answering each modal box it opens: a message box with the answer
    ''' given, its text recorded, and a folder browser with Cancel. Returns the message texts.
    ''' </summary>
    Public Function AnswerDialogs(ByVal objAction As Action, Optional ByVal enmAnswer As DialogResult = DialogResult.OK) As List(Of String)
        Dim colTexts As New List(Of String)
        Dim objTimer As New Timer With {.Interval = 50}
        AddHandler objTimer.Tick, Sub()
                                      For Each objForm As Form In Application.OpenForms.Cast(Of Form).ToArray
                                          If objForm.Modal Then
                                              If objForm.GetType.Name = "MessageBoxForm" Then
                                                  colTexts.Add(Member(objForm, "msgbox_text"))
                                                  objForm.DialogResult = enmAnswer
                                              Else
                                                  objForm.DialogResult = DialogResult.Cancel
                                              End If
                                          End If
                                      Next
                                  End Sub
        objTimer.Start()
        Try
            objAction()
        Finally
            objTimer.Stop()
        End Try
        Return colTexts
    End Function

End Module
