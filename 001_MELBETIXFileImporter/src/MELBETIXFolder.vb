''' <summary>
''' Settings of one [FolderN] section, filled in by IniFile.
''' </summary>
Public Class MELBETIXFolder
	''' <summary>
	''' Every field starts at its .NET default, Nothing for the String fields and False for the two
	''' Boolean ones, and keeps it until a setter runs, because this class supplies no other
	''' defaults.
	''' </summary>
	Private m_strFolder As String
	Private m_bCheckSubFolder As Boolean
	Private m_strMELBETIXDrawerID As String
    Private m_strMELBETIXCabinetID As String
    Private m_strScriptName As String
    Private m_strScriptFunction As String
	Private m_strDelimiter As String
	Private m_strZipDir As String
	''' <summary>
	''' Read through Zip; IniFile pairs it with m_strZipDir as the Zip summary states, but this
	''' class itself enforces no link between the two fields.
	''' </summary>
	Private m_bZip As Boolean
	Private m_strDoneAction As String
	Private m_strDoneMoveDir As String
	Private m_strErrorAction As String
    Private m_strErrorMoveDir As String
	Private m_strMapDrive As String
	Private m_strMapPath As String
	Private m_strMapUID As String
    Private m_strMapPWD As String
	
	Public Property Folder() As String
		Get
			' Each getter returns its field by assigning to the property name, the older VB form
			' of Return, so callers get exactly what was stored, untrimmed.
			Folder = m_strFolder
		End Get
		Set(ByVal Value As String)
			' Setters store the value unchecked, so blank or Nothing values are accepted here and
			' any validation must happen before assignment.
			m_strFolder = Value
		End Set
	End Property
	
	Public Property CheckSubFolder() As Boolean
		Get
			CheckSubFolder = m_bCheckSubFolder
		End Get
		Set(ByVal Value As Boolean)
			m_bCheckSubFolder = Value
		End Set
	End Property
	
	Public Property MELBETIXDrawerID() As String
		Get
			MELBETIXDrawerID = m_strMELBETIXDrawerID
		End Get
		Set(ByVal Value As String)
			m_strMELBETIXDrawerID = Value
		End Set
	End Property
	
	Public Property MELBETIXCabinetID() As String
		Get
			MELBETIXCabinetID = m_strMELBETIXCabinetID
		End Get
		Set(ByVal Value As String)
			m_strMELBETIXCabinetID = Value
		End Set
	End Property

    ''' <summary>
    ''' ScriptName and ScriptFunction are stored as two independent strings, and this class does not
    ''' require that both be set together.
    ''' </summary>
    Public Property ScriptName() As String
        Get
            ScriptName = m_strScriptName
        End Get
        Set(ByVal Value As String)
            m_strScriptName = Value
        End Set
    End Property

    Public Property ScriptFunction() As String
        Get
            ScriptFunction = m_strScriptFunction
        End Get
        Set(ByVal Value As String)
            m_strScriptFunction = Value
        End Set
	End Property
	
	''' <summary>
	''' Kept as a String rather than a Char, so a multi-character value or Nothing passes through
	''' unchanged.
	''' </summary>
	Public Property Delimiter() As String
		Get
			Delimiter = m_strDelimiter
		End Get
		Set(ByVal Value As String)
			m_strDelimiter = Value
		End Set
	End Property
	
	Public Property ZipDir() As String
		Get
			ZipDir = m_strZipDir
		End Get
		Set(ByVal Value As String)
			m_strZipDir = Value
		End Set
	End Property
	
	''' <summary>
	''' When True, IniFile also requires ZipDir to be non-blank.
	''' </summary>
	Public Property Zip() As Boolean
		Get
			Zip = m_bZip
		End Get
		Set(ByVal Value As Boolean)
			m_bZip = Value
		End Set
	End Property
	
	Public Property DoneAction() As String
		Get
			DoneAction = m_strDoneAction
		End Get
		Set(ByVal Value As String)
			m_strDoneAction = Value
		End Set
	End Property
	
	''' <summary>
	''' DoneMoveDir is independent of DoneAction here, and no setter checks one against the other;
	''' ErrorMoveDir and ErrorAction are handled the same way.
	''' </summary>
	Public Property DoneMoveDir() As String
		Get
			DoneMoveDir = m_strDoneMoveDir
		End Get
		Set(ByVal Value As String)
			m_strDoneMoveDir = Value
		End Set
	End Property
	
	Public Property ErrorAction() As String
		Get
			ErrorAction = m_strErrorAction
		End Get
		Set(ByVal Value As String)
			m_strErrorAction = Value
		End Set
	End Property
	
	Public Property ErrorMoveDir() As String
		Get
			ErrorMoveDir = m_strErrorMoveDir
		End Get
		Set(ByVal Value As String)
			m_strErrorMoveDir = Value
		End Set
	End Property
	
	''' <summary>
	''' The four Map values are separate fields with no shared validation, so one can be set without
	''' the others.
	''' </summary>
	Public Property MapDrive() As String
		Get
			MapDrive = m_strMapDrive
		End Get
		Set(ByVal Value As String)
			m_strMapDrive = Value
		End Set
	End Property
	
	Public Property MapPath() As String
		Get
			MapPath = m_strMapPath
		End Get
		Set(ByVal Value As String)
			m_strMapPath = Value
		End Set
	End Property
	
	Public Property MapUID() As String
		Get
			MapUID = m_strMapUID
		End Get
		Set(ByVal Value As String)
			m_strMapUID = Value
		End Set
	End Property
	
	''' <summary>
	''' Kept as read from the file; unlike the MELBETIX and database passwords, IniFile does not decrypt
	''' it.
	''' </summary>
	Public Property MapPWD() As String
		Get
            MapPWD = m_strMapPWD
		End Get
		Set(ByVal Value As String)
			m_strMapPWD = Value
		End Set
	End Property
End Class
