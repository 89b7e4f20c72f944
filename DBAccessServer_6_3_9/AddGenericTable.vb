''' <summary>
''' Inserts rows into an Access table through DAO, filling columns by position. Add appends one
''' record, and AddOrdered and AddUniqueOrdered first open a gap in a numbering column with two
''' UPDATE statements, then call Add once per value so the new rows take the freed numbers. With a
''' key, column 0 holds the key and column 1 the number; without one, column 0 is the number.
''' AddOrdered limits the shift to rows carrying that key, while AddUniqueOrdered shifts the whole
''' table.
''' </summary>
Friend Class AddGenericTable
    Public Sub Add(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, _
                   ByRef strTable As String, _
                   ByRef varFirstKey As Object, _
                   Optional ByRef varSecondKey As Object = Nothing, _
                   Optional ByRef varThirdKey As Object = Nothing)
        Dim rstTable As Microsoft.Office.Interop.Access.Dao.Recordset = Nothing
        Dim lngErr As Integer
        On Error GoTo ErrorSection
        ' A table-type recordset opened append-only, so no existing rows are loaded; it is opened
        ' again for every call and closed right after the Update.
        rstTable = dbDatabase.OpenRecordset(strTable, Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenTable, Microsoft.Office.Interop.Access.Dao.RecordsetOptionEnum.dbAppendOnly)
        With rstTable
            'add record
            .AddNew()
            With .Fields
                .Item(0).Value = varFirstKey
                ' Fields are filled by position, so the table's column order must match the key
                ' order. A third key is only written when a second key is given.
                If Not IsNothing(varSecondKey) Then
                    .Item(1).Value = varSecondKey
                    If Not IsNothing(varThirdKey) Then
                        .Item(2).Value = varThirdKey
                    End If
                End If
            End With
            .Update()

            'done
            .Close()
        End With

        Exit Sub
