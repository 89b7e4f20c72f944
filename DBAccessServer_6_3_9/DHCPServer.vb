' Runs DHCP server configuration tasks against a DAO Database, choosing the handler by numeric
' task id. DoTask dispatches to one private handler, and each handler reads its own layout of
' arrTaskData. Any error goes to the Err_ label, so the caller gets the error number instead of an
' exception; success returns 0. Add_DHCPOption calls the public Add once per option definition id.
' DefaultDHCPServerConfig opens the default database first, then refills six tables from it.
Imports Microsoft.Office.Interop.Access.Dao

<System.Runtime.InteropServices.ProgId("DHCPServer_NET.DHCPServer")> Public Class DHCPServer

	'
	' Perform a task
	'
    Public Function DoTask(ByRef dbCurrent As Database, ByRef lTaskId As Integer, _
	                       ByRef lFolderType As Integer, ByRef arrTaskData As Object) As Integer
		' Errors raised here or inside any handler jump to Err_, so the COM caller always gets an
		' Integer result and never an exception.
		On Error GoTo Err_

		'Select task to be performed.
		Select Case lTaskId
		    Case 58
	            Delete_IPAddressRanges(dbCurrent, lFolderType, arrTaskData)
            Case 60
	            Delete_StaticIPAddress(dbCurrent, lFolderType, arrTaskData)
            Case 62
	            Add_DHCPOption(dbCurrent, arrTaskData)
            Case 63
	            Delete_DHCPOptions(dbCurrent, lFolderType, arrTaskData)
            Case 64
	            Delete_ElderixTags(dbCurrent, lFolderType, arrTaskData)
            Case 65
	            DefaultDHCPServerConfig(dbCurrent, lFolderType, arrTaskData)
			Case Else
				' An unknown id, for example 61, raises this error; Err_ catches it, so DoTask
				' returns vbObjectError + 1.
				Err.Raise(vbObjectError + 1, "DBAccessServer.DHCPServer", "Invalid Task ID is specified!")
		End Select

		DoTask = 0

Exit_:
		Exit Function

