' Reports failures to the Windows event log and by e-mail, and keeps a list of processed files.
' E-mail goes out as an XML mail document built by BuildEMailXML and posted through
' FileImport.SendHTTPRequest; an empty reply counts as success. SendEmail and eMail both read
' m_objIniFile, so objIniFile must be set before either is called. AlreadyProcessed and
' AddFileToXML load processed.xml from the application's base directory on every call, and report
' failures through LogError at level 1. Option Compare Text makes plain string comparisons with =
' in this file case-insensitive.
Option Compare Text

Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Xml
Imports System.Xml.XPath
Imports System.Xml.Serialization

Partial Public Class Logger
    ''' <summary>
    ''' Only stored and returned by NextRunTime here.
    ''' </summary>
    Private m_lngNextRunTime As Long
    ''' <summary>
    ''' Settings object passed in through objIniFile. SendEmail reads addresses and credentials from
    ''' it, and eMail reads its EmailUrl, so both fail while it is Nothing.
    ''' </summary>
    Private m_objIniFile As IniFile

    Public WriteOnly Property objIniFile() As IniFile
        Set(ByVal Value As IniFile)
            m_objIniFile = Value
        End Set
    End Property

    Public Property NextRunTime() As Long
        Get
            Return m_lngNextRunTime
        End Get
        Set(ByVal Value As Long)
            m_lngNextRunTime = Value
        End Set
    End Property

    '---------------------------------------------------------------------
    Private Function LogEvent(ByVal strMessage As String) As Boolean
        Dim objLog As New EventLog
        Dim strLogName As String


        Try
            ' The event source is the application domain's friendly name, and the log is called
            ' that name plus " Log".
            Dim strSource As String = AppDomain.CurrentDomain.FriendlyName

            strLogName = strSource & " " & "Log"

            ' Creating a source needs rights to the registry. Any exception here is swallowed, and
            ' LogEvent then returns False by default.
            If Not EventLog.SourceExists(strSource) Then
                'Create Event Source
                EventLog.CreateEventSource(strSource, strLogName)
            End If

            ' Insert into Event Log
            objLog.Source = strSource
            ' The static WriteEntry does the writing, so objLog only has its Source set and is
            ' then closed. Every entry is marked as an Error and starts with the current time on
            ' its own line.
            EventLog.WriteEntry(strSource, System.DateTime.Now.ToString & vbCrLf & strMessage, EventLogEntryType.Error)
            objLog.Close()
            LogEvent = True
        Catch ex As Exception
        Finally
            objLog = Nothing
        End Try

    End Function
    '---------------------------------------------------------------------
    Private Function CheckIfFolderExits(ByVal strFolderPath As String) As Boolean
        ' The constructor is outside the Try, so a malformed path throws to the caller. Exists
        ' returns False for a missing folder rather than throwing.
        Dim dirFolderStatus As New DirectoryInfo(strFolderPath)
        Try
            Return dirFolderStatus.Exists
        Catch ex As Exception
            LogEvent("Error in executing CheckIfFolderExits. strFolderPath=" & strFolderPath & " " & vbCrLf & ex.ToString)
        Finally
            dirFolderStatus = Nothing
        End Try

    End Function


    '-------------------------------------------------------------------------
    'Purpose:	Send email with specified text.
    '
    'Assumes:	Nothing
    'Returns:	Nothing
    'Effects:   Sends email with specified text
    '-------------------------------------------------------------------------
    Private Function SendEmail(ByVal strMessage As String) As Boolean

        Try
            Dim strSubject As String
            Dim strSOAP As String
            Dim xmlDoc As XmlDocument

            strSubject = "GoFileRoom File Import Error - ACTION MAY BE REQUIRED"

            ' The customer address is used as both sender and recipient, and the support address
            ' is copied.
            strSOAP = BuildEMailXML(m_objIniFile.CustomerEmail, _
                                       m_objIniFile.SeltevioEmail, _
                                       strSubject, _
                                       strMessage, _
                                       m_objIniFile.MELBETIXUserName, _
                                       m_objIniFile.MELBETIXPassword)

            ' Parsing rejects markup that came out invalid before anything is sent. Examples are
            ' an empty string from BuildEMailXML, or a message containing "]]>" that ends its
            ' CDATA section early.
            Try
                xmlDoc = New XmlDocument()
                xmlDoc.LoadXml(strSOAP)
            Catch ex2 As Exception
                Throw ex2
            End Try

            Try
                strSOAP = FileImport.SendHTTPRequest(m_objIniFile.EmailUrl, xmlDoc.OuterXml, Nothing)
            Catch ex3 As Exception
                Throw ex3
            Finally
                xmlDoc = Nothing

            End Try

            ' Any non-blank reply from the mail service is treated as an error text and raised.
            If strSOAP.Trim.Length > 0 Then
                Throw New Exception("Error emailing " & strSOAP)
            End If


            Return True
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' intLevel 0 means status and 1 means error. Any other value is still sent, with an
    ''' "{Unknown}" subject.
    ''' </summary>
    Private Function eMail(ByVal intLevel As Short, ByVal strMessage As String) As Boolean
        Dim objStream As Stream
        Dim bytePostBuffer As Byte()
        Dim httpRequest As HttpWebRequest
        Dim httpResponse As HttpWebResponse
        Dim intEmailLevel As Short
        Dim strEmailURL As String
        Dim strCustomerAddress As String
        Dim strSupportAddress As String
        Dim strSubject As String = String.Empty
        Dim strResult As String = String.Empty
        Dim strXML As String
        Dim strINIPath As String = AppDomain.CurrentDomain.BaseDirectory
        Dim strMELBETIXUid As String = ""
        Dim strMELBETIXPwd As String = ""
        Dim encrypt As Encryption

        Try

            encrypt = New Encryption()
            ' Settings are re-read on every call from MELBETIX_FileImport.ini in the service's base
            ' directory.
            strINIPath += "\MELBETIX_FileImport.ini"
            Dim objEmailIni As New IniFile(strINIPath)
            intEmailLevel = objEmailIni.GetInteger("E-mail", "Level", "0")

            ' Status mail is suppressed unless the ini Level is non-zero. For example, intLevel 0
            ' with Level=1 sends, and intLevel 1 always sends.
            If intLevel = 0 And intEmailLevel = 0 Then
                objEmailIni = Nothing
                Return True
            End If

            strEmailURL = objEmailIni.GetString("E-mail", "url", "")
            strCustomerAddress = objEmailIni.GetString("E-mail", "customer_address", "")
            strSupportAddress = objEmailIni.GetString("E-mail", "seltevio_support", "")
            ' Credentials are stored DPAPI-encrypted and only decrypted when present. An empty
            ' value means the setting is not configured.
            Dim strEmail_UID As String = objEmailIni.GetString("E-mail", "uid", "")
            If strEmail_UID.Length > 0 Then
                strEmail_UID = encrypt.Decrypt_DPAPI(strEmail_UID)
            End If

            Dim strEmail_PWD As String = objEmailIni.GetString("E-mail", "pwd", "")
            If strEmail_PWD.Length > 0 Then
                strEmail_PWD = encrypt.Decrypt_DPAPI(strEmail_PWD)
            End If

            ' The MELBETIX user id is stored in plain text; only the password is decrypted.
            strMELBETIXUid = objEmailIni.GetString("General", "MELBETIXUid", "")
            strMELBETIXPwd = objEmailIni.GetString("General", "MELBETIXPwd", "")
            If strMELBETIXPwd.Length > 0 Then
                strMELBETIXPwd = encrypt.Decrypt_DPAPI(strMELBETIXPwd)
            End If

            Select Case intLevel
                Case 0 'Status
                    strSubject = "MELBETIX File Import: - Status"
                Case 1  'Error
                    strSubject = "MELBETIX File Import: - Error"
                Case Else
                    strSubject = "MELBETIX File Import: - {Unknown}"
            End Select

            strXML = BuildEMailXML(strCustomerAddress, strSupportAddress, strSubject, strMessage, strMELBETIXUid, strMELBETIXPwd)
            ' The post goes to m_objIniFile.EmailUrl rather than to the url read above, so
            ' objIniFile must already be set.
            strResult = FileImport.SendHTTPRequest(m_objIniFile.EmailUrl, strXML, Nothing)
            If strResult.Trim.Length > 0 Then
                Throw New Exception("Error emailing " & strResult)
            End If
            Return True
        Catch ex As Exception
            Throw ex
        Finally
            objStream = Nothing
            bytePostBuffer = Nothing
            httpRequest = Nothing
            httpResponse = Nothing
            encrypt = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Each value is wrapped in CDATA, so characters such as &lt; and &amp; need no escaping. The
    ''' bcc recipient is always empty and importance is fixed at 1. Any exception yields "", which
    ''' callers then fail to parse or post.
    ''' </summary>
    Private Function BuildEMailXML(ByVal strToAddress As String, ByVal strCCAddress As String, ByVal strSubject As String, ByVal strBody As String, ByVal strUID As String, ByVal strPWD As String) As String
        Dim builder As System.Text.StringBuilder
        Try
            builder = New System.Text.StringBuilder
            builder.Append("<mail>")
            builder.Append("<uid><![CDATA[" & strUID & "]]></uid>")
            builder.Append("<pwd><![CDATA[" & strPWD & "]]></pwd>")
            builder.Append("<from><![CDATA[" & strToAddress & "]]></from>")
            builder.Append("<to><recipient><![CDATA[" & strToAddress & "]]></recipient></to>")
            builder.Append("<cc><recipient><![CDATA[" & strCCAddress & "]]></recipient></cc>")
            builder.Append("<bcc><recipient><![CDATA[]]></recipient></bcc>")
            builder.Append("<subject><![CDATA[" & strSubject & "]]></subject>")
            builder.Append("<body format='1'><![CDATA[" & strBody & "]]></body>")
            builder.Append("<importance>1</importance>")
            builder.Append("</mail>")
            Return builder.ToString
        Catch ex As Exception
            Return ""
        Finally
            builder = Nothing
        End Try
    End Function

    ' return TRUE if the file has already been processed; 
    Public Function AlreadyProcessed(ByVal strFilePath As String) As Boolean
        Dim blnResult As Boolean = False
        Dim xmlDoc As XmlDocument
        Dim xmlFileNodes As XmlNodeList
        Dim xmlFileNode As XmlNode
        Try
            Dim strAppPath As String = AppDomain.CurrentDomain.BaseDirectory
            Dim strFullPath As String = Path.Combine(strAppPath, "processed.xml")
            xmlDoc = New XmlDocument()
            xmlDoc.Load(strFullPath)
            ' Lookup uses the first node of processed.xml and AddFileToXML appends to the last
            ' node. The root element must therefore be both, so the file can have no declaration
            ' or trailing comment.
            xmlFileNodes = xmlDoc.FirstChild.SelectNodes("f")
            If xmlFileNodes.Count > 0 Then
                For Each xmlFileNode In xmlFileNodes
                    ' Both sides are upper-cased, so "C:\In\A.TXT" matches "c:\in\a.txt". The
                    ' paths are otherwise compared exactly, with no normalisation.
                    If xmlFileNode.InnerText.ToUpper = strFilePath.ToUpper Then
                        blnResult = True
                        Exit For
                    End If
                Next
            End If
            Return blnResult
        Catch ex As Exception
            LogError(1, "Error in AlreadyProcessed. " & ex.ToString)
        Finally
            xmlDoc = Nothing
            xmlFileNodes = Nothing
            xmlFileNode = Nothing
        End Try

    End Function

    ''' <summary>
    ''' The parameter has no declared type, so it arrives as Object and is converted when the CDATA
    ''' section is created.
    ''' </summary>
    Public Function AddFileToXML(ByVal strFilePath) As Boolean
        Dim blnResult As Boolean = False
        Dim xmlDoc As XmlDocument
        Dim xmlCData As XmlCDataSection
        Dim xmlFileNode As XmlNode
        Try
            Dim strAppPath As String = AppDomain.CurrentDomain.BaseDirectory
            Dim strFullPath As String = Path.Combine(strAppPath, "processed.xml")
            xmlDoc = New XmlDocument()
            ' The whole list is loaded and saved again for each addition. Duplicates are not
            ' checked, so callers rely on AlreadyProcessed to avoid repeats.
            xmlDoc.Load(strFullPath)
            xmlCData = xmlDoc.CreateCDataSection(strFilePath)
            xmlFileNode = xmlDoc.CreateNode(XmlNodeType.Element, "f", "")
            xmlFileNode.AppendChild(xmlCData)
            xmlDoc.LastChild.AppendChild(xmlFileNode)
            xmlDoc.Save(strFullPath)
            Return True
        Catch ex As Exception
            LogError(1, "Error in AddFileToXML. " & ex.ToString)
        Finally
            xmlDoc = Nothing
            xmlFileNode = Nothing
            xmlCData = Nothing
        End Try

    End Function
End Class
