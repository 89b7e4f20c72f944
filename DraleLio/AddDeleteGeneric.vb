' Deletes and inserts rows in Access tables through DAO, treating a table's leading columns, by
' position, as its key and order columns. Inserts go through an AddGenericTable instance, with a
' varKey of -1 meaning no key. Deletes are built as SQL DELETE statements whose WHERE clause ORs
' one term per key. A statement is split into several once it reaches the length limit, and they
' run only after all are built. The ordered variants keep an order column without gaps:
' DelOrdered_GenericTable deletes through Del_GenericTable and then shifts later positions down by
' one, and RenumberOrdered_GenericTable rewrites the column as 1, 2, 3.
Option Strict Off
Option Explicit On

Imports Microsoft.Office.Interop

Module AddDeleteGeneric

    ''' <summary>
    ''' Length in characters at which the delete builders stop adding OR terms and start a new
    ''' statement. It is checked before a term is added, so a statement can exceed it by one term.
    ''' </summary>
    Const constQueryLengthLimit As Short = 2000

    ''' <summary>
    ''' Adds one row per element of arrValues. With varKey = -1 each value goes to the first column;
    ''' otherwise varKey goes to the first column and the value to the second. One AddGenericTable
    ''' instance keeps its recordset open across the rows, since the table stays the same.
    ''' </summary>
    Public Sub Add_GenericTable(ByRef dbDatabase As Access.Dao.Database, ByRef strTable As String, ByRef arrValues As Object, ByRef varKey As Object)
        Dim intRow As Integer
        Dim intCurrentLowerBound As Integer
        Dim intCurrentUpperBound As Integer
        Dim objDBAccessServer As New AddGenericTable
        intCurrentLowerBound = LBound(arrValues)
        intCurrentUpperBound = UBound(arrValues)
        For intRow = intCurrentLowerBound To intCurrentUpperBound
            If varKey <> -1 Then
                objDBAccessServer.Add(dbDatabase, strTable, varKey, arrValues(intRow))
            Else
                objDBAccessServer.Add(dbDatabase, strTable, arrValues(intRow))
            End If
        Next intRow
        objDBAccessServer = Nothing
    End Sub

    ''' <summary>
    ''' Hands the whole array to AddGenericTable.AddOrdered, which opens a gap at intPosition and
    ''' inserts the values there. A varKey of -1 selects the form with no key column, where the
    ''' order is the first column.
    ''' </summary>
    Public Sub AddOrdered_GenericTable(ByRef dbDatabase As Access.Dao.Database, ByRef strTable As String, ByRef intPosition As Integer, ByRef arrValues As Object, ByRef varKey As Object)
        Dim objDBAccessServer As New AddGenericTable
        With objDBAccessServer
            If varKey <> -1 Then
                Call .AddOrdered(dbDatabase, strTable, intPosition, arrValues, varKey)
            Else
                Call .AddOrdered(dbDatabase, strTable, intPosition, arrValues)
            End If
        End With
        objDBAccessServer = Nothing
    End Sub

    ''' <summary>
    ''' arrKeys is either one-dimensional, with each value compared with the first column, or
    ''' two-dimensional, with one row per key and column j compared with table column j under AND.
    ''' Values are concatenated unquoted, so they must already be valid SQL literals. Example: keys
    ''' {5, 7} on a table whose first column is ID give DELETE [ID] FROM T WHERE (([ID] = 5) OR
    ''' ([ID] = 7)).
    ''' </summary>
    Public Sub Del_GenericTable(ByRef dbDatabase As Access.Dao.Database, ByRef strTable As String, ByRef arrKeys As Object)
        Dim lngFirstKeyLast As Short
        Dim strQuery() As String
        Dim blnFirstKeyChanged As Boolean
        Dim lngSecondKeyIdx As Short
        Dim lngSecondKeyPos As Short
        Dim lngFirstKeyPos As Short
        Dim lngSecondKeyCount As Short
        Dim lngFirstKeyCount As Short
        Dim lngFirstKeyIdx As Short
        Dim intCurrentStringTop As Short
        Dim i As Integer
        Dim lngSecondKeyEnd As Short
        Dim lngFirstKeyEnd As Short
        Dim strTmp As String
        Dim strSecondField As String
        Dim tdfTmp As Access.Dao.TableDef
        On Error GoTo ErrorHandler

        tdfTmp = dbDatabase.TableDefs(strTable)
        lngFirstKeyPos = LBound(arrKeys, 1)
        lngFirstKeyEnd = UBound(arrKeys, 1) 'used to iterate over the elements in arrKeys
        lngFirstKeyCount = (lngFirstKeyEnd - lngFirstKeyPos) + 1
        ' On a one-dimensional array this raises error 9. The handler then sets the key count to 1
        ' and restarts at TryAgain, so the single-column form is built.
        lngSecondKeyPos = LBound(arrKeys, 2)
        lngSecondKeyEnd = UBound(arrKeys, 2)
        lngSecondKeyCount = (lngSecondKeyEnd - lngSecondKeyPos) + 1
TryAgain:
        strTmp = tdfTmp.Fields(0).Name
        intCurrentStringTop = 0
        ' True makes a statement start at the first key. The For loop sets it False when it stops
        ' early for length; that keeps lngFirstKeyLast for the next statement and keeps the Do
        ' loop running.
        blnFirstKeyChanged = True
        Do
            ReDim Preserve strQuery(intCurrentStringTop)
            strQuery(intCurrentStringTop) = "DELETE [" & strTmp & "] FROM " & strTable
            strQuery(intCurrentStringTop) = strQuery(intCurrentStringTop) & " WHERE ("
            'filter by the first key (and, if need be, the second key)
            If blnFirstKeyChanged Then
                lngFirstKeyLast = lngFirstKeyPos
            End If
            For lngFirstKeyIdx = lngFirstKeyLast To lngFirstKeyEnd
                ' The first key of a statement gets no OR. After a cut, lngFirstKeyLast still
                ' holds the last key written, so the next statement starts by repeating it, and
                ' deleting that row again matches nothing.
                If lngFirstKeyIdx <> lngFirstKeyLast Then
                    If Len(strQuery(intCurrentStringTop)) < constQueryLengthLimit Then
                        strQuery(intCurrentStringTop) = strQuery(intCurrentStringTop) & " OR "
                        blnFirstKeyChanged = True
                    Else
                        blnFirstKeyChanged = False
                        Exit For
                    End If
                End If
                lngFirstKeyLast = lngFirstKeyIdx
                If lngSecondKeyCount > 1 Then
                    'there's a two-part where clause
                    For lngSecondKeyIdx = lngSecondKeyPos To lngSecondKeyEnd
                        If lngSecondKeyIdx <> lngSecondKeyPos Then
                            strQuery(intCurrentStringTop) = strQuery(intCurrentStringTop) & " AND "
                        Else
                            strQuery(intCurrentStringTop) = strQuery(intCurrentStringTop) & "("
                        End If
                        ' Table columns are paired with array columns by offset from the array's
                        ' lower bound, so the array must follow the table's column order.
                        strSecondField = tdfTmp.Fields(lngSecondKeyIdx - lngSecondKeyPos).Name
                        strQuery(intCurrentStringTop) = strQuery(intCurrentStringTop) & "([" & strSecondField & "] = " & arrKeys(lngFirstKeyIdx, lngSecondKeyIdx) & ")"
                    Next lngSecondKeyIdx
                    strQuery(intCurrentStringTop) = strQuery(intCurrentStringTop) & ")"
                Else
                    strQuery(intCurrentStringTop) = strQuery(intCurrentStringTop) & "([" & strTmp & "] = " & arrKeys(lngFirstKeyIdx) & ")"
                End If
            Next lngFirstKeyIdx
            strQuery(intCurrentStringTop) = strQuery(intCurrentStringTop) & ")"
            intCurrentStringTop = intCurrentStringTop + 1
        Loop Until blnFirstKeyChanged
        ' Statements run in order, and only after all are built. If one fails, those already
        ' executed stay applied and the error goes to the handler.
        For i = 0 To intCurrentStringTop - 1
            dbDatabase.Execute(strQuery(i))
        Next i
ExitProc:
        Exit Sub
ErrorHandler:
        ' Error 9 from any step restarts in the single-key form; any other error is raised again
        ' with this routine named as source.
        Select Case Err.Number
            Case 9
                lngSecondKeyCount = 1
                Resume TryAgain
        End Select
        Err.Raise(Err.Number, "DBAccessServer.Del_GenericTable")
        Resume ExitProc
    End Sub

    ''' <summary>
    ''' Builds statements the same way as the single-key form of Del_GenericTable, so arrKeys must
    ''' be one-dimensional and is matched against the first column. There is no handler, so any
    ''' failure reaches the caller directly.
    ''' </summary>
    Public Sub DelAll_GenericListTable(ByRef dbDatabase As Access.Dao.Database, ByRef strTable As String, ByRef arrKeys As Object)

        Dim i As Integer
        Dim lngFirstKeyPos As Short
        Dim lngFirstKeyEnd As Short
        Dim lngFirstKeyCount As Short
        Dim lngFirstKeyLast As Short
        Dim lngFirstKeyIdx As Short
        Dim intCurrentStringTop As Short
        Dim strTmp As String
        Dim strQuery() As String
        Dim tdfTmp As Access.Dao.TableDef
        Dim blnFirstKeyChanged As Boolean

        tdfTmp = dbDatabase.TableDefs(strTable)
        lngFirstKeyPos = LBound(arrKeys, 1)
        lngFirstKeyEnd = UBound(arrKeys, 1) 'used to iterate over the elements in arrKeys
        lngFirstKeyCount = (lngFirstKeyEnd - lngFirstKeyPos) + 1
        strTmp = tdfTmp.Fields(0).Name
        intCurrentStringTop = 0
        blnFirstKeyChanged = True
        Do
            ReDim Preserve strQuery(intCurrentStringTop)
            strQuery(intCurrentStringTop) = "DELETE [" & strTmp & "] FROM " & strTable
            strQuery(intCurrentStringTop) = strQuery(intCurrentStringTop) & " WHERE ("
            If blnFirstKeyChanged Then
                lngFirstKeyLast = lngFirstKeyPos
            End If
            For lngFirstKeyIdx = lngFirstKeyLast To lngFirstKeyEnd
                If lngFirstKeyIdx <> lngFirstKeyLast Then
                    If Len(strQuery(intCurrentStringTop)) < constQueryLengthLimit Then
                        strQuery(intCurrentStringTop) = strQuery(intCurrentStringTop) & " OR "
                        blnFirstKeyChanged = True
                    Else
                        blnFirstKeyChanged = False
                        Exit For
                    End If
                End If
                lngFirstKeyLast = lngFirstKeyIdx
                strQuery(intCurrentStringTop) = strQuery(intCurrentStringTop) & "([" & strTmp & "] = " & arrKeys(lngFirstKeyIdx) & ")"
            Next lngFirstKeyIdx
            strQuery(intCurrentStringTop) = strQuery(intCurrentStringTop) & ")"
            intCurrentStringTop = intCurrentStringTop + 1
        Loop Until blnFirstKeyChanged
        For i = 0 To intCurrentStringTop - 1
            dbDatabase.Execute(strQuery(i))
        Next i
    End Sub

    ''' <summary>
    ''' Deletes each row named in arrKeys, then lowers by one every order value at or above the
    ''' deleted one. For a one-dimensional array each value is an order in the first column. For two
    ''' dimensions, column 0 is the group key (first table column) and column 1 the order (second
    ''' table column), and the shift stays inside that group.
    ''' </summary>
    Public Sub DelOrdered_GenericTable(ByRef dbDatabase As Access.Dao.Database, ByRef strTable As String, ByRef arrKeys As Object)
        Dim lngFirstKeyIdx As Short
        Dim lngSecondKeyIdx As Short
        Dim lngFirstKeyPos As Short
        Dim intSecondKeyOffset As Short
        Dim lngFirstKeyCount As Short
        Dim lngSecondKeyEnd As Short
        Dim lngFirstKeyEnd As Short
        Dim intFirstKeyValue As Integer
        Dim strFirstFieldName As String
        Dim strSecondFieldName As String
        Dim strQueryString As String
        Dim varFirstKeyValue As Object
        Dim tdfTmp As Access.Dao.TableDef
        On Error GoTo ErrorHandler

        lngFirstKeyPos = LBound(arrKeys, 1)
        lngFirstKeyEnd = UBound(arrKeys, 1)
        lngFirstKeyCount = (lngFirstKeyEnd - lngFirstKeyPos) + 1
        ' Raises error 9 on a one-dimensional array; the handler then sets intSecondKeyOffset to 1
        ' and restarts at TryAgain.
        lngSecondKeyEnd = UBound(arrKeys, 2)
        intSecondKeyOffset = lngSecondKeyEnd + 1
TryAgain:
        strFirstFieldName = ""
        ' Works from the last entry back. With entries in ascending order, a shift never moves a
        ' row that is still waiting to be deleted. Example: deleting 2 and 4 from 1..5 removes 4
        ' (5 becomes 4), then 2 (3 and 4 become 2 and 3), leaving 1, 2, 3.
        For lngFirstKeyIdx = lngFirstKeyEnd To lngFirstKeyPos Step -1
            If intSecondKeyOffset = 1 Then
                Dim strFirstKeyIndex(0) As Object
                intFirstKeyValue = CInt(arrKeys(lngFirstKeyIdx))
                strFirstKeyIndex(0) = intFirstKeyValue
                Del_GenericTable(dbDatabase, strTable, strFirstKeyIndex)
            Else
                ' A one-row array in Del_GenericTable's two-dimensional form. Copying from index 0
                ' assumes the second dimension starts at 0.
                Dim strOrderedKeyBottom(0, intSecondKeyOffset - 1) As Object
                For lngSecondKeyIdx = 0 To lngSecondKeyEnd
                    strOrderedKeyBottom(0, lngSecondKeyIdx) = arrKeys(lngFirstKeyIdx, lngSecondKeyIdx)
                Next lngSecondKeyIdx
                varFirstKeyValue = arrKeys(lngFirstKeyIdx, 0)
                intFirstKeyValue = CInt(arrKeys(lngFirstKeyIdx, 1))
                Del_GenericTable(dbDatabase, strTable, strOrderedKeyBottom)
            End If
            tdfTmp = dbDatabase.TableDefs(strTable)
            With tdfTmp
                If intSecondKeyOffset > 1 Then
                    strFirstFieldName = .Fields(0).Name
                    strSecondFieldName = .Fields(1).Name
                Else
                    strSecondFieldName = .Fields(0).Name
                End If
            End With
            strQueryString = "UPDATE " & strTable & " SET [" & strSecondFieldName & "] = [" & strSecondFieldName & "] - 1"
            strQueryString = strQueryString & " WHERE (([" & strSecondFieldName & "] >= " & intFirstKeyValue & ")"
            If intSecondKeyOffset > 1 Then strQueryString = strQueryString & " AND ([" & strFirstFieldName & "] = " & varFirstKeyValue & ")"
            strQueryString = strQueryString & ")"
            dbDatabase.Execute(strQueryString)
        Next lngFirstKeyIdx
ExitProc:
        Exit Sub
ErrorHandler:
        Select Case Err.Number
            Case 9
                intSecondKeyOffset = 1
                Resume TryAgain
        End Select
        Err.Raise(Err.Number, "DBAccessServer.Del_GenericTable")
        Resume ExitProc
    End Sub

    ''' <summary>
    ''' Rewrites strOrder in recordset order. With strKey, numbering restarts whenever the key
    ''' differs from the previous record's, so rows of one key must be adjacent to form one
    ''' sequence. The first pass stores -1, -2, ... and the second negates them, so no intermediate
    ''' value equals an existing positive order. Example: keys A, A, B get -1, -2, -1, then 1, 2, 1.
    ''' </summary>
    Public Sub RenumberOrdered_GenericTable(ByRef dbDatabase As Access.Dao.Database, ByRef strTable As String, ByRef strOrder As String, Optional ByRef strKey As String = "")
        Dim intOldKey As Integer
        Dim blnHasKey As Boolean
        Dim lngOrder As Integer
        Dim rcdOrdered As Access.Dao.Recordset
        Dim intErrNumber As Integer
        Dim strErrDescription As String
        rcdOrdered = dbDatabase.OpenRecordset(strTable)
        On Error GoTo ErrorHandler
        'get out if no records
        If rcdOrdered.EOF Then GoTo ExitProc
        blnHasKey = strKey <> ""
        'get out if no keys in the table
        If blnHasKey AndAlso IsDBNull(rcdOrdered.Fields(strKey).Value) Then GoTo ExitProc
        lngOrder = -1
        If blnHasKey Then intOldKey = rcdOrdered.Fields(strKey).Value
        Do Until rcdOrdered.EOF
            If blnHasKey And rcdOrdered.Fields(strKey).Value <> intOldKey Then
                lngOrder = -1
                intOldKey = rcdOrdered.Fields(strKey).Value
            End If
            rcdOrdered.Edit()
            rcdOrdered.Fields(strOrder).Value = lngOrder
            lngOrder = lngOrder - 1
            rcdOrdered.Update(Access.Dao.UpdateTypeEnum.dbUpdateRegular, False)
            rcdOrdered.MoveNext()
        Loop
        rcdOrdered.MoveFirst()
        Do Until rcdOrdered.EOF
            rcdOrdered.Edit()
            rcdOrdered.Fields(strOrder).Value = -rcdOrdered.Fields(strOrder).Value
            rcdOrdered.Update(Access.Dao.UpdateTypeEnum.dbUpdateRegular, False)
            rcdOrdered.MoveNext()
        Loop
ExitProc:
        rcdOrdered.Close()
        Exit Sub
ErrorHandler:
        ' Err is copied before Resume, because Resume clears it. Resume also ends the handler, so
        ' Close can run under On Error Resume Next before the saved error is raised again.
        intErrNumber = Err.Number
        strErrDescription = Err.Description
        Resume CloseOnError
CloseOnError:
        On Error Resume Next
        rcdOrdered.Close()
        On Error GoTo 0
        Err.Raise(intErrNumber, "DBAccessServer.RenumberOrdered_GenericTable", strErrDescription)
    End Sub
End Module
