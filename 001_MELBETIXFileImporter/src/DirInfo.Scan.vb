Imports System.IO

Partial Public Class DirInfo

    ''' <summary>
    ''' Hands each file of the folder, and with CheckSubDir of each subfolder not in
    ''' ExcludedFolders, to ProcessFile as AddSlash(folder) &amp; its name. Only the INI's
    ''' FileExtensions are taken when that list is not blank, files in use are skipped, and with
    ''' LocalFiles set a file is taken once, as recorded in processed.xml.
    ''' </summary>
    Private Sub FindFiles(ByVal strDirectory As String)
        Dim arrFiles As String()
        Dim arrSubDirs As String()
        Dim strFile As String
        Dim strExtensions As String = ";" & m_objIniFile.FileExtensions.ToUpper.Replace(",", ";").Replace(".", "").Replace(" ", "") & ";"

        Try
            arrFiles = System.IO.Directory.GetFiles(strDirectory)
            arrSubDirs = System.IO.Directory.GetDirectories(strDirectory)
        Catch ex As Exception
            Throw New Exception(String.Format("Folder {0} cannot be read [Parsing Folder]. {1}", strDirectory, ex.Message))
        End Try

        For Each strFile In arrFiles
            strFile = AddSlash(strDirectory) & Path.GetFileName(strFile)

            If m_objIniFile.FileExtensions.Trim.Length > 0 AndAlso Not strExtensions.Contains(";" & Path.GetExtension(strFile).TrimStart("."c).ToUpper & ";") Then Continue For
            If Not CheckFileStatus(strFile) Then Continue For

            If m_objIniFile.LocalFiles <> 0 Then
                If m_objErrorHandler.AlreadyProcessed(strFile) Then Continue For
                m_objErrorHandler.AddFileToXML(strFile)
            End If

            ProcessFile(strFile)
        Next

        If m_blnCheckSubDir Then
            For Each strSubDir As String In arrSubDirs
                If Not (";" & m_strExcludedFolders).Contains(";" & AddSlash(strSubDir).ToUpper & ";") Then
                    FindFiles(strSubDir)
                End If
            Next
        End If

    End Sub

End Class
