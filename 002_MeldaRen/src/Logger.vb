' Records failures, preferring a monthly text file in a Log folder under the application's base
' directory and falling back to the Windows event log when writing that file fails. LogError is
' the public entry point: it finds or creates the folder, appends a timestamped entry, and reports
' failure by returning False rather than throwing. The folder helpers and LogError send their own
' errors to LogEvent, which swallows anything that goes wrong. A separate private path builds an
' XML message and posts it over HTTP, using settings read from an INI file.
Imports System.IO

Public Class Logger

    ''' <summary>
    ''' Written into every entry that has a positive error code, and stays 0 until a caller sets
    ''' NextRunTime.
    ''' </summary>
    Private m_lngNextRunTime As Long

    Public Property NextRunTime() As Long
        Get
            Return m_lngNextRunTime
        End Get
        Set(ByVal Value As Long)
            m_lngNextRunTime = Value
        End Set
    End Property

    ''' <summary>
    ''' Uses the AppDomain's friendly name as the event source and registers it under a log named
    ''' "&lt;source&gt; Log" if it is not yet registered. Returns True only after the entry is
    ''' written; any failure, such as lacking rights to create a source, is swallowed and the
    ''' function returns False.
    ''' </summary>
    Private Function LogEvent(ByVal strMessage As String) As Boolean

        ' Write to Event Log
        Dim objEventLog As New System.Diagnostics.EventLog

        Try
            Dim strLogName As String
            Dim strSource As String
            strSource = AppDomain.CurrentDomain.FriendlyName

            strLogName = String.Concat(strSource, " ", "Log")
            If Not System.Diagnostics.EventLog.SourceExists(strSource) Then

                System.Diagnostics.EventLog.CreateEventSource(strSource, strLogName)

            End If

            objEventLog.Source = strSource
            ' The shared WriteEntry is called, so setting objEventLog.Source has no effect on it;
            ' the entry is the local time, a line break and the message, always typed as Error.
            System.Diagnostics.EventLog.WriteEntry(strSource, System.DateTime.Now.ToString & vbCrLf & strMessage, EventLogEntryType.Error)
            objEventLog.Close()
            Return True
        Catch ex As Exception
            ' Do nothing
        Finally
            objEventLog = Nothing
        End Try

    End Function

    ''' <summary>
    ''' CreateDirectory also creates any missing parent folders and does nothing if the folder
    ''' exists, so the result is confirmed by checking for the folder again; on an exception the
    ''' function returns False.
    ''' </summary>
    Private Function CreateFolder(ByVal strFolderPath As String) As Boolean

        Dim objDirectory As Directory

        Try

            Directory.CreateDirectory(strFolderPath)
            Return CheckIfFolderExits(strFolderPath)

        Catch ex As Exception

            LogEvent("Error in executing CreateFolder. strFolderPath=" & strFolderPath & " " & vbCrLf & ex.ToString)

        Finally

            objDirectory = Nothing

        End Try

    End Function

    Private Function CheckIfFolderExits(ByVal strFolderPath As String) As Boolean

        ' The constructor runs outside the Try, so a malformed path throws to the caller rather
        ' than being logged here; Exists itself returns False instead of throwing for missing or
        ' inaccessible folders.
        Dim objDirectoryInfo As DirectoryInfo = New DirectoryInfo(strFolderPath)

        Try

            Return objDirectoryInfo.Exists

        Catch ex As Exception

            LogEvent("Error in executing CheckIfFolderExits. strFolderPath=" & strFolderPath & " " & vbCrLf & ex.ToString)

        Finally

            objDirectoryInfo = Nothing

        End Try

    End Function


    ''' <summary>
    ''' Returns True only when the entry reached the file; if the folder can't be used or the write
    ''' fails, it returns False.
    ''' </summary>
    Public Function LogError(ByVal intErrorCode As Integer, ByVal strErrorMsg As String) As Boolean

        Dim strLogPath As String
        Dim strAppPath As String = System.AppDomain.CurrentDomain.BaseDirectory

        Try
            strLogPath = strAppPath & "\Log"
            ' OrElse means CreateFolder runs only when the folder is missing.
            If CheckIfFolderExits(strLogPath) OrElse CreateFolder(strLogPath) Then

                Dim strFilename As String
                Dim objFile As File
                Dim swLog As StreamWriter

                Try
                    ' The month is not zero-padded, so March gives "-3" and files for months 10 to
                    ' 12 sort before month 2 by name.
                    strFilename = strLogPath & "\" & "Manage " & DateTime.Now.Year & "-" & System.DateTime.Now.Month & ".log"
                    ' AppendText creates the file when it does not exist, so the first error of a
                    ' month starts a new file.
                    swLog = File.AppendText(strFilename)

                    swLog.WriteLine(DateTime.Now.ToString)

                    ' A code of 0 or less writes only the timestamp and the message, with no run
                    ' time or code lines.
                    If intErrorCode > 0 Then
                        swLog.WriteLine("{0} {1}", "Next RunTime ", m_lngNextRunTime.ToString)
                        swLog.WriteLine("{0} {1}", "Error Code", intErrorCode.ToString)
                    End If

                    swLog.WriteLine("{0}", strErrorMsg)
                    swLog.WriteLine()

                    swLog.Flush()
                    swLog.Close()

                    Return True

                Catch ex As Exception

                    LogEvent("Error in executing LogError. strErrorMsg=" & strErrorMsg & " " & vbCrLf & ex.ToString)

                Finally
                    objFile = Nothing
                    ' swLog is Nothing if AppendText threw; after a normal write it has already
                    ' been closed, and closing it again does no harm.
                    If Not swLog Is Nothing Then swLog.Close()
                    swLog = Nothing
                End Try

            End If

        Catch ex As Exception
            LogEvent("Error LOGERROR " & ex.ToString)
        End Try

    End Function

    ''' <summary>
    ''' Level 0 is a status message and level 1 is an error. Any other level gets an "{Unknown}"
    ''' subject. Settings come from MELBETIXLookUpListSync.ini in the base directory.
    ''' </summary>
    Private Function eMail(ByVal intLevel As Int16, ByVal strMessage As String) As Boolean

        Dim postData() As Byte
        Dim requestStream As Stream
        Dim webRequest As System.Net.HttpWebRequest
        Dim webResponse As System.Net.HttpWebResponse
        Dim strConfigPath As String = AppDomain.CurrentDomain.BaseDirectory
        Dim strSubject As String = String.Empty
        Dim strXMLEmail As String
        Dim objIniFile As IniFile
        Dim intConfigLevel As Int16

        Try

            strConfigPath &= "\MELBETIXLookUpListSync.ini"

            objIniFile = New IniFile(strConfigPath)

            ' A missing or blank setting falls back to level 0.
            intConfigLevel = CShort(objIniFile.GetInteger("E-mail", "Level", "0"))

            ' With both levels 0, status messages are dropped and True is returned without
            ' sending; error messages (level 1) are still sent.
            If intLevel = 0 And intConfigLevel = 0 Then
                eMail = True
                objIniFile = Nothing
                Exit Function
            End If

            Dim strUrl As String = objIniFile.GetString("E-mail", "url", "")
            Dim strCustomerAddress As String = objIniFile.GetString("E-mail", "customer_address", "")
            Dim strSeltevioSupport As String = objIniFile.GetString("E-mail", "seltevio_support", "")
            Dim strID As String = objIniFile.GetString("General", "uid", "")
            Dim strPwd As String = objIniFile.GetString("General", "pwd", "")
            Dim strDomain As String = objIniFile.GetString("General", "domain", "")

            Select Case intLevel
                Case 0
                    strSubject = "MELBETIX Client List Sync: - Status"
                Case 1
                    strSubject = "MELBETIX Client List Sync: - Error"
                Case Else
                    strSubject = "MELBETIX Client List Sync: - {Unknown}"
            End Select

            strXMLEmail = BuildEMailXML(strCustomerAddress, strSeltevioSupport, strSubject, strMessage)

            postData = System.Text.Encoding.ASCII.GetBytes(strXMLEmail)

            ' The XML is sent as ASCII bytes in the POST body under a form content type, and
            ' redirects are not followed.
            webRequest = CType(System.Net.WebRequest.Create(strUrl), System.Net.HttpWebRequest)
            webRequest.ContentType = "application/x-www-form-urlencoded"
            webRequest.ContentLength = postData.Length
            webRequest.AllowAutoRedirect = False
            webRequest.Method = "POST"

            ' Credentials are attached only when a uid is configured; the domain is added only if
            ' one is set.
            If strID.Length > 0 Then
                If strDomain.Length > 0 Then
                    webRequest.Credentials = New System.Net.NetworkCredential(strID, strPwd, strDomain)
                Else
                    webRequest.Credentials = New System.Net.NetworkCredential(strID, strPwd)
                End If
            End If

            requestStream = webRequest.GetRequestStream()
            requestStream.Write(postData, 0, postData.Length)
            requestStream.Close()


            webResponse = CType(webRequest.GetResponse(), System.Net.HttpWebResponse)
            Dim Reader As New StreamReader(webResponse.GetResponseStream())
            Dim strError As String = Reader.ReadToEnd()

            ' Any response body that is not blank counts as a failure and is raised with that
            ' text; only an empty or whitespace body means success.
            If strError.Trim.Length > 0 Then
                Throw New Exception("Error emailing " & strError)
            End If

            eMail = True

        Catch ex As Exception
            ' A request stream that a failed write left open throws on Close; Abort releases it.
            If Not webRequest Is Nothing Then webRequest.Abort()
            Throw ex
        Finally
            ' Closing the response here releases the connection on both the success path and the
            ' failure path.
            If Not webResponse Is Nothing Then webResponse.Close()
            requestStream = Nothing
            postData = Nothing
            webRequest = Nothing
            webResponse = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Loads a fixed template with four empty elements and fills each one in turn. Setting
    ''' InnerText escapes characters such as &lt; and &amp;, so the message text cannot change the
    ''' XML structure. InnerXml returns the markup without an XML declaration.
    ''' </summary>
    Private Function BuildEMailXML(ByVal strToAddress As String, ByVal strCCAddress As String, _
                                    ByVal strSubject As String, ByVal strBody As String) As String

        Dim xmlDom As System.Xml.XmlDocument = New System.Xml.XmlDocument()
        Dim xmlNode As System.Xml.XmlElement
        Dim strEmailXML As String = "<client_list_email>" & _
                                    "<to_address/>" & _
                                    "<cc_address/>" & _
                                    "<message_subject/>" & _
                                    "<message_body/>" & _
                                    "</client_list_email>"

        Try

            xmlDom.Load(New StringReader(strEmailXML))

            xmlNode = CType(xmlDom.SelectSingleNode("/client_list_email/to_address"), System.Xml.XmlElement)
            xmlNode.InnerText = strToAddress

            xmlNode = CType(xmlDom.SelectSingleNode("/client_list_email/cc_address"), System.Xml.XmlElement)
            xmlNode.InnerText = strCCAddress

            xmlNode = CType(xmlDom.SelectSingleNode("/client_list_email/message_subject"), System.Xml.XmlElement)
            xmlNode.InnerText = strSubject

            xmlNode = CType(xmlDom.SelectSingleNode("/client_list_email/message_body"), System.Xml.XmlElement)
            xmlNode.InnerText = strBody

            Return xmlDom.InnerXml

        Catch ex As Exception

            Throw ex

        Finally

            xmlDom = Nothing
            xmlNode = Nothing

        End Try

    End Function

End Class
