' Loads and validates the importer's settings from a Windows INI file through the kernel32 profile
' functions. The constructor stores the path and runs Initialize, which reads the General, E-mail
' and Database settings, then builds one MELBETIXFolder per numbered FolderN section and one
' exclude entry per key in the Exclude section. Any failed check throws inside Initialize and is
' caught there, leaving IsValid False and the exception text in ValidationError, so callers must
' test IsValid before trusting the properties. The public Get and Write helpers read and write
' arbitrary keys of the same file, and every write is followed by a cache flush.
Imports System.Text

Public Class IniFile
	Private m_strFilename As String
    Private m_colFolders As Collection
    Private m_colExcFolders As Collection
    Private m_strMELBETIXImportURL As String
    Private m_strMELBETIXLookupURL As String
    Private m_strMELBETIXUserName As String
    Private m_strMELBETIXPassword As String
    Private m_strTestSite As String
    Private m_strStartTime As String
    Private m_strEndTime As String
    Private m_intInterval As Short
    Private m_intLocalFiles As Integer
    Private m_strFileExtensions As String
    Private m_intEmailLevel As Short
    Private m_strEmailUrl As String
    Private m_strCustomerEmail As String
    Private m_strSeltevioEmail As String
    Private m_strEmailUID As String
    Private m_strEmailPWD As String
    Private m_strDSN As String
    Private m_strDBUserName As String
    Private m_strDBPassword As String
    Private m_strDBQuery As String
    Private m_strDBClientNameField As String
    ''' <summary>
    ''' Number of FolderN sections to read; Initialize rejects zero.
    ''' </summary>
    Private m_intFolderCount As Short
    Private m_intExcFldCount As Short
    ''' <summary>
    ''' Set True only as the last step of a fully successful Initialize.
    ''' </summary>
    Private m_blnIsValid As Boolean
    Private m_strValidationError As String
	
    ''' <summary>
    ''' The "A" entry points are used, so strings are marshalled as ANSI text.
    ''' </summary>
    Private Declare Function GetPrivateProfileString Lib "kernel32.dll" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As System.Text.StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Private Declare Function WritePrivateProfileString Lib "kernel32.dll" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    Private Declare Function GetPrivateProfileInt Lib "kernel32.dll" Alias "GetPrivateProfileIntA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal nDefault As Integer, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' A second alias of WritePrivateProfileStringA that takes Integer arguments, so Flush can pass
    ''' zero (null) for section, key and value, which makes Windows flush its cached copy of the
    ''' file.
    ''' </summary>
    Private Declare Function FlushPrivateProfileString Lib "kernel32.dll" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As Integer, ByVal lpKeyName As Integer, ByVal lpString As Integer, ByVal lpFileName As String) As Integer
	
	''' <summary>
	''' Validation failures do not escape the constructor; they are reported through IsValid and
	''' ValidationError.
	''' </summary>
	Public Sub New(ByVal Filename As String)
        m_strFilename = Filename
        m_blnIsValid = False
        Initialize()
	End Sub
	
	''' <summary>
	''' Reads happen in a fixed order and the first failing check stops the rest, so every field
	''' after that point keeps its default value (Nothing or 0).
	''' </summary>
	Private Sub Initialize()
		Dim I As Short
		Dim e As Encryption = New Encryption()
        Dim objExcFolder As MELBETIXExcludeFolder
		Dim objFolder As MELBETIXFolder
		Dim strSection As String
		
		Try
			' Default 0 means a missing key fails the check that follows.
			m_intFolderCount = GetInteger("General", "Folders", 0)
			
			If m_intFolderCount = 0 Then
                Throw New Exception("Error reading INI file." & vbCrLf & "Folders cannot be 0.")
            End If

            m_strTestSite = GetString("General", "TestURL", "")

            If m_strTestSite.Trim.Length = 0 Then
                Throw New Exception("Error reading INI file." & vbCrLf & "Test URL cannot be blank.")
            End If
            
            m_intExcFldCount = GetInteger("General", "TotalExcludeFolders", 0)
            m_strMELBETIXImportURL = GetString("General", "url", "")

            If m_strMELBETIXImportURL.Trim.Length = 0 Then
                Throw New Exception("Error reading INI file." & vbCrLf & "MELBETIX Folder URL cannot be blank.")
            End If

            m_strMELBETIXLookupURL = GetString("General", "LookupURL", "")
            
            If m_strMELBETIXLookupURL.Trim.Length = 0 Then
                Throw New Exception("Error reading INI file." & vbCrLf & "MELBETIX Folder Lookup URL cannot be blank.")
            End If

			m_strMELBETIXUserName = GetString("General", "MELBETIXUid", "")
			
			If m_strMELBETIXUserName.Trim.Length = 0 Then
                Throw New Exception("Error reading INI file." & vbCrLf & "MELBETIX user name cannot be blank.")
            End If

			m_strMELBETIXPassword = GetString("General", "MELBETIXPwd", "")
			
			If m_strMELBETIXPassword.Trim.Length = 0 Then
                Throw New Exception("Error reading INI file." & vbCrLf & "MELBETIX password cannot be blank.")
            End If

			' The blank check runs on the stored text before decryption, and the stored value is
			' then replaced by whatever Decrypt_DPAPI returns.
			m_strMELBETIXPassword = e.Decrypt_DPAPI(m_strMELBETIXPassword)
            m_strStartTime = GetString("General", "Start", "")
			
			If m_strStartTime.Trim.Length = 0 Then
                Throw New Exception("Error reading INI file." & vbCrLf & "Start time cannot be blank.")
            End If

			' Times must be numeric, with the first two characters read as the hour and the last
			' two as the minutes: "0830" gives 8 and 30 and passes, "2500" fails on hour 25, and
			' "830" fails because Left gives "83".
			If IsNumeric(m_strStartTime) = False Then
                Throw New Exception("Error reading INI file." & vbCrLf & "Start time is invalid.")
            End If

			If Convert.ToInt16(Left(m_strStartTime, 2)) >= 24 Then
                Throw New Exception("Error reading INI file." & vbCrLf & "Start time is invalid.")
            End If

            If Convert.ToInt16(Right(m_strStartTime, 2)) >= 60 Then
                Throw New Exception("Error reading INI file." & vbCrLf & "Start time is invalid.")
            End If

			' With the key missing the default "0" is used; Left and Right both give "0", so it
			' passes as 00:00.
			m_strEndTime = GetString("General", "End", "0")
			
			If m_strEndTime.Trim.Length = 0 Then
                Throw New Exception("Error reading INI file." & vbCrLf & "End time cannot be blank.")
            End If

			If IsNumeric(m_strEndTime) = False Then
                Throw New Exception("Error reading INI file." & vbCrLf & "End time is invalid.")
            End If
			
			' The end hour is tested with > 24, so "2400" passes here while the same value fails
			' as a start time.
			If Convert.ToInt16(Left(m_strEndTime, 2)) > 24 Then
                Throw New Exception("Error reading INI file." & vbCrLf & "End time is invalid.")
            End If
			
			If Convert.ToInt16(Right(m_strEndTime, 2)) >= 60 Then
                Throw New Exception("Error reading INI file." & vbCrLf & "End time is invalid.")
            End If

            ' The returned string is converted implicitly to Short; non-numeric text raises a
            ' conversion exception, which the Catch below records like any other invalid setting.
            m_intInterval = GetString("General", "Interval", "0")
			
			If m_intInterval < 0 Then
                Throw New Exception("Error reading INI file." & vbCrLf & "Interval is invalid.")
            End If
			
			m_intLocalFiles = GetInteger("General", "LocalFiles", 0)
			m_strFileExtensions = GetString("General", "FileExtensions", "")
			m_intEmailLevel = GetString("E-mail", "Level", "0")
			
			If m_intEmailLevel < 0 Then
                Throw New Exception("Error reading INI file." & vbCrLf & "Email Level is invalid.")
            End If
			
			m_strCustomerEmail = GetString("E-mail", "customer_address", "")
			
			If m_strCustomerEmail.Trim.Length = 0 Then
                Throw New Exception("Error reading INI file." & vbCrLf & "Customer e-mail cannot be blank.")
            End If
			
			m_strSeltevioEmail = GetString("E-mail", "seltevio_support", "")
			m_intEmailLevel = GetString("E-mail", "Level", "1")
			m_strEmailUrl = GetString("E-mail", "url", "")
			
			If m_strEmailUrl.Trim.Length = 0 Then
                Throw New Exception("Error reading INI file." & vbCrLf & "E-mail URL cannot be blank.")
            End If
			
			m_strDSN = GetString("Database", "DSN", "")
			m_strDBUserName = GetString("Database", "DBUser", "")
			m_strDBPassword = GetString("Database", "DBPWD", "")
			
			' The database password is optional and is only decrypted when something is stored.
			If m_strDBPassword.Length > 0 Then
				m_strDBPassword = e.Decrypt_DPAPI(m_strDBPassword)
			End If
			
			m_strDBClientNameField = GetString("Database", "DBClientNameField", "")
			m_strDBQuery = GetString("Database", "DBQuery", "")

			' Created only after the general settings pass, so after an earlier failure Folders
			' and ExcludeFolders return Nothing.
			m_colFolders = New Collection
			m_colExcFolders = New Collection
			
			' Sections are named Folder1 through FolderN; a missing section returns a blank Folder
			' and fails the check below.
			For I = 1 To m_intFolderCount
				strSection = "Folder" & I
				
				objFolder = New MELBETIXFolder
				objFolder.Folder = GetString(strSection, "Folder", "")
				
				If objFolder.Folder.Trim.Length = 0 Then
                    Throw New Exception("Error reading INI file." & vbCrLf & "Folder cannot be blank for " & strSection & ".")
                End If

				objFolder.CheckSubFolder = GetString(strSection, "CheckSubFolder", "")
				
				If objFolder.CheckSubFolder.ToString.Trim.Length = 0 Then
                    Throw New Exception("Error reading INI file." & vbCrLf & "CheckSubFolder cannot be blank for " & strSection & ".")
                End If

				objFolder.MELBETIXDrawerID = GetString(strSection, "MELBETIXDrawerID", "")
				
				If objFolder.MELBETIXDrawerID.Trim.Length = 0 Then
                    Throw New Exception("Error reading INI file." & vbCrLf & "MELBETIXDrawerID cannot be blank for " & strSection & ".")
                End If

				objFolder.MELBETIXCabinetID = GetString(strSection, "MELBETIXCabinetID", "")
				
				If objFolder.MELBETIXCabinetID.Trim.Length = 0 Then
                    Throw New Exception("Error reading INI file." & vbCrLf & "MELBETIXCabinetID cannot be blank for " & strSection & ".")
                End If

                ' ScriptName may be empty, but ScriptFunction is required.
                objFolder.ScriptName = GetString(strSection, "ScriptName", "")
                objFolder.ScriptFunction = GetString(strSection, "ScriptFunction", "")
				
				If objFolder.ScriptFunction.Trim.Length = 0 Then
                    Throw New Exception("Error reading INI file." & vbCrLf & "ScriptFunction cannot be blank for " & strSection & ".")
                End If

				objFolder.Delimiter = GetString(strSection, "Delimiter", "")
				objFolder.Zip = GetString(strSection, "Zip", "")
				
				If objFolder.Zip.ToString.Trim.Length = 0 Then
                    Throw New Exception("Error reading INI file." & vbCrLf & "Zip cannot be blank for " & strSection & ".")
                End If
				
				objFolder.ZipDir = GetString(strSection, "ZipDir", "")

                ' ZipDir is only required when Zip evaluates to True.
                If objFolder.Zip And objFolder.ZipDir.Trim.Length = 0 Then
                    Throw New Exception("Error reading INI file." & vbCrLf & "ZipDir cannot be blank for " & strSection & ".")
                End If
				
				objFolder.DoneAction = GetString(strSection, "DoneAction", "")
				
				If objFolder.DoneAction.Trim.Length = 0 Then
                    Throw New Exception("Error reading INI file." & vbCrLf & "DoneAction cannot be blank for " & strSection & ".")
                End If

				' DoneMoveDir, ErrorMoveDir and the Map settings are read without checks and may
				' be empty strings.
				objFolder.DoneMoveDir = GetString(strSection, "DoneMoveDir", "")
				objFolder.ErrorAction = GetString(strSection, "ErrorAction", "")
				
				If objFolder.ErrorAction.Trim.Length = 0 Then
                    Throw New Exception("Error reading INI file." & vbCrLf & "ErrorAction cannot be blank for " & strSection & ".")
                End If

				objFolder.ErrorMoveDir = GetString(strSection, "ErrorMoveDir", "")
				objFolder.MapDrive = GetString(strSection, "MapDrive", "")
				objFolder.MapPath = GetString(strSection, "MapPath", "")
				objFolder.MapUID = GetString(strSection, "MapUID", "")
				objFolder.MapPWD = GetString(strSection, "MapPWD", "")
				' The section name is used as the Collection key, so an entry can be fetched as
				' Folders("Folder2") or by its 1-based position in insertion order.
				m_colFolders.Add(objFolder, strSection)
                objFolder = Nothing
			Next I
			
			' Exclude entries are keys Folder1 through FolderM inside the single Exclude section;
			' a missing key returns "", which AddSlash turns into "\".
			For I = 1 To m_intExcFldCount
                objExcFolder = New MELBETIXExcludeFolder
                strSection = "Folder" & I
                objExcFolder.Folder = AddSlash(GetString("Exclude", strSection, ""))
				m_colExcFolders.Add(objExcFolder, strSection)
                objExcFolder = Nothing
            Next I

            m_blnIsValid = True
            
		Catch ex As Exception
            ' ex.ToString holds the exception type, message and stack trace, not just the message
            ' text.
            m_strValidationError = ex.ToString
            m_blnIsValid = False
		End Try
		
        e = Nothing
	End Sub
	
	Public ReadOnly Property FileName() As String
		Get
			FileName = m_strFilename
		End Get
	End Property
	
	Public ReadOnly Property FolderCount() As Short
		Get
			FolderCount = m_intFolderCount
		End Get
	End Property
	
	Public ReadOnly Property ExcludeFolderCount() As Short
		Get
			ExcludeFolderCount = m_intExcFldCount
		End Get
	End Property
	
	Public ReadOnly Property MELBETIXImportURL() As String
		Get
			MELBETIXImportURL = m_strMELBETIXImportURL
		End Get
	End Property

    Public ReadOnly Property MELBETIXLookupURL() As String
        Get
            MELBETIXLookupURL = m_strMELBETIXLookupURL
        End Get
    End Property

    Public ReadOnly Property MELBETIXUserName() As String
        Get
            MELBETIXUserName = m_strMELBETIXUserName
        End Get
	End Property
	
	Public ReadOnly Property MELBETIXPassword() As String
		Get
            MELBETIXPassword = m_strMELBETIXPassword
		End Get
	End Property
	
	Public ReadOnly Property StartTime() As String
		Get
			StartTime = m_strStartTime
		End Get
	End Property
	
	Public ReadOnly Property EndTime() As String
		Get
			EndTime = m_strEndTime
		End Get
	End Property
	
	Public ReadOnly Property Interval() As Short
		Get
			Interval = m_intInterval
		End Get
    End Property

	Public ReadOnly Property EmailLevel() As Short
		Get
			EmailLevel = m_intEmailLevel
		End Get
    End Property

	Public ReadOnly Property CustomerEmail() As String
		Get
			CustomerEmail = m_strCustomerEmail
		End Get
    End Property

	Public ReadOnly Property SeltevioEmail() As String
		Get
			SeltevioEmail = m_strSeltevioEmail
		End Get
    End Property

	Public ReadOnly Property EmailUrl() As String
		Get
			EmailUrl = m_strEmailUrl
		End Get
    End Property

	Public ReadOnly Property DSN() As String
		Get
			DSN = m_strDSN
		End Get
    End Property

	Public ReadOnly Property DBUsername() As String
		Get
			DBUsername = m_strDBUserName
		End Get
    End Property

	Public ReadOnly Property DBPassword() As String
		Get
			DBPassword = m_strDBPassword
		End Get
    End Property

	Public ReadOnly Property DBQuery() As String
		Get
			DBQuery = m_strDBQuery
		End Get
    End Property

	Public ReadOnly Property DBClientNameField() As String
		Get
			DBClientNameField = m_strDBClientNameField
		End Get
	End Property
	
	Public ReadOnly Property Folders() As Collection
		Get
			Folders = m_colFolders
		End Get
	End Property
	
	Public ReadOnly Property ExcludeFolders() As Collection
		Get
			ExcludeFolders = m_colExcFolders
		End Get
	End Property
	
	Public ReadOnly Property ValidationError() As String
		Get
			ValidationError = m_strValidationError
		End Get
	End Property
	
	Public ReadOnly Property IsValid() As Boolean
		Get
			IsValid = m_blnIsValid
		End Get
    End Property

    Public ReadOnly Property TestURL() As String
        Get
            TestURL = m_strTestSite
        End Get
    End Property

	Public ReadOnly Property LocalFiles() As Integer
		Get
			LocalFiles = m_intLocalFiles
		End Get
	End Property
	
	Public ReadOnly Property FileExtensions() As String
		Get
			FileExtensions = m_strFileExtensions
		End Get
	End Property
	
	''' <summary>
	''' Reads through an 8000-character buffer and trims the result to the character count the API
	''' reports.
	''' </summary>
	Public Function GetString(ByVal Section As String, ByVal Key As String, ByVal [Default] As String) As String
		Dim intCharCount As Integer
        Dim objResult As New StringBuilder(8000)

		Try
            ' The API copies Default when the key is missing and returns the characters copied
            ' without the terminator; longer values are cut to fit the buffer.
            intCharCount = GetPrivateProfileString(Section, Key, [Default], objResult, objResult.Capacity, m_strFilename)
			
			' An empty value, or a missing key with an empty Default, gives a count of 0 and an
			' empty string.
			If intCharCount > 0 Then
                GetString = Left(objResult.ToString, intCharCount)
            Else
                GetString = String.Empty
            End If
        Catch ex As Exception
            Throw ex
		End Try
	End Function
	
	Public Function GetInteger(ByVal Section As String, ByVal Key As String, ByVal [Default] As Integer) As Integer
		Try
            ' Returns Default when the key or section is absent.
            GetInteger = GetPrivateProfileInt(Section, Key, [Default], m_strFilename)
        Catch ex As Exception
            Throw ex
		End Try
	End Function
	
	Public Function GetBoolean(ByVal Section As String, ByVal Key As String, ByVal [Default] As Boolean) As Boolean
		Try
            ' The default is passed as CInt, so True becomes -1; any nonzero value read back is
            ' True.
            GetBoolean = (GetPrivateProfileInt(Section, Key, CInt([Default]), m_strFilename) <> 0)
        Catch ex As Exception
            Throw ex
		End Try
	End Function
	
	Public Sub WriteString(ByVal Section As String, ByVal Key As String, ByVal Value As String)
		Try
			' Flushing right after the write pushes the change from the Windows cache to the file
			' on disk.
			WritePrivateProfileString(Section, Key, Value, m_strFilename)
			Flush()
		Catch ex As Exception
            Throw ex
		End Try
	End Sub
	
	Public Sub WriteInteger(ByVal Section As String, ByVal Key As String, ByVal Value As Integer)
		Try
			WriteString(Section, Key, CStr(Value))
			Flush()
		Catch ex As Exception
			Throw ex
		End Try
	End Sub
	
	Public Sub WriteBoolean(ByVal Section As String, ByVal Key As String, ByVal Value As Boolean)
		Try
			' CInt(True) is -1, so True is written as "-1" and False as "0"; GetBoolean reads both
			' back correctly because it only tests for nonzero.
			WriteString(Section, Key, CStr(CInt(Value)))
			Flush()
		Catch ex As Exception
            Throw ex
		End Try
	End Sub
	
    Private Sub Flush()
		Try
			' Zero for section, key and value is the all-null form that asks Windows to flush
			' cached writes for this file.
			FlushPrivateProfileString(0, 0, 0, m_strFilename)
		Catch ex As Exception
            Throw ex
		End Try
	End Sub
	
    ''' <summary>
    ''' Ensures a trailing backslash: "C:\Data" becomes "C:\Data\", while "C:\Data\" is returned
    ''' unchanged.
    ''' </summary>
    Public Function AddSlash(ByVal strInput As String) As String
        If strInput.EndsWith("\") = False Then
            AddSlash = strInput & "\"
        Else
            AddSlash = strInput
        End If
    End Function
End Class
