' Appends rows to Access tables by column position through DAO. Add keeps one append-only
' recordset open and reopens it only when the table name changes, so consecutive adds to one table
' share it. AddOrdered shifts an order column to make room, then calls Add for each new value.
' Tables used this way must be laid out as an optional key column, then the order column, then the
' value.
Option Strict Off
Option Explicit On

Imports Microsoft.Office.Interop

Friend Class AddGenericTable

    Dim m_strLastTable As String
    Dim m_rcdGenericTable As Access.Dao.Recordset

    Public Sub New()
        MyBase.New()
        m_strLastTable = ""
        m_rcdGenericTable = Nothing
    End Sub

    Public Sub Add(ByRef dbDatabase As Access.Dao.Database, ByRef strTable As String, ByRef varFirstKey As Object, Optional ByRef varSecondKey As Object = Nothing, Optional ByRef varThirdKey As Object = Nothing)
        On Error GoTo ErrorHandler

        If strTable <> m_strLastTable Then
            ' On the first call the recordset is Nothing, so Close fails and On Error Resume Next
            ' skips it.
            On Error Resume Next
            m_rcdGenericTable.Close()
            On Error GoTo ErrorHandler
            m_rcdGenericTable = dbDatabase.OpenRecordset(strTable, Access.Dao.RecordsetTypeEnum.dbOpenTable, Access.Dao.RecordsetOptionEnum.dbAppendOnly)
            m_strLastTable = strTable
        End If
        With m_rcdGenericTable
            .AddNew()
            ' Arguments fill columns 0, 1 and 2 in order; an omitted (Nothing) argument leaves its
            ' column unset.
            .Fields(0).Value = varFirstKey
            If Not IsNothing(varSecondKey) Then .Fields(1).Value = varSecondKey
            If Not IsNothing(varThirdKey) Then .Fields(2).Value = varThirdKey
            .Update()
        End With
        Exit Sub
ErrorHandler:
        ' Error 91 is passed over and execution continues at the next line; any other error is
        ' raised again.
        If Err.Number = 91 Then
            Resume Next
        End If
        Err.Raise(Err.Number)
    End Sub

    Public Sub AddOrdered(ByRef dbDatabase As Access.Dao.Database, ByRef strTable As String, ByRef intPosition As Integer, ByRef arrValues As Object, Optional ByRef varKey As Object = Nothing)

        Dim lngInsert As Short
        Dim i As Short
        Dim intCurrentLowerBound As Short
        Dim intCurrentUpperBound As Short
        Dim strOrderField As String
        Dim strKeyField As String
        Dim tdfTmp As Access.Dao.TableDef
        Dim strQuery As String
        Dim blnHasKey As Boolean

        tdfTmp = dbDatabase.TableDefs(strTable)
        blnHasKey = Not IsNothing(varKey)
        strKeyField = ""
        With tdfTmp
            If blnHasKey Then
                strKeyField = .Fields(0).Name
                strOrderField = .Fields(1).Name
            Else
                strOrderField = .Fields(0).Name
            End If
        End With
        intCurrentLowerBound = LBound(arrValues)
        intCurrentUpperBound = UBound(arrValues)
        lngInsert = (intCurrentUpperBound - intCurrentLowerBound) + 1
        'transform the positive values from intPosition on into negative values
        strQuery = "UPDATE " & strTable & " SET [" & strOrderField & "] = -[" & strOrderField & "]"
        strQuery = strQuery & " WHERE (([" & strOrderField & "] >= " & intPosition & ")"
        If blnHasKey Then
            strQuery = strQuery & " AND ([" & strKeyField & "] = " & varKey & "))"
        Else
            strQuery = strQuery & ")"
        End If
        Call dbDatabase.Execute(strQuery)

        'now shift the negative enteries by how many we're adding
        strQuery = "UPDATE " & strTable & " SET [" & strOrderField & "] = -[" & strOrderField & "] + " & CStr(lngInsert)
        ' Rows negated by the first update become their old value plus the insert count. Example:
        ' orders 1..4 with two values inserted at 3: 3 and 4 become -3 and -4, then 5 and 6, and
        ' the loop adds the new rows at 3 and 4. Existing orders must be positive, or rows that
        ' are already negative would be shifted too.
        strQuery = strQuery & " WHERE (([" & strOrderField & "] <= -" & intPosition & ")"
        If blnHasKey Then
            strQuery = strQuery & " AND ([" & strKeyField & "] = " & varKey & "))"
        Else
            strQuery = strQuery & ")"
        End If
        Call dbDatabase.Execute(strQuery)

        'now add in the new entries
        For i = intCurrentLowerBound To intCurrentUpperBound
            If blnHasKey Then
                ' With a key, the new row gets key, order and value in columns 0, 1 and 2; without
                ' one, it gets order and value in columns 0 and 1.
                Call Add(dbDatabase, strTable, varKey, (i - intCurrentLowerBound) + intPosition, arrValues(i))
            Else
                Call Add(dbDatabase, strTable, (i - intCurrentLowerBound) + intPosition, arrValues(i))
            End If
        Next i
    End Sub
End Class
