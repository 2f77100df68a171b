' Stand-in for the glsZip component that DirInfo.ZipFile uses: writes a zip archive that
' holds the one file, and reports a failure through LastDllError.
Imports System.IO
Imports System.IO.Compression

Namespace glsZip

    Public Class clsZip

        Public LastDllError As String = ""

        Public Sub ZipFile(ByVal strZipFileName As String, ByVal strFileToZip As String)
            Dim arrParts As String() = strFileToZip.Split("\"c, "/"c)
            LastDllError = ""
            Try
                Using objArchive As New ZipArchive(New FileStream(strZipFileName, FileMode.Create), ZipArchiveMode.Create)
                    Using objSource As Stream = File.OpenRead(strFileToZip), objEntry As Stream = objArchive.CreateEntry(arrParts(arrParts.Length - 1)).Open()
                        objSource.CopyTo(objEntry)
                    End Using
                End Using
            Catch ex As Exception
                LastDllError = ex.Message
            End Try
        End Sub

    End Class

End Namespace
