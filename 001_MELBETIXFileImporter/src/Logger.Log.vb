Imports System.IO

Partial Public Class Logger

    ''' <summary>
    ''' Appends to "Log\FileImport &lt;year&gt;-&lt;month&gt;.log" beside the program, as the
    ''' configuration tool's Logger does for its own log. A positive code also records NextRunTime
    ''' and the code; a code of 0 is a success, which eMail mails at E-mail Level 1. When the file
    ''' cannot be written the message goes to the event log and False comes back.
    ''' </summary>
    Public Function LogError(ByVal intErrorCode As Integer, ByVal strErrorMsg As String) As Boolean

        Dim strLogPath As String = System.AppDomain.CurrentDomain.BaseDirectory & "\Log"
        Dim swLog As StreamWriter

        Try
            If Not CheckIfFolderExits(strLogPath) Then
                Directory.CreateDirectory(strLogPath)
            End If

            swLog = File.AppendText(strLogPath & "\" & "FileImport " & DateTime.Now.Year & "-" & DateTime.Now.Month & ".log")
            swLog.WriteLine(DateTime.Now.ToString)

            If intErrorCode > 0 Then
                swLog.WriteLine("{0} {1}", "Next RunTime ", m_lngNextRunTime.ToString)
                swLog.WriteLine("{0} {1}", "Error Code", intErrorCode.ToString)
            End If

            swLog.WriteLine("{0}", strErrorMsg)
            swLog.WriteLine()
            swLog.Close()

        Catch ex As Exception
            LogEvent("Error in executing LogError. strErrorMsg=" & strErrorMsg & " " & vbCrLf & ex.ToString)
            Return False
        Finally
            swLog = Nothing
        End Try

        If intErrorCode = 0 Then
            SendMail(0, strErrorMsg)
        End If
        Return True

    End Function

    ''' <summary>
    ''' Logs the message with its resolution, file and detail when given; an error is also mailed.
    ''' </summary>
    Public Sub LogStatus(ByVal strMessage As String, ByVal blnIsError As Boolean, Optional ByVal strResolution As String = "", Optional ByVal strFile As String = "", Optional ByVal strDetail As String = "")

        Dim strText As String = strMessage

        If Len(strResolution) > 0 Then strText &= vbCrLf & "Resolution: " & strResolution
        If Len(strFile) > 0 Then strText &= vbCrLf & "File: " & strFile
        If Len(strDetail) > 0 Then strText &= vbCrLf & "Detail: " & strDetail

        LogError(-1, strText)

        If blnIsError Then
            SendMail(1, strText)
        End If

    End Sub

    ''' <summary>
    ''' The service runs unattended, so a mail that fails is logged and never raised.
    ''' </summary>
    Private Sub SendMail(ByVal intLevel As Short, ByVal strMessage As String)
        Try
            If intLevel = 0 Then
                eMail(0, strMessage)
            Else
                SendEmail(strMessage)
            End If
        Catch ex As Exception
            LogError(-1, "Error sending e-mail. " & ex.ToString)
        End Try
    End Sub

End Class
