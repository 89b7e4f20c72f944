' Provides generic add, delete and renumber routines over DAO tables. The add routines read a key
' argument in which -1 means "no key". They hand each value, or the whole value array, to an
' AddGenericTable instance. The delete routines turn an array of key values into one or more
' DELETE statements, each ORing one condition per array row, and start a new statement once the
' text reaches a length limit. The ordered deletes call Del_GenericTable one row at a time from
' the end of the array, and after each deletion they lower the order value of the rows at or above
' the removed position. RenumberOrdered_GenericTable rewrites an order column as 1, 2, 3 within
' each run of equal key values.
Imports Microsoft.Office.Interop.Access

Module AddDeleteGeneric

''' <summary>
''' Length threshold for a generated DELETE statement. It is checked before each further row's
''' condition is joined, so a statement can exceed it by one condition plus the closing parenthesis;
''' the remaining rows go into the next statement.
''' </summary>
Private Const constQueryLengthLimit As Short = 2000

''' <summary>
''' Formats a key value as a SQL literal. Numeric input is written through Decimal with the
''' invariant culture so the decimal separator is a dot in any locale, e.g. 3.5 stays 3.5. Any other
''' value is wrapped in single quotes with inner quotes doubled, e.g. it's becomes 'it''s'.
''' </summary>
Private Function KeyLiteral(ByVal varValue As Object) As String
   If IsNumeric(varValue) Then
      Return CDec(varValue).ToString(System.Globalization.CultureInfo.InvariantCulture)
   End If
   Return "'" & Replace(CStr(varValue), "'", "''") & "'"
End Function


  ' ========================================================================
  ' Function      : Add_GenericTable(ByRef dbDatabase As DAO.Database,
  '                   ByRef strTable As String, ByRef arrValues As Variant,
  '                   ByRef varKey As Variant)
  ' Date          : 23.07.1999
  ' Purpose       : Add Record to a Table
  ' Entry         : - dbDatabase
  '                 - strTable
  '                 - arrValues
  ' Returns       : -
  ' ========================================================================
Public Sub Add_GenericTable(ByRef dbDatabase As Dao.Database, ByRef strTable As String, _
                            ByRef arrValues As Object, ByRef varKey As Object)

   Dim h As Integer
   Dim intLBoundFields As Integer
   Dim intUBoundFields As Integer
   Dim clsAddGenericTable As New AddGenericTable

   ' Only the first dimension of arrValues is walked, giving one Add call per element.
   intLBoundFields = LBound(arrValues, 1)
   intUBoundFields = UBound(arrValues, 1)

   ' varKey must convert to an Integer. -1 marks a call without a key: each element goes in the
   ' third argument and both later arguments are Nothing. Any other key goes in the third argument
   ' with the element in the fourth, so every call carries the same key.
   Select Case CInt(varKey)

   Case -1

      For h = intLBoundFields To intUBoundFields
         clsAddGenericTable.Add(dbDatabase, strTable, arrValues(h), Nothing, Nothing)
      Next

   Case Else

      For h = intLBoundFields To intUBoundFields
         clsAddGenericTable.Add(dbDatabase, strTable, varKey, arrValues(h), Nothing)
      Next

   End Select

   clsAddGenericTable = Nothing
   
End Sub


  ' ========================================================================
  ' Function      : AddOrdered_GenericTable(ByRef dbDatabase As DAO.Database,
  '                   ByRef strTable As String, ByRef intPosition As Integer,
  '                   ByRef arrValues As Variant, ByRef varKey As Long)
  ' Date          : 23.07.1999
  ' Purpose       : Add Record to a Table
  ' Entry         : - dbDatabase
  '                 - strTable
  '                 - intPosition
  '                 - arrValues
  ' Returns       : -
  ' ========================================================================
