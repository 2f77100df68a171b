' Stand-in for the document web service that the file importer's INI points at, for this
' machine: an HttpListener on 127.0.0.1 at the port given. It answers the site test, stores
' the documents and mails it is sent under the folder given, and lists its own addresses for
' the address sync.
' Start: mono WebService.exe PORT UID PWD FOLDER
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Xml

Public Class DocumentService

    Private Shared m_strUID As String
    Private Shared m_strPWD As String
    Private Shared m_strFolder As String

    Public Shared Sub Main(ByVal args() As String)
        Dim objListener As New HttpListener
        m_strUID = args(1)
        m_strPWD = args(2)
        m_strFolder = args(3)
        Directory.CreateDirectory(m_strFolder)
        objListener.Prefixes.Add("http://127.0.0.1:" & args(0) & "/")
        objListener.Start()
        Console.WriteLine("Listening on http://127.0.0.1:" & args(0) & "/")
        Do
            Dim objContext As HttpListenerContext = objListener.GetContext()
            Dim strBody As String
            Dim strReply As String
            Using objReader As New StreamReader(objContext.Request.InputStream, Encoding.UTF8)
                strBody = objReader.ReadToEnd()
            End Using
            Try
                strReply = Answer(objContext.Request.Url, strBody)
            Catch ex As Exception
                strReply = "Error loading the XML: " & ex.Message
            End Try
            Dim arrReply As Byte() = Encoding.UTF8.GetBytes(strReply)
            objContext.Response.ContentType = "text/xml"
            objContext.Response.ContentLength64 = arrReply.Length
            objContext.Response.OutputStream.Write(arrReply, 0, arrReply.Length)
            objContext.Response.Close()
        Loop
    End Sub

    Private Shared Function Answer(ByVal objUrl As Uri, ByVal strBody As String) As String
        Dim strBase As String = objUrl.GetLeftPart(UriPartial.Authority)
        Select Case objUrl.AbsolutePath.ToLower
            Case "/status.html"
                Return "Success"
            Case "/sync_urls.asp"
                Return "<urls><url id=""0"">" & strBase & "/sync_urls.asp</url>" & _
                       "<url id=""47"">" & strBase & "/insertdoc.asp</url>" & _
                       "<url id=""45"">" & strBase & "/status.html</url>" & _
                       "<url id=""13"">" & strBase & "/MELBETIXEmail.asp</url>" & _
                       "<url id=""46"">" & strBase & "/getLookupValuesXml.asp</url></urls>"
            Case "/insertdoc.asp"
                Return ImportDocument(strBody)
            Case "/melbetixemail.asp"
                Return StoreMail(strBody)
        End Select
        Return "Not found: " & objUrl.AbsolutePath
    End Function

    ''' <summary>
    ''' Takes the docs XML that DirInfo.PostXML sends and stores the request and the decoded file.
    ''' </summary>
    Private Shared Function ImportDocument(ByVal strBody As String) As String
        Dim objDoc As New XmlDocument
        objDoc.LoadXml(strBody)
        If objDoc.SelectSingleNode("/docs/uid").InnerText <> m_strUID Or objDoc.SelectSingleNode("/docs/pwd").InnerText <> m_strPWD Then
            Return "<docs><doc id=""0"" status=""1""/></docs>"
        End If
        Dim objFile As XmlElement = objDoc.SelectSingleNode("/docs/doc/files/file")
        Dim arrContent As Byte() = Convert.FromBase64String(objFile.InnerText)
        If arrContent.Length = 0 Then
            Return "<docs><doc id=""0"" status=""1""><msg>The document has no content.</msg></doc></docs>"
        End If
        Dim intID As Integer = Directory.GetFiles(m_strFolder, "doc*.xml").Length + 1
        Dim strType As String = IIf(objFile.GetAttribute("zipped") = "1", "zip", objFile.GetAttribute("type"))
        File.WriteAllBytes(Path.Combine(m_strFolder, "doc" & intID & "." & strType), arrContent)
        File.WriteAllText(Path.Combine(m_strFolder, "doc" & intID & ".xml"), strBody)
        Return "<docs><doc id=""" & intID & """ status=""0""><msg>Document added.</msg></doc></docs>"
    End Function

    ''' <summary>
    ''' Takes the mail XML that Logger.BuildEMailXML makes; an empty reply means it was sent.
    ''' </summary>
    Private Shared Function StoreMail(ByVal strBody As String) As String
        Dim objDoc As New XmlDocument
        objDoc.LoadXml(strBody)
        If objDoc.SelectSingleNode("/mail/to/recipient").InnerText.Trim.Length = 0 Then
            Return "Error: the mail has no recipient."
        End If
        File.WriteAllText(Path.Combine(m_strFolder, "mail" & (Directory.GetFiles(m_strFolder, "mail*.xml").Length + 1) & ".xml"), strBody)
        Return ""
    End Function

End Class
