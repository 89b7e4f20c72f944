' Cuts NumberingPlanTables in m_dbTarget down to ids of m_nMax (25) or less and records that limit
' in npa_table_entries of the current MetaDatabase.m_rs record.
Imports DraleLio.modGlobal

Class mdNPATableEntries
    Public m_nMax As Double = 25
    Public m_bOKGreaterThanDefault As Boolean = False  'default OK to be greater than default
    Public m_strFieldName As String = "npa_table_entries"
    ''' <summary>
    ''' Built after m_nMax is initialized, so the text ends in "&gt; 25".
    ''' </summary>
    Public m_strSelectString As String = "SELECT * FROM [NumberingPlanTables] " & "WHERE [method] <> " & "255" & " AND [numbering_plan_table_id]" & " > " & m_nMax
    Public m_strDescription As String = "Numbering Plan Table"
    Public m_bExistUnequipped As Boolean = True

    Public m_nMajorVersion As Short = 1
    Public m_nMinorVersion As Short = 0
    Public m_nDBVersion As Short = 0

    Public Function Update() As String

        ' Removes every row above the limit whatever its method, before the field is set.
        Dim sQuery As String = "DELETE FROM [NumberingPlanTables] WHERE [numbering_plan_table_id]" & " > " & m_nMax
        m_dbTarget.Execute(sQuery)
        MetaDatabase.m_rs.Fields.Item("npa_table_entries").Value = m_nMax
        Update = ""

    End Function

End Class
