''' <summary>
''' Holds one excluded folder path, which IniFile stores with a trailing backslash.
''' </summary>
Public Class MELBETIXExcludeFolder
    Private m_strFolder As String
	
	Public Property Folder() As String
		Get
			Folder = m_strFolder
		End Get
		Set(ByVal Value As String)
			m_strFolder = Value
		End Set
	End Property
End Class
