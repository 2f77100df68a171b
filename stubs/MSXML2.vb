' Stand-in for the MSXML2 COM objects that DirInfo creates: a DOM document over System.Xml
' and a server-side HTTP request over HttpWebRequest, with the members DirInfo calls.
Imports System.IO
Imports System.Net
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Xml

Namespace MSXML2

    Public Class IXMLDOMNode

        Protected m_objNode As XmlNode

        Public Sub New(ByVal objNode As XmlNode)
            m_objNode = objNode
        End Sub

        Private Shared Function Wrap(ByVal objNode As XmlNode) As IXMLDOMNode
            If objNode Is Nothing Then Return Nothing
            Return New IXMLDOMNode(objNode)
        End Function

        Public ReadOnly Property FirstChild() As IXMLDOMNode
            Get
                Return Wrap(m_objNode.FirstChild)
            End Get
        End Property

        Public Function SelectSingleNode(ByVal strXPath As String) As IXMLDOMNode
            Return Wrap(m_objNode.SelectSingleNode(strXPath))
        End Function

        Public Property Text() As String
            Get
                Return m_objNode.InnerText
            End Get
            Set(ByVal Value As String)
                m_objNode.InnerText = Value
            End Set
        End Property

        Public ReadOnly Property Xml() As String
            Get
                Return m_objNode.OuterXml
            End Get
        End Property

        Public ReadOnly Property HasChildNodes() As Boolean
            Get
                Return m_objNode.HasChildNodes
            End Get
        End Property

        Public Sub SetAttribute(ByVal strName As String, ByVal objValue As Object)
            CType(m_objNode, XmlElement).SetAttribute(strName, CStr(objValue))
        End Sub

    End Class

    <ProgId("MSXML2.DOMDocument.6.0")> _
    Public Class DOMDocument60
        Inherits IXMLDOMNode

        Public Sub New()
            MyBase.New(New XmlDocument)
        End Sub

        ''' <summary>
        ''' Like MSXML, answers False for text that does not parse, leaving the document empty.
        ''' </summary>
        Public Function LoadXml(ByVal strXML As String) As Boolean
            Try
                CType(m_objNode, XmlDocument).LoadXml(strXML)
                Return True
            Catch ex As XmlException
                m_objNode = New XmlDocument
                Return False
            End Try
        End Function

    End Class

    <ProgId("MSXML2.ServerXMLHTTP.6.0")> _
    Public Class ServerXMLHTTP60

        Private m_objRequest As HttpWebRequest
        Private m_strResponseText As String = ""

        ''' <summary>
        ''' blnAsync is ignored: send always blocks until the reply has been read, whereas
        ''' ServerXMLHTTP opened with async True returns from send at once.
        ''' </summary>
        Public Sub open(ByVal strMethod As String, ByVal strURL As String, Optional ByVal blnAsync As Boolean = False)
            m_objRequest = CType(WebRequest.Create(strURL), HttpWebRequest)
            m_objRequest.Method = strMethod
        End Sub

        Public Sub send(Optional ByVal strBody As String = Nothing)
            Dim objResponse As WebResponse
            If Not strBody Is Nothing Then
                Dim arrBody As Byte() = Encoding.UTF8.GetBytes(strBody)
                m_objRequest.ContentType = "text/xml"
                m_objRequest.ContentLength = arrBody.Length
                Using objStream As Stream = m_objRequest.GetRequestStream()
                    objStream.Write(arrBody, 0, arrBody.Length)
                End Using
            End If
            Try
                objResponse = m_objRequest.GetResponse()
            Catch ex As WebException When Not ex.Response Is Nothing
                objResponse = ex.Response
            End Try
            Using objReader As New StreamReader(objResponse.GetResponseStream())
                m_strResponseText = objReader.ReadToEnd()
            End Using
        End Sub

        Public ReadOnly Property responseText() As String
            Get
                Return m_strResponseText
            End Get
        End Property

    End Class

End Namespace
