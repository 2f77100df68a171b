''' <summary>
''' The INI profile calls that IniFile makes, on a real file, and the DPAPI round trip both
''' programs store their passwords with.
''' </summary>
Public Class ProfileTests

    Public Sub New()
        Reset()
    End Sub

    <Fact>
    Public Sub ReadsWithoutRegardToCaseTrimmedOrTheDefault()
        Dim strFile As String = Path.Combine(Work("ini"), "read.ini")
        ' The file has a comment line, spaces padded around key and value, and the same key in
        ' another section; only General's value may come back.
        File.WriteAllText(strFile, "; settings" & vbCrLf & "[General]" & vbCrLf & "  Folders =  3  " & vbCrLf & "[Other]" & vbCrLf & "Folders=9" & vbCrLf)
        Dim objIni As New MELBETIXFileImporter.IniFile(strFile)

        ' Section and key match regardless of case, and the value is trimmed to "3".
        Assert.Equal("3", objIni.GetString("general", "FOLDERS", ""))
        Assert.Equal(3, objIni.GetInteger("General", "Folders", 0))
        ' A missing key or a missing section yields the default that is passed in.
        Assert.Equal("none", objIni.GetString("General", "Missing", "none"))
        Assert.Equal(7, objIni.GetInteger("Missing", "Folders", 7))
        Assert.Equal("", objIni.GetString("General", "Missing", ""))
    End Sub

    <Fact>
    Public Sub WritesInPlaceInItsSectionOrANewOne()
        Dim strFile As String = Path.Combine(Work("ini"), "write.ini")
        File.WriteAllText(strFile, "[General]" & vbCrLf & "url=old" & vbCrLf & "Start=0800" & vbCrLf & vbCrLf & "[E-mail]" & vbCrLf & "Level=0" & vbCrLf)
        Dim objIni As New MELBETIXFileImporter.IniFile(Work("ini") & "\write.ini")

        ' Writing an existing key replaces its line in place with the new key spelling, so url
        ' becomes URL. A new key goes at the end of its section, before the blank line, and an
        ' unknown section is appended at the end of the file.
        objIni.WriteString("general", "URL", "new")
        objIni.WriteString("General", "End", "1700")
        objIni.WriteString("Sync", "url", "sync")

        Assert.Equal("[General]" & vbCrLf & "URL=new" & vbCrLf & "Start=0800" & vbCrLf & "End=1700" & vbCrLf & vbCrLf & "[E-mail]" & vbCrLf & "Level=0" & vbCrLf & "[Sync]" & vbCrLf & "url=sync" & vbCrLf, File.ReadAllText(strFile))
    End Sub

    <Fact>
    Public Sub WritingCreatesAMissingFile()
        Dim strFile As String = Path.Combine(Work("ini"), "new.ini")
        Dim objIni As New MELBETIXFileImporter.IniFile(strFile)

        ' A file that does not exist yet is created holding just the section and the key.
        objIni.WriteInteger("General", "Folders", 2)

        Assert.Equal("[General]" & vbCrLf & "Folders=2" & vbCrLf, File.ReadAllText(strFile))
    End Sub

    <Fact>
    Public Sub DPAPIRoundTrip()
        Dim objEncryption As New MeldaRen.Encryption
        ' Encrypted by the configuration tool's class, then decrypted by both that class and the
        ' importer's, so a password stored by one reads back in the other.
        Dim strStored As String = objEncryption.Encrypt_DPAPI("secret")

        Assert.NotEqual("secret", strStored)
        Assert.Equal("secret", objEncryption.Decrypt_DPAPI(strStored))
        Assert.Equal("secret", New MELBETIXFileImporter.Encryption().Decrypt_DPAPI(strStored))
    End Sub

End Class