Public Sub AddOrdered_GenericTable(ByRef dbDatabase As Dao.Database, _
                          ByRef strTable As String, ByRef intPosition As Integer, _
                          ByRef arrValues As Object, ByRef varKey As Object)

  Dim clsAddGenericTable As New AddGenericTable

  ' As in Add_GenericTable, -1 is forwarded as Nothing and any other key is passed on unchanged;
  ' the whole value array and the position go to AddOrdered in a single call.
  Select Case CInt(varKey)

    Case -1

      clsAddGenericTable.AddOrdered(dbDatabase, strTable, intPosition, arrValues, Nothing)

    Case Else

      clsAddGenericTable.AddOrdered(dbDatabase, strTable, intPosition, arrValues, varKey)

  End Select

  clsAddGenericTable = Nothing

End Sub

  ' ========================================================================
  ' Function      : AddOrdered_GenericTable_with_unique_order(ByRef dbDatabase As DAO.Database,
  '                   ByRef strTable As String, ByRef intPosition As Integer,
  '                   ByRef arrValues As Variant, ByRef varKey As Long)
  ' Date          : 23.07.1999
  ' Purpose       : Add Record to a Table
  ' Entry         : - dbDatabase
  '                 - strTable
  '                 - intPosition
  '                 - arrValues
  ' Returns       : -
  ' ========================================================================
Public Sub AddOrdered_GenericTable_with_unique_order(ByRef dbDatabase As Dao.Database, _
                          ByRef strTable As String, ByRef intPosition As Integer, _
                          ByRef arrValues As Object, ByRef varKey As Object)

  Dim clsAddGenericTable As New AddGenericTable

  ' Same key handling as AddOrdered_GenericTable, but the call goes to AddUniqueOrdered.
  Select Case CInt(varKey)

    Case -1

      clsAddGenericTable.AddUniqueOrdered(dbDatabase, strTable, intPosition, arrValues, Nothing)

    Case Else

      clsAddGenericTable.AddUniqueOrdered(dbDatabase, strTable, intPosition, arrValues, varKey)

  End Select

  clsAddGenericTable = Nothing

End Sub


