' Stand-in for the IWMProxy.http COM component that FileImport.InitProxy creates: it reads
' the proxy account and address from the [Proxy] section of IWMProxy.ini beside the program.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text

Namespace IWMProxy

    <ProgId("IWMProxy.http")> _
    Public Class http

        Private Declare Function GetPrivateProfileString Lib "libprofile.so" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer

        Public ProxyUser As String = ""
        Public ProxyPass As String = ""
        Public ProxyIPAddress As String = ""
        Public ProxyPort As String = ""

        Public Sub ReadIniUser()
            Dim strIniPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "IWMProxy.ini")
            ProxyUser = ReadValue("User", strIniPath)
            ProxyPass = ReadValue("Password", strIniPath)
            ProxyIPAddress = ReadValue("IPAddress", strIniPath)
            ProxyPort = ReadValue("Port", strIniPath)
        End Sub

        Private Function ReadValue(ByVal strKey As String, ByVal strIniPath As String) As String
            Dim sbValue As New StringBuilder(1024)
            GetPrivateProfileString("Proxy", strKey, "", sbValue, sbValue.Capacity, strIniPath)
            Return sbValue.ToString
        End Function

    End Class

End Namespace