ErrorSection:
        ' Error 91 is skipped and execution resumes at the following statement; any other error is
        ' raised again with only its number.
        If Err.Number = 91 Then Resume Next

        lngErr = Err.Number
        ' rstTable starts as Nothing, so it is closed here only if OpenRecordset got as far as
        ' returning it.
        If Not rstTable Is Nothing Then rstTable.Close()
        Err.Raise(lngErr)
    End Sub

    Public Sub AddOrdered(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, ByRef strTable As String, ByRef intPosition As Integer, ByRef arrValues As Object, Optional ByRef varKey As Object = Nothing)
        Dim lngIndex As Short
        Dim intMin As Short
        Dim intMax As Short
        Dim intDelta As Short
        Dim strKey As String
        Dim strNumber As String
        Dim strSQL As String
        Dim boolMultiKey As Boolean
        Dim tdDef As Microsoft.Office.Interop.Access.Dao.TableDef

        tdDef = dbDatabase.TableDefs(strTable)
        ' With a key, field 0 holds the key and field 1 the row number; without one, field 0 is
        ' the row number.
        boolMultiKey = Not IsNothing(varKey)

        strKey = ""
        With tdDef
            If boolMultiKey = True Then
                strKey = .Fields(0).Name
                strNumber = .Fields(1).Name
            Else
                strNumber = .Fields(0).Name
            End If
        End With

        ' Without a dimension argument the bounds come from the first dimension; intDelta is the
        ' number of new rows, e.g. bounds 0 to 2 give 3.
        intMin = LBound(arrValues)
        intMax = UBound(arrValues)
        intDelta = intMax - intMin + 1

        'shift down
        strSQL = "UPDATE " & strTable & " SET [" & strNumber & "] = -[" & strNumber & "]"
        ' Negating every number at or above intPosition, within the key's group when a key is
        ' given, moves those rows out of the positive range before they are renumbered, so no
        ' intermediate value equals a number another row still holds.
        strSQL = strSQL & " WHERE (([" & strNumber & "] >= " & intPosition & ")"
        If boolMultiKey = True Then
            ' varKey is joined into the SQL without quotes, so it has to read as a literal on its
            ' own, such as a number.
            strSQL = strSQL & " AND ([" & strKey & "] = " & varKey & "))"
        Else
            strSQL = strSQL & ")"
        End If
        dbDatabase.Execute(strSQL)

        'shift up
        strSQL = "UPDATE " & strTable & " SET [" & strNumber & "] = -[" & strNumber & "] + " & intDelta
        ' Relies on existing numbers being positive, so that only the rows just negated match.
        strSQL = strSQL & " WHERE (([" & strNumber & "] <= -" & intPosition & ")"
        If boolMultiKey = True Then
            strSQL = strSQL & " AND ([" & strKey & "] = " & varKey & "))"
        Else
            strSQL = strSQL & ")"
        End If
        ' Example with intPosition 3 and two values: numbers 3 and 4 become -3 and -4 and then 5
        ' and 6, while 1 and 2 stay as they are, leaving 3 and 4 free.
        dbDatabase.Execute(strSQL)

        'insert values
        For lngIndex = intMin To intMax
            If boolMultiKey = True Then
                ' Each value gets number intPosition plus its offset in arrValues, e.g. index 1
                ' with intMin 0 and position 3 gives 4; key, number and value land in fields 0, 1
                ' and 2.
                Call Add(dbDatabase, strTable, varKey, lngIndex - intMin + intPosition, arrValues(lngIndex))
            Else
                ' Without a key, the number goes to field 0 and the value to field 1.
                Call Add(dbDatabase, strTable, lngIndex - intMin + intPosition, arrValues(lngIndex))
            End If
        Next
    End Sub

    Public Sub AddUniqueOrdered(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, ByRef strTable As String, ByRef intPosition As Integer, ByRef arrValues As Object, Optional ByRef varKey As Object = Nothing)
        Dim lngIndex As Short
        Dim intMin As Short
        Dim intMax As Short
        Dim intDelta As Short
        Dim strKey As String
        Dim strNumber As String
        Dim strSQL As String
        Dim boolMultiKey As Boolean
        Dim tdDef As Microsoft.Office.Interop.Access.Dao.TableDef

        tdDef = dbDatabase.TableDefs(strTable)
        boolMultiKey = Not IsNothing(varKey)

        strKey = ""
        With tdDef
            If boolMultiKey = True Then
                strKey = .Fields(0).Name
                strNumber = .Fields(1).Name
            Else
                strNumber = .Fields(0).Name
            End If
        End With

        intMin = LBound(arrValues)
        intMax = UBound(arrValues)
        intDelta = intMax - intMin + 1

        'shift down
        strSQL = "UPDATE " & strTable & " SET [" & strNumber & "] = -[" & strNumber & "]"
        strSQL = strSQL & " WHERE (([" & strNumber & "] >= " & intPosition & ")"
        ' No key condition here, so every row at or above intPosition shifts, across all key
        ' groups.
        strSQL = strSQL & ")"

        dbDatabase.Execute(strSQL)

        'shift up
        strSQL = "UPDATE " & strTable & " SET [" & strNumber & "] = -[" & strNumber & "] + " & intDelta
        strSQL = strSQL & " WHERE (([" & strNumber & "] <= -" & intPosition & ")"
        strSQL = strSQL & ")"
        dbDatabase.Execute(strSQL)

        'insert values
        For lngIndex = intMin To intMax
            If boolMultiKey = True Then
                ' The key is still written into field 0 of the new rows even though the shift
                ' above ignored it.
                Call Add(dbDatabase, strTable, varKey, lngIndex - intMin + intPosition, arrValues(lngIndex))
            Else
                Call Add(dbDatabase, strTable, lngIndex - intMin + intPosition, arrValues(lngIndex))
            End If
        Next
    End Sub
End Class