Err_:
		Call ErrorMessageBox()
		DoTask = Err.Number
		Resume Exit_
	End Function
	Private Sub Delete_IPAddressRanges(ByRef dbDatabase As Database, ByRef lFolderType As Integer, ByRef arrTaskData As Object)
        Dim nIndex, lFirstIndex, lLastIndex As Integer
        Dim arrIpRangeIDs As Object
		
		' arrTaskData(0) is a two-dimensional array whose column 0 holds the range ids; the whole
		' array goes to the ordered delete.
		Call DelOrdered_GenericTable_with_unique_order(dbDatabase, "DHCPIPAddressRanges", arrTaskData(0))
		
		lFirstIndex = LBound(arrTaskData(0))
		lLastIndex = UBound(arrTaskData(0))
		' The array is sized from 0 to the last row index. Rows 0..2 fill slots 0..2, and with a
		' lower bound above 0 the lower slots stay empty.
		ReDim arrIpRangeIDs(lLastIndex)
		
		For nIndex = lFirstIndex To lLastIndex
			arrIpRangeIDs(nIndex) = arrTaskData(0)(nIndex, 0)
		Next nIndex
		
		Call CleanDatabase(dbDatabase, arrIpRangeIDs, 29)
	End Sub
	Private Sub Delete_StaticIPAddress(ByRef dbDatabase As Database, ByRef lFolderType As Integer, ByRef arrTaskData As Object)
		
		Call Del_GenericTable(dbDatabase, "DHCPServerStaticIPAddresses", arrTaskData)
		' The same task data given to Del_GenericTable is also passed to CleanDatabase.
		Call CleanDatabase(dbDatabase, arrTaskData, 30)
		
	End Sub
	Private Sub Delete_DHCPOptions(ByRef dbDatabase As Database, ByRef lFolderType As Integer, ByRef arrTaskData As Object)
		
		Call Del_GenericTable(dbDatabase, "DHCPServerOptions", arrTaskData)

	End Sub
	Private Sub Delete_ElderixTags(ByRef dbDatabase As Database, ByRef lFolderType As Integer, ByRef arrTaskData As Object)
		
		Call Del_GenericTable(dbDatabase, "DHCPServerElderixTags", arrTaskData)
		Call CleanDatabase(dbDatabase, arrTaskData, 32)
		
	End Sub
	Private Sub Add_DHCPOption(ByRef dbDatabase As Database, ByRef arrTaskData As Object)
		Dim nIndex As Short
		Dim DHCPOptionId As Short
        Dim optionNumber, scope As Byte
        Dim nScopeID As Integer
        Dim firstIndex, lastIndex As Integer
		
		firstIndex = LBound(arrTaskData(1))
		lastIndex = UBound(arrTaskData(1))

        ' These offsets are taken from the lower bound of arrTaskData(1), not of arrTaskData. With
        ' bound 0 they are items 2, 3 and 4, while item 1 holds the list of option definition ids.
        optionNumber = arrTaskData(firstIndex + 2)
        scope = arrTaskData(firstIndex + 3)
        nScopeID = arrTaskData(firstIndex + 4)

		' Adds one DHCPServerOptions row per id in arrTaskData(1); every row shares the same
		' option number, scope and scope id.
		For nIndex = firstIndex To lastIndex
			DHCPOptionId = arrTaskData(1)(nIndex)
			Call Add(dbDatabase, DHCPOptionId, optionNumber, scope, nScopeID)
		Next nIndex
	End Sub
	''' <summary>
	''' Opens the table, appends exactly one row, and closes the recordset in Finally, so it is
	''' released even if a field assignment or Update fails.
	''' </summary>
	Public Sub Add(ByRef dbDatabase As Database, ByRef nDHCPOptionId As Integer, ByRef optionNumber As Byte, ByRef scope As Byte, ByRef scopeID As Integer)
		Dim dao As Recordset = dbDatabase.OpenRecordset("DHCPServerOptions")
		Try
			With dao
				.AddNew()
	            .Fields("option_definition_id").Value = nDHCPOptionId
	            .Fields("option_id").Value = optionNumber
	            .Fields("option_scope").Value = scope

	            ' Scope 2 stores scopeID as a range id and scope 3 as a static address id; any
	            ' other scope leaves both columns unset.
	            If scope = 2 Then
	                .Fields("ip_address_range_id").Value = scopeID
	            ElseIf scope = 3 Then
	                .Fields("static_ip_address_id").Value = scopeID
	            End If
	            .Update()
			End With
		Finally
			dao.Close()
		End Try
	End Sub

	Private Sub DefaultDHCPServerConfig(ByRef dbDatabase As Database, ByRef lFolderType As Integer, ByRef arrTaskData As Object)
		Dim i As Integer
		Dim dao As Recordset
		Dim dao_tbl As Recordset
		Dim tables(5) As String
		tables(0) = "DHCPIPAddressRanges"
		tables(1) = "DHCPServerElderixTags"
		tables(2) = "DHCPServerOptions"
		tables(3) = "DHCPServerSettings"
		tables(4) = "DHCPServerStaticIPAddresses"
		tables(5) = "DHCPServerSubnets"
		
		' This must run before the loop, because the loop reads each table from m_dbDefault.
		OpenDefaultDatabase(dbDatabase)
		
		Dim j As Integer
		For j = LBound(tables) To UBound(tables)
			dao_tbl = dbDatabase.OpenRecordset(tables(j))
			Try
				' Every existing row in the target table is deleted before copying, so afterwards
				' the table holds only the default rows.
				Do While dao_tbl.EOF = False
					dao_tbl.Delete()
					dao_tbl.MoveNext()
				Loop
			
				dao = m_dbDefault.OpenRecordset(tables(j))
				Try
					Do While dao.EOF = False
						dao_tbl.AddNew()
						' Fields are copied by position, counted on the target table. Both tables
						' therefore need matching column order, and the default table needs at
						' least as many columns.
						For i = 0 To dao_tbl.Fields.Count - 1
							dao_tbl.Fields(i).Value = dao.Fields(i).Value
						Next 
						dao_tbl.Update()
						dao.MoveNext()
					Loop 
				Finally
					dao.Close()
				End Try
			Finally
				dao_tbl.Close()
			End Try
		Next 
	End Sub
End Class
