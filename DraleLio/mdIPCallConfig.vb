' Holds the settings for ip_call_configurations as initialized fields and, in Update, writes
' m_nMax (25) to that field of the current MetaDatabase.m_rs record without comparing the stored
' value.
Imports DraleLio.modGlobal

Class mdIPCallConfig
    Public m_nMax As Double = 25

    Public m_bOKGreaterThanDefault As Boolean = False  'default OK to be greater than default
    Public m_bExistUnequipped As Boolean = False
    Public m_strFieldName As String = "ip_call_configurations"
    ''' <summary>
    ''' Update does not run this query; it only writes the field.
    ''' </summary>
    Public m_strSelectString As String = "SELECT * FROM [IPCallConfigurations]"
    Public m_strDescription As String = "IP Call Configurations"

    Public m_nMajorVersion As Short = 1
    Public m_nMinorVersion As Short = 0
    Public m_nDBVersion As Short = 0

    Private Sub Class_Initialize_Renamed()

    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Update() As String

        MetaDatabase.m_rs.Fields.Item("ip_call_configurations").Value = m_nMax
        Update = ""

    End Function


End Class