''' <summary>
''' Deletes the rows whose key fields match each row of arrKeys. A one-dimensional array is matched
''' against the table's first field. In a two-dimensional array, each row's columns are matched
''' against the table's leading fields in field order and ANDed together. Values pass through Int,
''' so they must be numeric and are rounded down, e.g. 4.7 gives 4. Example: keys {5, 7} on table T
''' with first field ID build DELETE [ID] FROM T WHERE (([ID] = 5) OR ([ID] = 7)).
''' </summary>
Public Sub Del_GenericTable(ByRef dbDatabase As Dao.Database, ByRef strTable As String, _
                            ByRef arrKeys As Object)
' ------------------------------------------------------------------------
' Function      : Del_GenericTable~(ByRef dbDatabase As DAO.Database,
'                   ByRef strTable As String, ByVal varKey As Variant)
' Date          : 06.07.1997
' Purpose       : Delete record to a table
' Entry         : - dbDatabase
'                 - strTable
'                 - varKey
' Returns       : -
' ------------------------------------------------------------------------

   On Error GoTo L_AddGenericTable_Err

   Dim h As Short, i As Short, k As Short
   Dim q As Short, l As Short, m As Short
   Dim intFieldCount As Short
   Dim strElement() As String
   Dim varElement As Object
   Dim intStart As Short
   Dim lngPosition As Short
   Dim strColumnName As String
   Dim blnTest As Boolean
   Dim strFieldName As String
   Dim dbTableDef As Dao.TableDef
   Dim lngString As Short

   dbTableDef = dbDatabase.TableDefs(strTable)

   ' get selected tablefields
   q = LBound(arrKeys, 1)
   l = UBound(arrKeys, 1)
   intFieldCount = l - q + 1
   ' For a one-dimensional array, asking for the second dimension raises error 9. The handler then
   ' sets lngPosition to 1 and resumes at L_Start, so the one-column branch is used.
   m = LBound(arrKeys, 2)
   k = UBound(arrKeys, 2)
   lngPosition = k - m + 1

L_Start:

   strFieldName = dbTableDef.Fields.Item(0).Name

   ' start prozess
   lngString = 0
   blnTest = True

   ' Each pass builds one statement. blnTest ends True once a statement has taken every remaining
   ' row, and False when the length limit cut it short, which starts another pass.
   Do ' while length ok
      ReDim Preserve strElement(lngString)
      strElement(lngString) = "DELETE [" & strFieldName & _
                  "] FROM " & strTable
      strElement(lngString) = strElement(lngString) & " WHERE ("

      ' intStart returns to the first row only on the first pass. After a cut it still holds the
      ' last row written, so that row also opens the next statement and appears in two statements.
      If blnTest = True Then
         intStart = q
      End If

      For h = intStart To l
         ' is first entry?
         If h <> intStart Then
            ' The length is checked only between rows, so the first row of a statement is always
            ' written.
            If Len(CStr(strElement(lngString))) < constQueryLengthLimit Then
               strElement(lngString) = strElement(lngString) & " OR "
               blnTest = True
            Else
               blnTest = False
               Exit For '<<---
            End If
         End If
         ' remember position
         intStart = h
         ' Column i is matched against table field i - m, so the array's columns must follow the
         ' table's field order, e.g. row (3, 8) gives (([A] = 3) AND ([B] = 8)) when the first
         ' fields are A and B.
         If lngPosition > 1 Then
            For i = m To k
               ' build condition
               If i <> m Then
                  strElement(lngString) = strElement(lngString) & _
                        " AND "
               Else
                  strElement(lngString) = strElement(lngString) & _
                        "("
               End If
               strColumnName = dbTableDef.Fields.Item(i - m).Name
               strElement(lngString) = strElement(lngString) & _
                     "([" & strColumnName & "] = " & _
                     Int(arrKeys(h, i)) & ")"
            Next i
            strElement(lngString) = strElement(lngString) & ")"
         Else
            strElement(lngString) = strElement(lngString) & _
                  "([" & strFieldName & "] = " & _
                     Int(arrKeys(h)) & ")"
         End If
      Next h
      ' Closes the WHERE parenthesis; lngString then counts the finished statements.
      strElement(lngString) = strElement(lngString) & ")"
      lngString = lngString + 1
   Loop Until blnTest

   ' execute all queries
   For varElement = 0 To lngString - 1
      ' Statements run in build order. If one fails, the earlier ones have already run and the
      ' error goes to the handler.
      dbDatabase.Execute(CStr(strElement(varElement)))
   Next varElement

L_AddGenericTable_Exit:
   Exit Sub

L_AddGenericTable_Err:
   ' Error 9 switches to the one-column form and rebuilds all statements from the start; any other
   ' error is raised again with a source label.
   Select Case Err.Number
      Case 9
         lngPosition = 1
         Resume L_Start
      Case Else
         Err.Raise(Err.Number, "DBAccessServer." & "Del_GenericTable")
         Resume L_AddGenericTable_Exit
   End Select
End Sub

''' <summary>
''' Same chunked delete as Del_GenericTable, with two differences. In the one-column case the key is
''' matched against the table's second field, which also appears in the DELETE head. Values go
''' through KeyLiteral, so text keys are quoted rather than passed through Int. Multi-column rows
''' are still matched from the first field onward.
''' </summary>
Public Sub Del_GenericTableBySecondKey(ByRef dbDatabase As Dao.Database, ByRef strTable As String, _
                            ByRef arrKeys As Object)
' ------------------------------------------------------------------------
' Function      : Del_GenericTableBySecondKey~(ByRef dbDatabase As DAO.Database,
'                   ByRef strTable As String, ByVal varKey As Variant)
' Date          : 06.07.1997
' Purpose       : Delete record to a table
' Entry         : - dbDatabase
'                 - strTable
'                 - varKey
' Returns       : -
' ------------------------------------------------------------------------

   On Error GoTo L_AddGenericTable_Err

   Dim h As Short, i As Short, k As Short
   Dim q As Short, l As Short, m As Short
   Dim intFieldCount As Short
   Dim strElement() As String
   Dim varElement As Object
   Dim intStart As Short
   Dim lngPosition As Short
   Dim strColumnName As String
   Dim blnTest As Boolean
   Dim strFieldName As String
   Dim dbTableDef As Dao.TableDef
   Dim lngString As Short

   dbTableDef = dbDatabase.TableDefs(strTable)

   ' get selected tablefields
   q = LBound(arrKeys, 1)
   l = UBound(arrKeys, 1)
   intFieldCount = l - q + 1
   m = LBound(arrKeys, 2)
   k = UBound(arrKeys, 2)
   lngPosition = k - m + 1

L_Start:

   ' Index 1 requires the table to have at least two fields.
   strFieldName = dbTableDef.Fields.Item(1).Name

   ' start prozess
   lngString = 0
   blnTest = True

   Do ' while length ok
      ReDim Preserve strElement(lngString)
      strElement(lngString) = "DELETE [" & strFieldName & _
                  "] FROM " & strTable
      strElement(lngString) = strElement(lngString) & " WHERE ("

      If blnTest = True Then
         intStart = q
      End If

      For h = intStart To l
         ' is first entry?
         If h <> intStart Then
            If Len(CStr(strElement(lngString))) < constQueryLengthLimit Then
               strElement(lngString) = strElement(lngString) & " OR "
               blnTest = True
            Else
               blnTest = False
               Exit For '<<---
            End If
         End If
         ' remember position
         intStart = h
         If lngPosition > 1 Then
            For i = m To k
               ' build condition
               If i <> m Then
                  strElement(lngString) = strElement(lngString) & _
                        " AND "
               Else
                  strElement(lngString) = strElement(lngString) & _
                        "("
               End If
               strColumnName = dbTableDef.Fields.Item(i - m).Name
               ' A row ('x', 2) yields (([A] = 'x') AND ([B] = 2)).
               strElement(lngString) = strElement(lngString) & _
                     "([" & strColumnName & "] = " & _
                     KeyLiteral(arrKeys(h, i)) & ")"
            Next i
            strElement(lngString) = strElement(lngString) & ")"
         Else
            strElement(lngString) = strElement(lngString) & _
                  "([" & strFieldName & "] = " & _
                     KeyLiteral(arrKeys(h)) & ")"
         End If
      Next h
      strElement(lngString) = strElement(lngString) & ")"
      lngString = lngString + 1
   Loop Until blnTest

   ' execute all queries
   For varElement = 0 To lngString - 1
      dbDatabase.Execute(CStr(strElement(varElement)))
   Next varElement

L_AddGenericTable_Exit:
   Exit Sub

L_AddGenericTable_Err:
   Select Case Err.Number
      Case 9
         lngPosition = 1
         Resume L_Start
      Case Else
         Err.Raise(Err.Number, "DBAccessServer." & "Del_GenericTableBySecondKey")
         Resume L_AddGenericTable_Exit
   End Select
End Sub

''' <summary>
''' Deletes the rows whose first field equals any element of a one-dimensional arrKeys. It uses the
''' same length-limited statements as Del_GenericTable, with KeyLiteral values. There is no error
''' handler, so any failure reaches the caller, including ones after earlier statements have run.
''' </summary>
Public Sub DelAll_GenericListTable(ByRef dbDatabase As Dao.Database, ByRef strTable As String, _
                            ByRef arrKeys As Object)
