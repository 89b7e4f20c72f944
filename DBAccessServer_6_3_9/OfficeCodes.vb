' Adds or deletes allowed office codes for one user group and extended area code, with DoTask
' sending task 10 to Allow_OfficeCodes and task 11 to Restrict_OfficeCodes. Both tasks expect the
' array of codes in slot 0, the user group in slot 1 and the extended area code in slot 2. Allow
' inserts one record per code into the table TableName picks for the folder type. Restrict deletes
' the matching rows through a temporary parameterised query.
Imports System.Runtime.InteropServices
Imports DBAccessServer_6_3_9.Common
Imports Microsoft.Office.Interop.Access.Dao

<ProgId("OfficeCodes_NET.OfficeCodes")> Public Class OfficeCodes
    Public Function DoTask(ByRef dbCurrent As Database, ByRef lTaskId As Integer, _
                           ByVal lFolderType As Integer, ByRef arrTaskData As Object) As Integer
        On Error GoTo ErrorHandler

        Dim nOfficeCodeIndex As Integer
        Dim nUserGroup As Short
        Dim nExtendedAreaCode As Short
        Dim arrTemp

        Select Case lTaskId

            Case 10
                nOfficeCodeIndex = 0
                ' The code array goes through a local and is stored back into slot 0 afterwards,
                ' so whatever the ByRef parameter holds after the call reaches the caller.
                arrTemp = arrTaskData(nOfficeCodeIndex)
                nUserGroup = arrTaskData(1)
                nExtendedAreaCode = arrTaskData(2)
                Allow_OfficeCodes(dbCurrent, lFolderType, arrTemp, nUserGroup, _
                                  nExtendedAreaCode)
                arrTaskData(nOfficeCodeIndex) = arrTemp

            Case 11
                nOfficeCodeIndex = 0
                arrTemp = arrTaskData(nOfficeCodeIndex)
                nUserGroup = arrTaskData(1)
                nExtendedAreaCode = arrTaskData(2)
                Restrict_OfficeCodes(dbCurrent, lFolderType, arrTemp, nUserGroup, _
                                     nExtendedAreaCode)
                arrTaskData(nOfficeCodeIndex) = arrTemp

            Case Else
                Err.Raise(&H80040001, "DBAccessServer.OfficeCodes", _
                          "Invalid Task ID is specified!")

        End Select

        DoTask = 0

ExitHere:
        Exit Function

' Unlike the handlers in the other task classes, this one shows no message box; the caller only
' receives the error number.
ErrorHandler:
        DoTask = Err.Number
        Resume ExitHere
    End Function

    Public Sub Allow_OfficeCodes(ByRef dbCurrent As Database, ByVal lFolderType As Integer, _
                                 ByRef arrOfficeCodes As Object, ByVal nUserGroup As Short, _
                                 ByVal nExtendedAreaCode As Short)

        Dim nRecordCtr, nOfficeCodesCount As Short
        Dim rsCurrent As Recordset

        Dim sTableName As String
        sTableName = TableName(dbCurrent, lFolderType)

        ' The loop runs from 0 to UBound, so the array is read as zero-based. An empty array, with
        ' UBound -1, adds nothing.
        nOfficeCodesCount = UBound(arrOfficeCodes)
        rsCurrent = dbCurrent.OpenRecordset(sTableName)
        Try
            For nRecordCtr = 0 To nOfficeCodesCount
                With rsCurrent
                    .AddNew()
                    ' Fields are set by position, so the table's first three columns must be user
                    ' group, extended area code and office code, in that order.
                    .Fields(0).Value = nUserGroup
                    .Fields(1).Value = nExtendedAreaCode
                    .Fields(2).Value = arrOfficeCodes(nRecordCtr)
                    .Update()
                End With
            Next
        Finally
            rsCurrent.Close()
        End Try
    End Sub

    Public Sub Restrict_OfficeCodes(ByRef dbCurrent As Database, ByVal lFolderType As Integer, _
                                    ByRef arrOfficeCodes As Object, ByVal nUserGroup As Short, _
                                    ByVal nExtendedAreaCode As Short)

        Dim nCounter, nOfficeCodesCount As Short
        nOfficeCodesCount = UBound(arrOfficeCodes)
        ' An empty array would leave an empty IN list, so no query is built.
        If nOfficeCodesCount < 0 Then Exit Sub

        Dim sCurrQuery As String
        ' The group and area code are written into the text as numbers, while each office code
        ' becomes a named parameter. Three codes give
        ' IN([pOfficeCode0],[pOfficeCode1],[pOfficeCode2]).
        sCurrQuery = "DELETE FROM UserGroupAllowedOfficeCodes WHERE "
        sCurrQuery = sCurrQuery & "(((UserGroupAllowedOfficeCodes.user_group_id)=" & _
                     nUserGroup & ") AND "
        sCurrQuery = sCurrQuery & "((UserGroupAllowedOfficeCodes.extended_area_code)=" & _
                     nExtendedAreaCode & ") AND "
        sCurrQuery = sCurrQuery & "((UserGroupAllowedOfficeCodes.office_code) IN("

        For nCounter = 0 To nOfficeCodesCount
            If Not nCounter = 0 Then sCurrQuery = sCurrQuery & ","
            sCurrQuery = sCurrQuery & "[pOfficeCode" & nCounter & "]"
        Next
        sCurrQuery = sCurrQuery & ")))"

        Dim qdfCurrent As QueryDef
        ' The query is saved under a fixed name and is removed after Execute, whether or not it
        ' raised an error.
        qdfCurrent = dbCurrent.CreateQueryDef("DeleteOfficeCodes", sCurrQuery)
        Try
            ' Parameter names are rebuilt with the same counter, so each value lines up with the
            ' placeholder written above.
            For nCounter = 0 To nOfficeCodesCount
                qdfCurrent.Parameters("pOfficeCode" & nCounter).Value = arrOfficeCodes(nCounter)
            Next
            qdfCurrent.Execute()
        Finally
            dbCurrent.QueryDefs.Delete(qdfCurrent.Name)
        End Try
    End Sub

End Class
