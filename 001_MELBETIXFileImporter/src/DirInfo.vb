' Imports files from a watched folder: each file is handed to a configured VBScript function,
' whose XML reply becomes the index section of an upload document that also carries the file's
' bytes in base64, optionally zipped, and is posted over HTTP. Configuration arrives through the
' properties, and StartProcess first replays pending file actions from handlefile.xml, then scans
' Directory. For each file, ProcessFile runs the script, BuildXML assembles the document, PostXML
' sends it and ProcessAcknowledgement reads the reply, after which HandleVBSSuccess or
' HandleVBSError moves, deletes or renames the source. Failed moves, deletes and renames are
' written to handlefile.xml so later runs retry them, and files still listed there are skipped.
' ProcessFile must set m_strFileName before BuildXML because EncodeFile reads the file from that
' field, and ProcessAcknowledgement leaves the returned document id in m_strDocID for the success
' log.
Option Compare Text

Imports System.IO
Imports System.Runtime.InteropServices


Partial Public Class DirInfo

    ''' <summary>
    ''' Shared with the logger by the objIniFile setter; PostXML reads the import URL from it.
    ''' </summary>
    Private m_objIniFile As IniFile
    ''' <summary>
    ''' Passed to the script as sMELBETIXLookupURL by AddScriptVariables.
    ''' </summary>
    Private m_strMELBETIXLookupURL As String
    ''' <summary>
    ''' The user id and password are written both into the script variables sUserName and sPassword
    ''' and into the uid and pwd nodes of the upload document.
    ''' </summary>
    Private m_strUID As String
    Private m_strPWD As String
    ''' <summary>
    ''' Sent as the drawer_id attribute of the doc element and as strMELBETIXDrawerID to the script.
    ''' </summary>
    Private m_strDrawerID As String
    ''' <summary>
    ''' Sent only as the cabinet_id attribute of the doc element.
    ''' </summary>
    Private m_strCabinetID As String
    ''' <summary>
    ''' Root folder scanned by StartProcess; its setter creates the folder when it is missing.
    ''' </summary>
    Private m_strDirectory As String
    Private m_blnCheckSubDir As Boolean
    ''' <summary>
    ''' Path of the VBScript file read by ReadScriptFile and ReadPWDLine for every imported file.
    ''' </summary>
    Private m_strScriptName As String
    ''' <summary>
    ''' Name of the script function that ProcessFile runs with the full path and the bare file name.
    ''' </summary>
    Private m_strScriptFunction As String
    Private m_strDelimiter As String
    ''' <summary>
    ''' When True, EncodeFile zips the file into m_strZipDir before encoding and BuildXML sets
    ''' zipped to 1 on the file node.
    ''' </summary>
    Private m_bZip As Boolean
    Private m_strZipDir As String
    ''' <summary>
    ''' MOVE, DELETE or RENAME in any case, applied after a successful post; any other value leaves
    ''' the file where it is.
    ''' </summary>
    Private m_strDoneAction As String
    Private m_strDoneMoveFolder As String
    ''' <summary>
    ''' Same choices as the done action, applied after a failure.
    ''' </summary>
    Private m_strErrAction As String
    Private m_strErrMoveFolder As String
    ''' <summary>
    ''' Full path of the file being imported; ProcessFile sets it before BuildXML so EncodeFile
    ''' reads the right file.
    ''' </summary>
    Private m_strFileName As String
    Private m_strExcludedFolders As String = String.Empty
    ''' <summary>
    ''' The database settings here are handed only to the script, as strDSN, strDBUser, strDBPWD,
    ''' strQuery and strClientNameField.
    ''' </summary>
    Private m_strDSN As String
    Private m_strDBUserName As String
    Private m_strDBPassword As String
    Private m_strDBQuery As String
    Private m_strDBClientNameField As String

    ''' <summary>
    ''' Created with the instance; its ini file is supplied through the objIniFile setter.
    ''' </summary>
    Private m_objErrorHandler As New Logger

    Private m_strProcessingFile As String
    ''' <summary>
    ''' Document id from the last acknowledgement; reset to empty at the start of each
    ''' ProcessAcknowledgement and written into the success log.
    ''' </summary>
    Private m_strDocID As String

    ''' <summary>
    ''' Prefix given to a file by RenameFile after a failure when ErrAction is RENAME, and passed to
    ''' the script as strErrorName; ProcessFile skips names starting with either prefix, so renamed
    ''' files are not imported again.
    ''' </summary>
    Private Const FILEPREFIX_ERROR As String = "ERR_"
    ''' <summary>
    ''' Prefix given by RenameFile after a successful import when DoneAction is RENAME.
    ''' </summary>
    Private Const FILEPREFIX_FINISH As String = "IMM_"



    ''' <summary>
    ''' Sequential layout keeps the field order the native connection structure expects when the
    ''' object is marshalled to mpr.dll.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Class NETRESOURCE
        Public dwScope As Integer
        Public dwType As Integer
        Public dwDisplayType As Integer
        Public dwUsage As Integer
        Public LocalName As String
        Public RemoteName As String
        Public Comment As String
        Public Provider As String
    End Class

    ''' <summary>
    ''' ANSI entry point; a return of zero means the connection was made.
    ''' </summary>
    Public Declare Function WNetAddConnection2 Lib "mpr.dll" Alias "WNetAddConnection2A" (ByVal netResource As NETRESOURCE, ByVal password As String, ByVal Username As String, ByVal Flag As Integer) As Integer

    ''' <summary>
    ''' A non-zero fForce asks Windows to drop the connection even when files on it are open.
    ''' </summary>
    Public Declare Function WNetCancelConnection2 Lib "mpr.dll" Alias "WNetCancelConnection2A" (ByVal lpName As String, ByVal dwFlags As Integer, ByVal fForce As Integer) As Integer


    ''' <summary>
    ''' Connects the local name strDrive to the network path strPath with the given user and
    ''' password through WNetAddConnection2; exceptions are rethrown to the caller.
    ''' </summary>
    Public Function MapDrive(ByVal strDrive As String, ByVal strPath As String, ByVal strUID As String, ByVal strPWD As String) As String

        Dim oNetRes As New NETRESOURCE
        Dim dwResult As Integer
        Dim strReturnVal As String

        Try
            ' Win32 values describing a global-network disk share that can be connected to.
            oNetRes.dwScope = 2
            oNetRes.dwType = 1
            oNetRes.dwDisplayType = 3
            oNetRes.dwUsage = 1
            oNetRes.LocalName = strDrive
            oNetRes.RemoteName = strPath
            oNetRes.Provider = Nothing

            ' The native call takes the password before the user name, so the arguments are passed
            ' in that order.
            dwResult = WNetAddConnection2(oNetRes, strPWD, strUID, 0)
            If dwResult <> 0 Then

            End If

        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Cancels the connection named by strDrive through WNetCancelConnection2; a non-zero result
    ''' raises an exception that this method's own Catch absorbs.
    ''' </summary>
    Public Function UnMapDrive(ByVal strDrive As String) As Boolean

        Dim dwResult As Integer
        Dim strReturnVal As String

        Try
            ' True converts to -1 for the Integer fForce parameter, which the native call reads as
            ' non-zero, so the cancel is forced.
            dwResult = WNetCancelConnection2(strDrive, 0, True)
            If dwResult <> 0 Then
                Throw New Exception("Unable to un-map network drive " & strDrive)
            End If
        Catch ex As Exception

        End Try

    End Function


    ''' <summary>
    ''' Write-only; the same IniFile object is handed to the logger so both read one configuration.
    ''' </summary>
    Public WriteOnly Property objIniFile() As IniFile
        Set(ByVal Value As IniFile)

            m_objIniFile = Value
            m_objErrorHandler.objIniFile = Value
        End Set
    End Property
    Public Property MELBETIXLookupURL() As String
        Get
            Return (m_strMELBETIXLookupURL)
        End Get
        Set(ByVal Value As String)
            m_strMELBETIXLookupURL = Value
        End Set
    End Property

    Public Property UID() As String
        Get
            Return (m_strUID)
        End Get
        Set(ByVal Value As String)
            m_strUID = Value
        End Set
    End Property

    Public Property PWD() As String
        Get
            Return (m_strPWD)
        End Get
        Set(ByVal Value As String)
            m_strPWD = Value
        End Set
    End Property

    Public Property DrawerID() As String
        Get
            Return (m_strDrawerID)
        End Get
        Set(ByVal Value As String)
            m_strDrawerID = Value
        End Set
    End Property

    Public Property Delimiter() As String
        Get
            Return (m_strDelimiter)
        End Get
        Set(ByVal Value As String)
            m_strDelimiter = Value
        End Set
    End Property

    Public Property DSN() As String
        Get
            Return (m_strDSN)
        End Get
        Set(ByVal Value As String)
            m_strDSN = Value
        End Set
    End Property

    Public Property DBUserName() As String
        Get
            Return (m_strDBUserName)
        End Get
        Set(ByVal Value As String)
            m_strDBUserName = Value
        End Set
    End Property


    Public Property DBPassword() As String
        Get
            Return (m_strDBPassword)
        End Get
        Set(ByVal Value As String)
            m_strDBPassword = Value
        End Set
    End Property


    Public Property DBQuery() As String
        Get
            Return (m_strDBQuery)
        End Get
        Set(ByVal Value As String)
            m_strDBQuery = Value
        End Set
    End Property


    Public Property DBClientNameField() As String
        Get
            Return (m_strDBClientNameField)
        End Get
        Set(ByVal Value As String)
            m_strDBClientNameField = Value
        End Set
    End Property

    Public Property CabinetID() As String
        Get
            Return (m_strCabinetID)
        End Get
        Set(ByVal Value As String)
            m_strCabinetID = Value
        End Set
    End Property

    ''' <summary>
    ''' The check runs before assignment, so a rejected value leaves the previous directory in
    ''' place; CheckIfFolderExits creates a missing folder, so only a path that cannot be created
    ''' throws.
    ''' </summary>
    Public Property Directory() As String
        Get
            Return (m_strDirectory)
        End Get
        Set(ByVal Value As String)
            Try
                If Not CheckIfFolderExits(Value) Then
                    Throw New Exception(String.Format("Folder {0} does not exist [Parsing Folder].", Value))
                End If
            Catch ex As Exception
                Throw
            End Try

            m_strDirectory = Value
        End Set
    End Property

    Public Property CheckSubDir() As Boolean
        Get
            Return (m_blnCheckSubDir)
        End Get
        Set(ByVal Value As Boolean)
            m_blnCheckSubDir = Value
        End Set
    End Property

    Public Property ScriptName() As String
        Get
            Return (m_strScriptName)
        End Get
        Set(ByVal Value As String)
            m_strScriptName = Value
        End Set
    End Property

    Public Property ScriptFunction() As String
        Get
            Return (m_strScriptFunction)
        End Get
        Set(ByVal Value As String)
            m_strScriptFunction = Value
        End Set
    End Property

    Public Property Zip() As Boolean
        Get
            Return (m_bZip)
        End Get
        Set(ByVal Value As Boolean)
            m_bZip = Value
        End Set
    End Property

    ''' <summary>
    ''' Same create-if-missing check as Directory; EncodeFile writes its temporary zip files into
    ''' this folder.
    ''' </summary>
    Public Property ZipDir() As String
        Get
            Return (m_strZipDir)
        End Get
        Set(ByVal Value As String)
            Try
                If Not CheckIfFolderExits(Value) Then
                    Throw New Exception(String.Format("Folder {0} does not exist [Zip Folder].", Value))
                End If
            Catch ex As Exception
                Throw
            End Try
            m_strZipDir = Value
        End Set
    End Property

    Public Property DoneAction() As String
        Get
            Return (m_strDoneAction)
        End Get
        Set(ByVal Value As String)
            m_strDoneAction = Value
        End Set
    End Property

    ''' <summary>
    ''' Target folder for MoveFile when DoneAction is MOVE; created if missing.
    ''' </summary>
    Public Property DoneMoveFolder() As String
        Get
            Return (m_strDoneMoveFolder)
        End Get
        Set(ByVal Value As String)
            Try
                If Not CheckIfFolderExits(Value) Then
                    Throw New Exception(String.Format("Folder {0} does not exist [Done Move Folder].", Value))
                End If
            Catch ex As Exception
                Throw
            End Try
            m_strDoneMoveFolder = Value
        End Set
    End Property

    Public Property ErrAction() As String
        Get
            Return (m_strErrAction)
        End Get
        Set(ByVal Value As String)
            m_strErrAction = Value
        End Set
    End Property

    ''' <summary>
    ''' Target folder for MoveFile when ErrAction is MOVE; created if missing.
    ''' </summary>
    Public Property ErrMoveFolder() As String
        Get
            Return (m_strErrMoveFolder)
        End Get
        Set(ByVal Value As String)
            Try
                If Not CheckIfFolderExits(Value) Then
                    Throw New Exception(String.Format("Folder {0} does not exist [Error Move Folder].", Value))
                End If
            Catch ex As Exception
                Throw
            End Try
            m_strErrMoveFolder = Value
        End Set
    End Property

    Public Property ExcludedFolders() As String
        Get
            Return m_strExcludedFolders
        End Get
        Set(ByVal Value As String)
            m_strExcludedFolders = Value
        End Set
    End Property

    Public Property FileName() As String
        Get
            Return (m_strFileName)
        End Get
        Set(ByVal Value As String)
            m_strFileName = Value
        End Set
    End Property

    ''' <summary>
    ''' Appends a backslash unless one is already there: C:\in gives C:\in\, while C:\in\ is
    ''' returned unchanged.
    ''' </summary>
    Public Function AddSlash(ByVal strInput As String) As String

        If Not strInput.EndsWith("\") Then
            Return (strInput + "\")
        Else
            Return (strInput)
        End If
    End Function

    ''' <summary>
    ''' Returns True when the folder exists, creating it first if needed; a fresh DirectoryInfo is
    ''' built after Create because Exists on the first object is cached. Any exception, such as an
    ''' invalid path or denied access, gives False.
    ''' </summary>
    Private Function CheckIfFolderExits(ByVal strFolderPath As String) As Boolean
        Dim objFolder As DirectoryInfo

        Try
            objFolder = New DirectoryInfo(strFolderPath)

            If Not objFolder.Exists Then
                objFolder.Create()
            End If

            objFolder = New DirectoryInfo(strFolderPath)
            Return (objFolder.Exists)
        Catch ex As Exception
            Return (False)
        Finally
            objFolder = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Replays queued actions from handlefile.xml before scanning, so entries that now succeed are
    ''' removed and their files are no longer skipped by CheckFileinErrorQueue during this pass.
    ''' </summary>
    Public Function StartProcess() As Boolean

        Try
            ProcessFilesinErrorQueue()
            FindFiles(m_strDirectory)
        Catch ex As Exception

            Throw
        End Try

    End Function

    ''' <summary>
    ''' True when the file opens for reading; any exception, such as a sharing violation while
    ''' another process holds the file, gives False.
    ''' </summary>
    Private Function CheckFileStatus(ByVal strFile As String) As Boolean
        Dim objFile As FileStream

        Try
            objFile = File.Open(strFile, FileMode.Open, FileAccess.Read)
            objFile.Close()
            Return (True)
        Catch ex As Exception
            Return (False)
        Finally

            objFile = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Imports one file end to end: run the script, build the document, validate, post, then apply
    ''' the done or error action. Any exception is logged and, unless an error action already ran,
    ''' handled with error code 004.
    ''' </summary>
    Private Sub ProcessFile(ByVal strFile As String)
        Dim objXML As Object
        Dim objScriptControl As MSScriptControl.ScriptControl
        Dim strScriptFunction As String
        Dim strFileName As String = String.Empty
        Dim strFileDate As String
        Dim strScript As String
        Dim strXMLIndex As String
        Dim strError As String
        Dim strErrMsg As String = String.Empty
        Dim intRetCode As Integer
        Dim blnHandleError As Boolean = False
        Dim strEnv As String = ""
        Dim strErrPart As String = ""

        Try

            Dim iIndex As Integer

            ' Takes the text after the last backslash: C:\in\05_x.pdf gives 05_x.pdf; an empty
            ' path leaves strFileName empty.
            If strFile.Length > 0 Then
                strFileName = strFile.Split("\") _
                              (strFile.Split("\").GetUpperBound(0))
            End If


            ' Files already renamed by a done or error action carry these prefixes and are left
            ' alone.
            If strFileName.StartsWith(FILEPREFIX_FINISH) Or strFileName.StartsWith(FILEPREFIX_ERROR) Then
                Exit Sub
            End If


            ' A file with a pending action in handlefile.xml is skipped until that action succeeds
            ' and its entry is removed.
            If CheckFileinErrorQueue(strFile) Then
                Exit Sub
            End If

            m_objErrorHandler.LogStatus("Processing file: " & strFile, False)

            objScriptControl = New MSScriptControl.ScriptControl
            m_objErrorHandler.LogStatus("Processing file: script control", False)

            ' The script is read again for every file, so edits to it take effect on the next
            ' file.
            strScript = ReadScriptFile()


            m_objErrorHandler.LogStatus("Processing file: script control after read", False)

            With objScriptControl
                .Language = "VBScript"

                Try
                    ' The configuration assignments go before the script text and the Decrypt
                    ' function after it, so the variables are set before the script's own
                    ' top-level code runs.
                    strScript = AddScriptVariables() & strScript
                    .AddCode(strScript & BuildDecryptFn())

                Catch ex As Exception
                    strError = String.Format("Error Adding the script code {0}", ex.ToString())
                    m_objErrorHandler.LogError(1, strError)
                    Throw New ApplicationException(strError)
                End Try


                Try
                    ' The script function gets the full path and the bare file name and must
                    ' return XML whose first node holds retcode, retmsg and index children, as
                    ' BuildXML reads them.
                    strXMLIndex = CType(.Run(m_strScriptFunction, strFile, strFileName), String)

                Catch ex As Exception
                    strError = String.Format("Error executing the script function. {0}", ex.ToString())
                    m_objErrorHandler.LogError(1, strError)
                    Throw New ApplicationException(strError)
                End Try

            End With

            ' A Nothing result skips the upload and both file actions, leaving the file in place.
            If Not strXMLIndex Is Nothing Then

                m_objErrorHandler.LogStatus("Processing file strXML: " & strXMLIndex, False)
                ' Must be set before BuildXML, since EncodeFile reads the file from this field.
                m_strFileName = strFile
                ' blnHandleError is passed ByRef; BuildXML sets it when it has already applied the
                ' error action for a non-zero script retcode.
                objXML = BuildXML(strXMLIndex, strFile, blnHandleError)

                m_strProcessingFile = strFile

                ' Error codes passed to HandleVBSError are 002 for an empty document, 003 for a
                ' rejected post, 004 for any exception, or the script's own retcode from BuildXML.
                If Not ValidateVBSXML(objXML) Then

                    HandleVBSError(strFile, strFileName, "002")
                    strError = String.Format("Error in validating XML")
                    m_objErrorHandler.LogError(1, strError)

                ElseIf Not PostXML(objXML, strFile) Then

                    ' PostXML returns False when the reply lacks expected nodes or carries a
                    ' non-zero status; exceptions from the post go to the Catch instead.
                    HandleVBSError(strFile, strFileName, "003")
                    blnHandleError = True

                Else

                    HandleVBSSuccess(strFile, strFileName)

                    ' GetTotalMemory(True) forces a full collection before returning; the returned
                    ' count is discarded.
                    System.GC.GetTotalMemory(True)

                    strError = String.Format("Successfully imported file: " & strFile & " and Document ID: " & m_strDocID)
                    m_objErrorHandler.LogError(0, strError)
                    strError = String.Format("--------------------------------------------------")
                    m_objErrorHandler.LogError(-1, strError)

                End If

            End If

        Catch ex As Exception
            Dim msg As String
            ' Matches exact message text, case-insensitively under Option Compare Text; the first
            ' three cases come from BuildXML's Script Error: prefix plus the script's retmsg, so
            ' the script must return those messages word for word to get the tailored log entry.
            Select Case ex.Message
                Case "Script Error: Invalid File Name. '_' missing at 4th position"
                    msg = "Invalid File Name - The file’s name is not in the expected format."
                    strErrMsg = "Rename the file to match file name format requirements as outlined by your GoFileRoom Administrator and retry the upload by restarting the GoFileRoom Importer service or by waiting for the next scheduled automatic interval."
                Case "Script Error: Invalid File Name. First two characters should be numeric."
                    msg = "Invalid File Name - The file name does not include the required first two characters that specify the year of the document, or the first two characters are not numbers (e.g., 05)."
                    strErrMsg = "Rename the file to match file name format requirements as outlined by your GoFileRoom Administrator and retry the upload by restarting the GoFileRoom Importer service or waiting for the next scheduled automatic interval."
                Case "Script Error: Invalid File Name. Unable to find file section."
                    msg = "Invalid File Name - The file name did not include or has invalid File Section information."
                    strErrMsg = "Rename the file to match file name format requirements as outlined by your GoFileRoom Administrator and retry the upload by restarting the GoFileRoom Importer service or waiting for the next scheduled automatic interval."
                Case "The object invoked has disconnected from its clients"
                    msg = "Communication Error - There was a communication error that prevented the file to be uploaded to GoFileRoom."
                    strErrMsg = "Ensure Internet and network connectivity is operational.  See if the next scheduled interval successfully uploads the file. If not, restart the GoFileRoom Importer service to reattempt the upload."
            End Select

            ' An unmatched message leaves msg as Nothing, which VB string comparison treats as
            ' equal to an empty string, so the generic line is logged.
            If msg = "" Then
                strError = String.Format("Error in Processing File: {0}, {1}", strFile, ex.Message)
                m_objErrorHandler.LogStatus(strError, True)
            Else
                m_objErrorHandler.LogStatus(msg, True, strErrMsg, strFile, ex.ToString)
            End If
            strError = String.Format("--------------------------------------------------")
            m_objErrorHandler.LogError(-1, strError)
            ' Skipped when BuildXML already ran the error action for a script retcode, so the file
            ' is not moved, deleted or renamed twice.
            If Not blnHandleError Then
                HandleVBSError(strFile, strFileName, "004")
            End If
        Finally

            'clean up below
            objXML = Nothing

            objScriptControl = Nothing

            System.GC.GetTotalMemory(True)

        End Try

    End Sub

    ''' <summary>
    ''' Builds one VBScript assignment line per setting, each value placed between double quotes as
    ''' it stands; for a drawer id of 12 the first line reads strMELBETIXDrawerID = "12".
    ''' </summary>
    Private Function AddScriptVariables() As String

        Dim sb As System.Text.StringBuilder

        Try
            'add drawer, delimiter and blank name to the script
            sb = New System.Text.StringBuilder
            sb.Append("strMELBETIXDrawerID = " + Chr(34) + m_strDrawerID + Chr(34) + vbCrLf)
            sb.Append("strDelimiter = " + Chr(34) + m_strDelimiter + Chr(34) + vbCrLf)
            sb.Append("strErrorName = " + Chr(34) + FILEPREFIX_ERROR + Chr(34) + vbCrLf)
            sb.Append("strDSN = " + Chr(34) + m_strDSN + Chr(34) + vbCrLf)
            sb.Append("strDBUser = " + Chr(34) + m_strDBUserName + Chr(34) + vbCrLf)
            sb.Append("strDBPWD = " + Chr(34) + m_strDBPassword + Chr(34) + vbCrLf)
            sb.Append("strQuery = " + Chr(34) + m_strDBQuery + Chr(34) + vbCrLf)
            sb.Append("strClientNameField = " + Chr(34) + m_strDBClientNameField + Chr(34) + vbCrLf)

            sb.Append("sMELBETIXLookupURL = " + Chr(34) + m_strMELBETIXLookupURL + Chr(34) + vbCrLf)
            sb.Append("sUserName = " + Chr(34) + m_strUID + Chr(34) + vbCrLf)
            sb.Append("sPassword = " + Chr(34) + m_strPWD + Chr(34) + vbCrLf)

            AddScriptVariables = sb.ToString()
        Catch ex As Exception
            Throw
        Finally

            sb = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns line number intLine, counting from 1, read with UTF-7 decoding; if the file has
    ''' fewer lines the result stays Nothing.
    ''' </summary>
    Private Function ReadPWDLine(ByVal intLine As Long) As String
        Dim objStreamReader As StreamReader
        Dim strLine As String
        Dim intCount As Long

        Try
            objStreamReader = New StreamReader(m_strScriptName, System.Text.Encoding.UTF7)
            Do While (objStreamReader.Peek() >= 0)
                intCount += 1
                strLine = objStreamReader.ReadLine()
                If intLine = intCount Then
                    ReadPWDLine = strLine
                    Exit Do
                End If
            Loop
        Catch ex As Exception
            Throw
        Finally

            objStreamReader = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Reads lines as UTF-8 until the first line containing Const DB_PASSWORD, swaps in that same
    ''' line re-read by ReadPWDLine, then appends the rest of the stream with ReadToEnd; each line
    ''' read in the loop gets CRLF appended.
    ''' </summary>
    Private Function ReadScriptFile() As String
        Dim strLine As String
        Dim objStreamReader As StreamReader
        Dim intCount As Long
        Dim strScript As New System.Text.StringBuilder
        Dim blnFound As Boolean

        Try
            objStreamReader = New StreamReader(m_strScriptName, System.Text.Encoding.UTF8)
            Do While (objStreamReader.Peek() >= 0)
                intCount += 1
                strLine = objStreamReader.ReadLine()
                'this hack is needed. not sure what the issue is. When encoding is utf7, the file content is messed up
                'when encoding is utf8, the db password starting with $ is changed to $$
                'the only way to read this line in utf7 and rest of the file in utf8

                If strLine.IndexOf("Const DB_PASSWORD") > -1 Then
                    ' intCount is the 1-based number of the current line, matching the counting in
                    ' ReadPWDLine, so both readers point at the same line.
                    strLine = ReadPWDLine(intCount)
                    blnFound = True
                End If

                strScript.Append(strLine)
                strScript.Append(vbCrLf)
                ' Only the first matching line is replaced; later lines, including any further
                ' matches, come through ReadToEnd unchanged. Without a match the loop consumes the
                ' whole file and ReadToEnd adds nothing.
                If blnFound Then
                    Exit Do
                End If
            Loop

            strScript.Append(objStreamReader.ReadToEnd())
            ReadScriptFile = strScript.ToString()


        Catch ex As Exception
            Throw
        Finally

            objStreamReader = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Returns the minutes to add to local time to reach UTC, the negated UTC offset: at UTC-05:00
    ''' the offset is -300 minutes and 300 is returned; at UTC+01:00 the result is -60.
    ''' </summary>
    Private Function GetClientOffset() As Integer

        Dim z As System.TimeZone

        Dim dtCurrTime As Date
        Dim dtLocalTime As Date
        Dim tsTZOffset As TimeSpan

        ' initialize the time zone object
        z = System.TimeZone.CurrentTimeZone

        dtCurrTime = Now

        dtLocalTime = z.ToLocalTime(dtCurrTime)

        ' get the UTC offset as of the specified date
        ' note that daylight savings time can throw off the
        ' offset calculation
        tsTZOffset = z.GetUtcOffset(dtLocalTime)

        Return CInt((-1 * tsTZOffset.TotalMinutes))

    End Function

    ''' <summary>
    ''' Template for the upload document with empty uid, pwd, docid and attributes and a single file
    ''' element; BuildXML fills it and replaces the literal &lt;indexes/&gt; text, so that token
    ''' must stay exactly as written here.
    ''' </summary>
    Private Function BuildBlankXML() As String

        Try
            m_objErrorHandler.LogStatus("BuildBlankXML: Start ", False)
            Dim strXML As New System.Text.StringBuilder

            Dim intClientOffset As Integer = GetClientOffset()

            strXML.Append("<docs xmlns:dt=""urn:schemas-microsoft-com:datatypes"">")
            strXML.Append("<version>2.1</version>")
            strXML.Append("<uid/>")
            strXML.Append("<pwd/>")
            strXML.Append("<clientoffset>" & intClientOffset & "</clientoffset>")
            strXML.Append("<doc cabinet_id="""" drawer_id="""">")
            strXML.Append("<docid/>")
            strXML.Append("<indexes/>")
            strXML.Append("<files action="""">")
            ' The dt:dt attribute declares base64 content, which EncodeFile supplies; zipped stays
            ' 0 unless BuildXML sets it to 1.
            strXML.Append("<file type="""" zipped=""0"" dt:dt=""bin.base64""></file>")
            strXML.Append("</files>")
            strXML.Append("</doc>")
            strXML.Append("</docs>")

            BuildBlankXML = strXML.ToString()

        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Returns the whole content of m_strFileName in base64, zipped first when m_bZip is set; 3
    ''' bytes become 4 characters, and an empty file gives an empty string.
    ''' </summary>
    Private Function EncodeFile() As String
        Dim objFile As FileStream
        Dim bytFile() As Byte
        Dim intTotalItems As Long
        Dim intBytesRead As Integer = 0
        Dim strZipFile As String

        Try

            m_objErrorHandler.LogStatus("EncodeFile start", False)


            If m_bZip Then
                ' GetTempFileName creates an empty .tmp file in the system temp folder and returns
                ' its path; only its name is kept, with .tmp changed to .zip, and it is placed
                ' under m_strZipDir, so tmp5.tmp becomes m_strZipDir\tmp5.zip.
                strZipFile = Path.GetFileName(Path.GetTempFileName.Trim()).Replace(".tmp", ".zip")
                strZipFile = m_strZipDir & "\" & strZipFile

                ZipFile(m_strFileName, strZipFile)

                objFile = New FileStream(strZipFile, FileMode.Open, FileAccess.Read)
            Else
                objFile = New FileStream(m_strFileName, FileMode.Open, FileAccess.Read)
            End If


            ' VB upper bounds are inclusive, so Length minus one gives exactly Length elements; a
            ' zero-length file gives an empty array.
            ReDim bytFile(CInt(objFile.Length) - 1)

            intTotalItems = objFile.Read(bytFile, 0, CInt(objFile.Length))

            objFile.Close()

            ' The temporary zip is removed once its bytes are in memory.
            If m_bZip Then
                System.IO.File.Delete(strZipFile)
            End If


        Catch ex As Exception
            Throw
        Finally
            objFile = Nothing
        End Try

        Try

            EncodeFile = Convert.ToBase64String(bytFile, 0, bytFile.Length)

        Catch ex As ArgumentNullException
            Throw
        Finally
            ' Runs after the return value has been computed, so the encoded string is unaffected.
            ReDim bytFile(0)
        End Try

    End Function

    ''' <summary>
    ''' Parses the script's reply and, on retcode 0, wraps its index node in indexes and puts it
    ''' into the template along with credentials, cabinet and drawer ids, file type and encoded
    ''' content; the MSXML DOM object is returned for ValidateVBSXML and PostXML.
    ''' </summary>
    Private Function BuildXML(ByVal strIndexXML As String, ByVal strFile As String, ByRef blnHandleError As Boolean) As Object
        Dim objXML As Object
        Dim objNode As Object
        Dim objDoc As Object
        Dim objAttr As Object
        Dim intReturnCode As Integer
        Dim strReturnMsg As String
        Dim strFileType As String
        Dim strIndexString As String
        Dim strEmptyXML As String
        Dim strFileName As String

        Try

            m_objErrorHandler.LogStatus("BuildXML: Start ", False)

            objDoc = CreateObject("MSXML2.DOMDocument.6.0")

            objDoc.LoadXml(strIndexXML)

            ' retcode must parse as an integer and both nodes must exist; otherwise the exception
            ' reaches ProcessFile's Catch and the error action runs with code 004.
            intReturnCode = CInt(objDoc.FirstChild.SelectSingleNode("retcode").Text)
            strReturnMsg = objDoc.FirstChild.SelectSingleNode("retmsg").Text

            If intReturnCode = 0 Then
                ' Xml gives the node's outer markup, so the index element itself is kept inside
                ' the indexes wrapper.
                strIndexXML = objDoc.FirstChild.SelectSingleNode("index").Xml
            Else

                strFileName = strFile.Split("\") _
                                (strFile.Split("\").GetUpperBound(0))
                ' The retcode becomes the error code; blnHandleError tells ProcessFile not to run
                ' the error action again, and the Script Error: text is what ProcessFile's Select
                ' Case matches on.
                HandleVBSError(strFile, strFileName, intReturnCode.ToString)
                blnHandleError = True
                Throw New Exception("Script Error: " + strReturnMsg)

            End If
            Try
                objXML = CreateObject("MSXML2.DOMDocument.6.0")
                ' The extension after the last dot: C:\in\a.pdf gives pdf; a path with no dot
                ' yields the whole path.
                strFileType = strFile.Substring(strFile.LastIndexOf(".") + 1)
                strIndexXML = "<indexes>" & strIndexXML & "</indexes>"

                strEmptyXML = BuildBlankXML()
                ' Plain text replacement into the template before loading, so the index markup
                ' becomes part of the parsed document.
                strEmptyXML = strEmptyXML.Replace("<indexes/>", strIndexXML)

                objXML.LoadXml(strEmptyXML)
                objNode = objXML.SelectSingleNode("/docs/uid")
                objNode.Text = m_strUID


                objNode = objXML.SelectSingleNode("/docs/pwd")
                objNode.Text = m_strPWD

                objNode = objXML.SelectSingleNode("/docs/doc")
                objNode.SetAttribute("cabinet_id", m_strCabinetID)
                objNode.SetAttribute("drawer_id", m_strDrawerID)

                ' The //files/file path picks the template's only file element.
                objNode = objXML.SelectSingleNode("//files/file")
                objNode.setAttribute("type", strFileType)

                If m_bZip Then
                    objNode.setAttribute("zipped", 1)
                End If

                ' EncodeFile runs last and reads m_strFileName, which ProcessFile set before
                ' calling; its base64 text becomes the element content.
                objNode.Text = EncodeFile()

                ' The DOM object is returned. Clearing objXML in Finally only drops the local
                ' reference.
                BuildXML = objXML
            Catch ex As Exception
                Throw
            End Try

        Catch ex As Exception
            Throw
        Finally
            objDoc = Nothing
            objNode = Nothing
            objXML = Nothing
            ' GC.Collect forces a collection after the local COM references have been cleared.
            System.GC.Collect()
        End Try

    End Function


    ''' <summary>
    ''' Removes the first entry whose source matches sFileName ignoring case, then deletes
    ''' handlefile.xml when no entries remain or saves it otherwise; a missing queue file returns
    ''' True at once.
    ''' </summary>
    Private Function DeleteFileFromErrorQueue(ByVal sFileName As String) As Boolean
        Dim xmlh As Xml.XmlDocument
        Dim strHandlerFile As String
        Dim xmlnode As Xml.XmlNode

        strHandlerFile = IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "handlefile.xml")

        Try
            xmlh = New Xml.XmlDocument

            If IO.File.Exists(strHandlerFile) Then
                xmlh.Load(strHandlerFile)

                For Each xmlnode In xmlh.FirstChild.ChildNodes
                    If String.Compare(sFileName, xmlnode.SelectSingleNode("source").InnerText, True) = 0 Then
                        xmlh.FirstChild.RemoveChild(xmlnode)
                        Exit For
                    End If
                Next

                ' Deleting an emptied queue keeps every saved handlefile.xml holding at least one
                ' entry and a closing </files> tag, which AddErrorFiletoQueue relies on for its
                ' text replacement.
                If xmlh.FirstChild.ChildNodes.Count = 0 Then
                    IO.File.Delete(strHandlerFile)
                Else
                    xmlh.Save(strHandlerFile)
                End If
            Else
                Return True

            End If
        Catch ex As Exception
            Throw
        Finally
            xmlnode = Nothing
            xmlh = Nothing
        End Try

    End Function

    ''' <summary>
    ''' True when handlefile.xml lists sFileName as a source, compared ignoring case; a missing or
    ''' unreadable queue file gives False, so such errors never block an import.
    ''' </summary>
    Private Function CheckFileinErrorQueue(ByVal sFileName As String) As Boolean
        Dim xmlh As Xml.XmlDocument
        Dim strHandlerFile As String
        Dim xmlnode As Xml.XmlNode

        strHandlerFile = IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "handlefile.xml")

        Try
            xmlh = New Xml.XmlDocument

            If IO.File.Exists(strHandlerFile) Then
                xmlh.Load(strHandlerFile)
                For Each xmlnode In xmlh.FirstChild.ChildNodes
                    If String.Compare(sFileName, xmlnode.SelectSingleNode("source").InnerText, True) = 0 Then
                        Return True
                    End If
                Next
            Else
                Return False

            End If
        Catch ex As Exception
            Return False
        Finally
            xmlnode = Nothing
            xmlh = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Appends the given file element by replacing the closing &lt;/files&gt; tag in the text,
    ''' starting from &lt;files&gt;&lt;/files&gt; when no queue file exists, then reparses and
    ''' saves; entries with the same source are not merged.
    ''' </summary>
    Private Function AddErrorFiletoQueue(ByVal sXML As String) As Boolean
        Dim xmlh As Xml.XmlDocument
        Dim strHandlerFile As String
        Dim strxml As String

        strHandlerFile = IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "handlefile.xml")

        Try
            xmlh = New Xml.XmlDocument

            If IO.File.Exists(strHandlerFile) Then
                xmlh.Load(strHandlerFile)
                strxml = xmlh.OuterXml
            Else
                strxml = "<files></files>"
            End If

            strxml = strxml.Replace("</files>", sXML & "</files>")

            'OBJ to add files to handler queue
            xmlh.LoadXml(strxml)
            xmlh.Save(strHandlerFile)
        Catch ex As Exception
            Throw
        Finally
            xmlh = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Replays each queued action: move to the destination folder, delete, or rename using the
    ''' destination as prefix. A missing source counts as success, so its entry is dropped, while a
    ''' failed retry keeps the entry for the next run.
    ''' </summary>
    Private Function ProcessFilesinErrorQueue() As Boolean
        Dim xmlh As Xml.XmlDocument
        Dim strHandlerFile As String
        Dim xmlnode As Xml.XmlNode
        Dim sSrc, sDest, sAction As String
        Dim bSuccess As Boolean = False

        strHandlerFile = IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "handlefile.xml")

        Try
            xmlh = New Xml.XmlDocument

            If IO.File.Exists(strHandlerFile) Then
                xmlh.Load(strHandlerFile)
                ' Iteration runs over this in-memory copy; DeleteFileFromErrorQueue loads and
                ' saves its own copy, so removals do not disturb the loop.
                For Each xmlnode In xmlh.FirstChild.ChildNodes
                    sSrc = xmlnode.SelectSingleNode("source").InnerText
                    sDest = xmlnode.SelectSingleNode("destination").InnerText
                    sAction = xmlnode.Attributes.GetNamedItem("action").InnerText
                    If sAction = "move" Then
                        If IO.File.Exists(sSrc) Then
                            ' Called without blnThrowError, so a failing retry is not queued a
                            ' second time.
                            bSuccess = MoveFile(sSrc, sDest)
                        Else
                            bSuccess = True
                        End If
                    ElseIf sAction = "delete" Then
                        Try
                            If IO.File.Exists(sSrc) Then IO.File.Delete(sSrc)
                            bSuccess = True
                        Catch ex As Exception
                            bSuccess = False
                        End Try
                    ElseIf sAction = "rename" Then
                        If IO.File.Exists(sSrc) Then
                            bSuccess = RenameFile(sSrc, sDest)
                        Else
                            bSuccess = True
                        End If
                    End If

                    ' Removal is by source path and takes the first entry with that path.
                    If bSuccess Then DeleteFileFromErrorQueue(sSrc)

                Next
            End If
        Catch ex As Exception
            Throw
        Finally
            xmlnode = Nothing
            xmlh = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Moves the file into sDestinationFolder, adding a numeric prefix on name clashes: if a.pdf
    ''' exists there it tries 1_a.pdf, then 2_a.pdf. With blnThrowError set, a failure is queued in
    ''' handlefile.xml with the folder as destination and logged as 610; nothing is thrown in either
    ''' case.
    ''' </summary>
    Private Function MoveFile(ByVal sSourceFile As String, ByVal sDestinationFolder As String, Optional ByVal blnThrowError As Boolean = False) As Boolean
        Dim iIndex As Integer = sSourceFile.LastIndexOf("\")
        Dim sFileName As String = sSourceFile.Substring(iIndex + 1)
        Dim sDestFile As String = sDestinationFolder + "\" + sFileName
        Dim iCount As Long
        Dim sError As String
        Dim sAddQueue As String

        Try
            iCount = 1
            Do While IO.File.Exists(sDestFile)
                sDestFile = sDestinationFolder & "\" & iCount.ToString & "_" + sFileName
                iCount = iCount + 1
            Loop

            IO.File.Move(sSourceFile, sDestFile)

            Return True

        Catch ex As Exception
            If blnThrowError Then
                sError = "Error in moving file (" + sSourceFile + ") to " + sDestFile + ", " + ex.Message
                ' CDATA lets paths containing characters such as & or < be stored in the queue XML
                ' without escaping.
                sAddQueue = "<file action='move'><source><![CDATA[" + sSourceFile + "]]></source><destination><![CDATA[" + sDestinationFolder + "]]></destination></file>"
                AddErrorFiletoQueue(sAddQueue)
                m_objErrorHandler.LogError(610, sError)
            End If
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Renames within the same folder by prefixing the file name: C:\in\a.pdf with IMM_ becomes
    ''' C:\in\IMM_a.pdf, or IMM_1_a.pdf on a clash. The queued entry stores the prefix, not a path,
    ''' as destination, matching how ProcessFilesinErrorQueue calls this method.
    ''' </summary>
    Private Function RenameFile(ByVal sSourceFile As String, ByVal sDestinationPrefix As String, Optional ByVal blnThrowError As Boolean = False) As Boolean
        Dim iIndex As Integer = sSourceFile.LastIndexOf("\")

        Dim sFileName As String = sSourceFile.Substring(iIndex + 1)
        Dim sDestFile As String = sSourceFile.Replace(sFileName, sDestinationPrefix + sFileName)

        Dim iCount As Long

        Dim sError As String
        Dim sAddQueue As String

        Try
            iCount = 1
            Do While IO.File.Exists(sDestFile)
                sDestFile = sSourceFile.Replace(sFileName, sDestinationPrefix + iCount.ToString + "_" + sFileName)
                iCount = iCount + 1

            Loop

            IO.File.Move(sSourceFile, sDestFile)
            Return True
        Catch ex As Exception
            If blnThrowError Then
                sError = "Error in moving file (" + sSourceFile + ") to " + sDestFile + ", " + ex.Message
                sAddQueue = "<file action='rename'><source><![CDATA[" + sSourceFile + "]]></source><destination><![CDATA[" + sDestinationPrefix + "]]></destination></file>"
                AddErrorFiletoQueue(sAddQueue)
                m_objErrorHandler.LogError(610, sError)
            End If
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Applies DoneAction; MOVE and RENAME failures are queued by MoveFile and RenameFile, and a
    ''' failed delete is queued here and logged as 611, so the source is retried on later runs.
    ''' </summary>
    Private Function HandleVBSSuccess(ByVal strFile As String, ByVal strFileName As String) As Boolean
        Dim sError As String
        Dim sAddQueue As String

        Try

            m_objErrorHandler.LogStatus("HandleVBSSuccess", False)

            Select Case m_strDoneAction.ToUpper()
                Case "MOVE"
                    MoveFile(strFile, m_strDoneMoveFolder, True)
                Case "DELETE"
                    Try
                        ' Return value is not checked as handle file will also process
                        ' delete request. In error it will exit gracefully
                        System.IO.File.Delete(strFile)
                    Catch ex As Exception
                        sError = "Error in deleting file (" + strFile + "), " + ex.Message
                        sAddQueue = "<file action='delete'><source><![CDATA[" + strFile + "]]></source><destination></destination></file>"
                        AddErrorFiletoQueue(sAddQueue)
                        m_objErrorHandler.LogError(611, sError)
                    End Try
                Case "RENAME"
                    RenameFile(strFile, FILEPREFIX_FINISH, True)
            End Select


            Return (True)
        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Same steps as HandleVBSSuccess but driven by ErrAction, ErrMoveFolder and FILEPREFIX_ERROR.
    ''' </summary>
    Private Function HandleVBSError(ByVal strFile As String, ByVal strFileName As String, ByVal strErrCode As String) As Boolean

        Dim sError As String
        Dim sAddQueue As String

        Try
            Select Case m_strErrAction.ToUpper()
                Case "MOVE"
                    MoveFile(strFile, m_strErrMoveFolder, True)
                Case "DELETE"
                    Try
                        ' Return value is not checked as handle file will also process
                        ' delete request. In error it will exit gracefully
                        System.IO.File.Delete(strFile)
                    Catch ex As Exception
                        sError = "Error in deleting file (" + strFile + "), " + ex.Message
                        sAddQueue = "<file action='delete'><source><![CDATA[" + strFile + "]]></source><destination></destination></file>"
                        AddErrorFiletoQueue(sAddQueue)
                        m_objErrorHandler.LogError(611, sError)
                    End Try
                Case "RENAME"
                    RenameFile(strFile, FILEPREFIX_ERROR, True)
            End Select

            Return (True)
        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' True when the built DOM has any child node; an empty document gives False and ProcessFile
    ''' then runs the error action with code 002.
    ''' </summary>
    Private Function ValidateVBSXML(ByRef objXML As Object) As Boolean

        Try

            ValidateVBSXML = objXML.HasChildNodes

        Catch ex As Exception
            Throw
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Sends the document's XML text in a synchronous POST to the import URL from the ini file and
    ''' returns ProcessAcknowledgement's verdict on the reply; transport errors are logged and
    ''' rethrown to ProcessFile.
    ''' </summary>
    Private Function PostXML(ByRef objXML As Object, ByVal strFile As String) As Boolean
        Dim objXMLHTTP As Object
        Dim strURL, strXMap As String
        Dim strResult As String

        objXMLHTTP = Nothing
        strXMap = String.Empty
        strResult = String.Empty

        Try
            m_objErrorHandler.LogStatus("PostXML", False)

            objXMLHTTP = CreateObject("MSXML2.ServerXMLHTTP.6.0")
            m_objErrorHandler.LogStatus("obj created", False)

            strURL = m_objIniFile.MELBETIXImportURL

            ' False as the third argument makes send block until the reply has arrived.
            objXMLHTTP.open("POST", strURL, False)

            objXMLHTTP.send(objXML.xml.ToString)

            strResult = objXMLHTTP.responseText
            m_objErrorHandler.LogStatus(strResult, False)
            Return (ProcessAcknowledgement(strResult, strFile))

        Catch ex As Exception
            m_objErrorHandler.LogStatus("Error in PostXML, " + ex.Message, False)
            Throw
        Finally
            objXMLHTTP = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Reads the server reply: /docs/doc must exist with a msg child, an id attribute and a
    ''' non-blank status, and a missing piece logs an error and returns False. Only a status that
    ''' parses to 0 returns True; any other value is logged as code 617 and returns False.
    ''' </summary>
    Private Function ProcessAcknowledgement(ByVal strXML As String, ByVal strFile As String) As Boolean
        Dim xmlNode, xmlTemp, NodeMsg As System.Xml.XmlNode
        Dim xmlDoc As System.Xml.XmlDocument
        Dim sb As System.Text.StringBuilder
        Dim lretstatus As Long
        Dim sRetMsg As String = String.Empty


        Try
            m_objErrorHandler.LogStatus("ProcessAcknowledgement", False)

            ProcessAcknowledgement = False
            sb = New Text.StringBuilder
            xmlDoc = New Xml.XmlDocument
            m_strDocID = ""

            With xmlDoc
                ' With no resolver, external entities or DTDs referenced by the reply are not
                ' fetched.
                .XmlResolver = Nothing
                .Load(New System.IO.StringReader(strXML))

                'get the doc id from the xml
                xmlNode = .SelectSingleNode("/docs/doc")
                If xmlNode Is Nothing Then
                    m_objErrorHandler.LogStatus("(613) " + String.Format("For file: " & strFile & ". Response message did not have the node '/response/code'. Error {0}", strXML), True)
                    Exit Function
                End If

                NodeMsg = .SelectSingleNode("/docs/doc/msg")
                If NodeMsg Is Nothing Then
                    ' Without a msg node the reply text decides the log entry: a reply containing
                    ' Error loading the XML is logged as a server error, anything else as a
                    ' credential problem.
                    If InStr(strXML, "Error loading the XML") > 0 Then
                        m_objErrorHandler.LogStatus("GoFileRoom Server Error - The file has not been added to GoFileRoom due to a server issue.", True, "Rename the file to match file name requirements and retry the upload by restarting the GoFileRoom Importer service. If error persists, contact GoFileRoom Support.", strFile, String.Format("Response message did not have the node '/response/message'. Error {0}", strXML))

                    Else
                        m_objErrorHandler.LogStatus("Invalid Authentication Credentials - The 'upload' account used is not a valid GoFileRoom account or its password is invalid.", True, "Open the File Importer Configuration utility and ensure that the MELBETIX User ID and Password are valid. Once the authentication credentials are addressed, you will have to rename the erred files and restart the GoFileRoom File Importer service.", strFile, String.Format("Response message did not have the node '/response/message'. Error {0}", strXML))

                    End If
                    Exit Function
                End If

                sRetMsg = NodeMsg.InnerText

                xmlTemp = xmlNode.Attributes.GetNamedItem("id")
                If xmlTemp Is Nothing Then
                    'now log to status window
                    m_objErrorHandler.LogStatus("(615) " + String.Format("For file: " & strFile & ". Response message did not have the node '/docs/doc/@id'. Error {0}", strXML), True)
                    Exit Function
                End If

                ' Kept even when the status turns out non-zero; ProcessFile only writes it into
                ' the log on success.
                m_strDocID = xmlTemp.InnerText


                If xmlNode.Attributes.GetNamedItem("status").Value.Trim.Length() = 0 Then

                    m_objErrorHandler.LogStatus("(616) For file: " + strFile + ". Response message did not have a code", True)

                    Exit Function
                End If

                ' Convert.ToInt64 throws on non-numeric text, which ends in the Catch that logs
                ' 618 and rethrows.
                lretstatus = Convert.ToInt64(xmlNode.Attributes.GetNamedItem("status").Value)

                If lretstatus <> 0 Then

                    m_objErrorHandler.LogStatus("Invalid File Name - The client number in the file name does not match a client number in GoFileRoom, or is not included in the file name.", True, "Check GoFileRoom's ADD area for the Client Number. If the Client Number is not in GoFileRoom, ensure that the client is active in your time-and-billing system (e.g., VPM). If necessary, manually re-run the Lookup List Sync utility. The erred files will have to be renamed, and the GoFileRoom File Importer service will have to be restarted or you may wait for the next scheduled interval. ", strFile, "(617) MELBETIX Error Code: " + lretstatus.ToString() + " Message: " + sRetMsg)
                End If
            End With

            xmlNode = Nothing
            xmlDoc = Nothing
            NodeMsg = Nothing

            If lretstatus = 0 Then
                Return (True)
            Else
                Return (False)
            End If
        Catch ex As Exception
            m_objErrorHandler.LogStatus("(618) " + ex.ToString, True)
            ' The wrapped exception carries the reply XML and travels back through PostXML to
            ' ProcessFile, which then runs the error action with code 004.
            Throw New Exception("Error in ProcessAcknowledgement " + ex.ToString() + vbCrLf + " XML " + strXML)
        Finally
            sb = Nothing
            xmlDoc = Nothing
            xmlNode = Nothing
            NodeMsg = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns VBScript source for a Decrypt(strValue) function that creates the
    ''' immEncryption.Secure COM object and returns its Decrypt result; ProcessFile appends it after
    ''' the script so script code can call Decrypt.
    ''' </summary>
    Private Function BuildDecryptFn() As String

        Dim sb As System.Text.StringBuilder

        Try
            sb = New System.Text.StringBuilder

            sb.Append(vbCrLf)
            sb.Append("Private Function Decrypt(strValue)")
            sb.Append(vbCrLf)
            sb.Append(vbCrLf)
            sb.Append("Dim objEncryption")
            sb.Append(vbCrLf)
            sb.Append("Dim strReturnValue")
            sb.Append(vbCrLf)
            sb.Append("Set objEncryption = CreateObject(""immEncryption.Secure"")")
            sb.Append(vbCrLf)
            sb.Append("strReturnValue = objEncryption.Decrypt(strValue, ""<DECRYPTION_KEY>"", 40)")
            sb.Append(vbCrLf)
            sb.Append(vbCrLf)
            sb.Append("Decrypt = strReturnValue")
            sb.Append(vbCrLf)
            sb.Append("Set objEncryption = Nothing")
            sb.Append(vbCrLf)
            sb.Append("End Function")
            sb.Append(vbCrLf)

            BuildDecryptFn = sb.ToString()
        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Zips strFileToBeZipped into strZipFileName with glsZip.clsZip; a non-empty LastDllError
    ''' after the call is turned into an exception that reaches EncodeFile and then ProcessFile.
    ''' </summary>
    Private Function ZipFile(ByVal strFileToBeZipped As String, ByVal strZipFileName As String) As Boolean
        Dim objZip As glsZip.clsZip

        Try
            m_objErrorHandler.LogStatus("ZipFile " & strZipFileName, False)

            objZip = New glsZip.clsZip

            objZip.ZipFile(strZipFileName, strFileToBeZipped)
            If objZip.LastDllError <> "" Then

                Throw New Exception(String.Format("Error while zipping. {0}", objZip.LastDllError))
            End If

            Return (True)

        Catch ex As Exception
            Throw
        Finally
            objZip = Nothing
        End Try
    End Function


End Class