' ------------------------------------------------------------------------
' Function      : DelAll_GenericListTable~(ByRef dbDatabase As DAO.Database,
'                   ByRef strTable As String, ByVal varKey As Variant)
' Date          : 06.07.1997
' Purpose       : Delete record to a table
' Entry         : - dbDatabase
'                 - strTable
'                 - varKey
' Returns       : -
' ------------------------------------------------------------------------


   Dim p As Short, h As Short, l As Short
   Dim intFieldCount As Short
   Dim strElement() As String
   Dim varElement As Object
   Dim intStart As Short
   Dim blnTest As Boolean
   Dim strFieldName As String
   Dim dbTableDef As Dao.TableDef
   Dim lngString As Short

   dbTableDef = dbDatabase.TableDefs(strTable)

   ' get selected tablefields


   p = LBound(arrKeys, 1)
   ' Only the first dimension is read; there is no fallback for a two-dimensional array.
   l = UBound(arrKeys, 1)
   intFieldCount = l - p + 1

   strFieldName = dbTableDef.Fields.Item(0).Name

   ' start prozess
   lngString = 0
   blnTest = True

   Do ' while length ok
      ReDim Preserve strElement(lngString)
      strElement(lngString) = "DELETE [" & strFieldName & _
                  "] FROM " & strTable
      strElement(lngString) = strElement(lngString) & " WHERE ("

      If blnTest Then
         intStart = p
      End If

      For h = intStart To l
         ' is first entry?
         If h <> intStart Then
            If Len(CStr(strElement(lngString))) < constQueryLengthLimit Then
               strElement(lngString) = strElement(lngString) & " OR "
               blnTest = True
            Else
               blnTest = False
               Exit For '<<---
            End If
         End If
         ' remember position
         intStart = h
         ' build condition
         strElement(lngString) = strElement(lngString) & _
               "([" & strFieldName & "] = " & KeyLiteral(arrKeys(h)) & ")"
      Next h
      strElement(lngString) = strElement(lngString) & ")"
      lngString = lngString + 1
   Loop Until blnTest

   ' execute all queries
   For varElement = 0 To lngString - 1
      dbDatabase.Execute(CStr(strElement(varElement)))
   Next varElement

End Sub

''' <summary>
''' Deletes entries from an ordered list and closes each gap. For each key row it deletes through
''' Del_GenericTable, then subtracts 1 from the order field of every row in the same group whose
''' order is at or above the deleted position.
''' </summary>
Public Sub DelOrdered_GenericTable(ByRef dbDatabase As Dao.Database, ByRef strTable As String, _
                            ByRef arrKeys As Object)
' ------------------------------------------------------------------------
' Function      : DelOrdered_GenericTable~(ByRef dbDatabase As DAO.Database,
'                   ByRef strTable As String, ByVal varKey As Variant)
' Date          : 06.07.1997
' Purpose       : Delete record to a table
' Entry         : - dbDatabase
'                 - strTable
'                 - varKey
' Returns       : -
' ------------------------------------------------------------------------

   On Error GoTo L_AddGenericTable_Err

   Dim intRow As Short
   Dim intColumn As Short
   Dim intStart As Short
   Dim intEnd As Short
   Dim intSpan As Short
   Dim str1stField As String
   Dim str2ndField As String
   Dim varKey1st As Integer
   Dim varKey2nd As Integer
   Dim strSql As String
   Dim dbTableDef As Dao.TableDef
   Dim intDimension As Short

   intStart = LBound(arrKeys, 1)
   intEnd = UBound(arrKeys, 1)
   intSpan = intEnd - intStart + 1
   ' The column count assumes the second dimension starts at 0. For a one-dimensional array this
   ' line raises error 9, and the handler sets intDimension to 1 and restarts.
   intDimension = UBound(arrKeys, 2) + 1

L_Start:

   ' Rows are processed from last to first. When keys are listed in ascending position, each shift
   ' touches only rows above the current deletion. Example: removing 2 and 4 from 1..5 deletes 4
   ' (5 becomes 4), then deletes 2 (3 and 4 become 2 and 3), leaving 1, 2, 3.
   For intRow = intEnd To intStart Step -1
      str1stField = ""
      Select Case intDimension
         Case 1
            Dim intKeyArr(0) As Integer
            ' In the one-dimensional case the key is itself the position, held in the table's
            ' first field.
            varKey2nd = Int(arrKeys(intRow))
            intKeyArr(0) = varKey2nd
            Del_GenericTable(dbDatabase, strTable, intKeyArr)
         Case Else
            Dim intKeyArr(,) As Integer
            ' Copies the row into a 1×n array so Del_GenericTable takes its two-dimensional path.
            ' Column 0 is read as the group and column 1 as the position used for the shift.
            ReDim intKeyArr(0, intDimension - 1)
            For intColumn = 0 To intDimension - 1
               intKeyArr(0, intColumn) = Int(arrKeys(intRow, intColumn)) '<< row!!
            Next intColumn
            varKey1st = Int(arrKeys(intRow, 0))
            varKey2nd = Int(arrKeys(intRow, 1))
            Del_GenericTable(dbDatabase, strTable, intKeyArr)
      End Select

      ' update table, soll einen eintrag weiter nach oben verschoben werden
      ' -------------------------------------------------------------------
      dbTableDef = dbDatabase.TableDefs(strTable)
      ' With two or more columns the order field is the second field, grouped by the first;
      ' otherwise the order field is the first field.
      If intDimension > 1 Then
         str1stField = dbTableDef.Fields.Item(0).Name
         str2ndField = dbTableDef.Fields.Item(1).Name
      Else
         str2ndField = dbTableDef.Fields.Item(0).Name
      End If
      strSql = "UPDATE " & strTable & " SET [" & str2ndField & "] = [" & str2ndField & "] - 1"

      ' update path
      '------------

      strSql = strSql & " WHERE (([" & str2ndField & "] >= " & _
                  varKey2nd & ")"
      ' Limits the shift to rows sharing the deleted row's first-field value.
      If intDimension > 1 Then strSql = strSql & " AND ([" & str1stField & "] = " & _
         varKey1st & ")"
      ' update path
      '------------
      strSql = strSql & ")"
      ' execute sql
      dbDatabase.Execute(strSql)

   Next intRow

L_AddGenericTable_Exit:
   Exit Sub

L_AddGenericTable_Err:
   ' Error 9 forces the one-column form and reruns the whole loop; any other error is raised again
   ' with a source label.
   Select Case Err.Number
      Case 9
         intDimension = 1
         Resume L_Start
      Case Else
         Err.Raise(Err.Number, "DBAccessServer." & "Del_GenericTable")
         Resume L_AddGenericTable_Exit
   End Select
End Sub


''' <summary>
''' Same as DelOrdered_GenericTable, except that the shift is not limited to the first-field group:
''' every row in the table whose order value is at or above the deleted one moves down by 1.
''' </summary>
Public Sub DelOrdered_GenericTable_with_unique_order(ByRef dbDatabase As Dao.Database, ByRef strTable As String, _
                            ByRef arrKeys As Object)
' ------------------------------------------------------------------------
' Function      : DelOrdered_GenericTable_with_unique_order~(ByRef dbDatabase As DAO.Database,
'                   ByRef strTable As String, ByVal varKey As Variant)
' Date          : 06.07.1997
' Purpose       : Delete record to a table
' Entry         : - dbDatabase
'                 - strTable
'                 - varKey
' Returns       : -
' ------------------------------------------------------------------------

   On Error GoTo L_AddGenericTable_Err

   Dim intRow As Short
   Dim intColumn As Short
   Dim intStart As Short
   Dim intEnd As Short
   Dim intSpan As Short
   Dim str1stField As String
   Dim str2ndField As String
   Dim varKey1st As Integer
   Dim varKey2nd As Integer
   Dim strSql As String
   Dim dbTableDef As Dao.TableDef
   Dim intDimension As Short

   intStart = LBound(arrKeys, 1)
   intEnd = UBound(arrKeys, 1)
   intSpan = intEnd - intStart + 1
   intDimension = UBound(arrKeys, 2) + 1

L_Start:

   For intRow = intEnd To intStart Step -1
      str1stField = ""
      Select Case intDimension
         Case 1
            Dim intKeyArr(0) As Integer
            varKey2nd = Int(arrKeys(intRow))
            intKeyArr(0) = varKey2nd
            Del_GenericTable(dbDatabase, strTable, intKeyArr)
         Case Else
            Dim intKeyArr(,) As Integer
            ReDim intKeyArr(0, intDimension - 1)
            For intColumn = 0 To intDimension - 1
               intKeyArr(0, intColumn) = Int(arrKeys(intRow, intColumn)) '<< row!!
            Next intColumn
            varKey1st = Int(arrKeys(intRow, 0))
            varKey2nd = Int(arrKeys(intRow, 1))
            Del_GenericTable(dbDatabase, strTable, intKeyArr)
      End Select

      ' update table, soll einen eintrag weiter nach oben verschoben werden
      ' -------------------------------------------------------------------
      dbTableDef = dbDatabase.TableDefs(strTable)
      If intDimension > 1 Then
         str1stField = dbTableDef.Fields.Item(0).Name
         str2ndField = dbTableDef.Fields.Item(1).Name
      Else
         str2ndField = dbTableDef.Fields.Item(0).Name
      End If
      ' Only the order field appears in the WHERE clause below, so order values are treated as one
      ' sequence across the whole table.
      strSql = "UPDATE " & strTable & " SET [" & str2ndField & "] = [" & str2ndField & "] - 1"

      ' update path
      '------------

      strSql = strSql & " WHERE (([" & str2ndField & "] >= " & _
                  varKey2nd & ")"
      ' update path
      '------------
      strSql = strSql & ")"
      ' execute sql
      dbDatabase.Execute(strSql)

   Next intRow

L_AddGenericTable_Exit:
   Exit Sub

L_AddGenericTable_Err:
   ' Same recovery as DelOrdered_GenericTable, with this routine's name as the error source.
   Select Case Err.Number
      Case 9
         intDimension = 1
         Resume L_Start
      Case Else
         Err.Raise(Err.Number, "DBAccessServer." & "DelOrdered_GenericTable_with_unique_order")
         Resume L_AddGenericTable_Exit
   End Select
End Sub


''' <summary>
''' Rewrites strOrder as 1, 2, 3, … in recordset order, starting again at 1 whenever strKey's value
''' differs from the previous record's. Example: keys A, A, B get -1, -2, -1 in the first pass and
''' 1, 2, 1 after negation.
''' </summary>
Public Sub RenumberOrdered_GenericTable(ByRef dbDatabase As Dao.Database, ByRef strTable As String, _
                  ByRef strOrder As String, Optional ByRef strKey As String = "")
' ------------------------------------------------------------------------
' Function      : RenumberOrdered_GenericTable(ByRef dbDatabase As DAO.Database, ByRef strTable As String, _
'                                  ByRef strOrder As String, ByRef strKey As String)
' Date          : 06.07.1997
' Purpose       : Renumber the order field of a table
' Entry         : - dbDatabase
'                 - strTable
'                 - strOrder
'                 - strKey
' Returns       : -
' ------------------------------------------------------------------------
   Dim rsRecordset As Dao.Recordset
   Dim lngOrder As Integer
   Dim varKey As Integer
   Dim blnKey As Boolean

   ' No sort is requested, so the numbering follows the order in which the recordset returns its
   ' rows.
   rsRecordset = dbDatabase.OpenRecordset(strTable)

   Try
      If Not rsRecordset.EOF Then
         blnKey = Not String.IsNullOrEmpty(strKey)
         ' If a key field is named and the first record's key is Null, no record is changed; an
         ' empty table is also left untouched.
         If Not blnKey OrElse Not IsDBNull(rsRecordset.Fields.Item(strKey).Value) Then
         lngOrder = -1
         If blnKey Then
            varKey = rsRecordset.Fields.Item(strKey).Value
         End If
         Do Until rsRecordset.EOF
            ' Groups are runs of consecutive records, so a key that reappears after a different
            ' one starts again at -1.
            If blnKey AndAlso rsRecordset.Fields.Item(strKey).Value <> varKey Then
               lngOrder = -1
               varKey = rsRecordset.Fields.Item(strKey).Value
            End If
            rsRecordset.Edit()
            ' Negative interim values never equal a positive order value still held by a record
            ' not yet visited.
            rsRecordset.Fields.Item(strOrder).Value = lngOrder
            lngOrder = lngOrder - 1
            rsRecordset.Update(Dao.UpdateTypeEnum.dbUpdateRegular, False)
            rsRecordset.MoveNext()
         Loop
         rsRecordset.MoveFirst()
         ' ----------------------
         ' revert all order values
         ' ----------------------
         Do Until rsRecordset.EOF
            rsRecordset.Edit()
            ' The second pass negates every value, turning -1, -2, … into 1, 2, ….
            rsRecordset.Fields.Item(strOrder).Value = -rsRecordset.Fields.Item(strOrder).Value
            rsRecordset.Update(Dao.UpdateTypeEnum.dbUpdateRegular, False)
            rsRecordset.MoveNext()
         Loop
         End If
      End If

   Finally
      ' Finally closes the recordset even when an edit or update fails.
      rsRecordset.Close()
   End Try
End Sub

End Module
