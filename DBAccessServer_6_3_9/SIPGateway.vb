<System.Runtime.InteropServices.ProgId("SIPGateway_NET.SIPGateway")> Public Class SIPGateway

    '*****************************************************************
    ' Name: DoTask
    ' Inputs:
    '       [in] dbCurrent
    '       [in] lTaskId
    '       [in] lFolderType
    '       [in/out] arrTaskData
    ' Returns:  Error Code (0 if success)
    ' Calls: Various Subroutines
    ' Date: Nov 10, 1999
    ' Comments:This routine will call upon the various add and delete routines
    ' to perform the desired task.
    '*****************************************************************
    Public Function DoTask(ByRef dbCurrent As Microsoft.Office.Interop.Access.Dao.Database, ByRef lTaskId As Integer, ByRef lFolderType As Integer, ByRef arrTaskData As Object) As Integer
        ' Errors from the add or delete routine are shown, and Err.Number is returned; 0 means
        ' success.
        On Error GoTo DoTaskError

        Select Case lTaskId
            Case 28
                Add_SIPGateways(dbCurrent, lFolderType, arrTaskData)
            Case 29
                Delete_SIPGateways(dbCurrent, lFolderType, arrTaskData)
            Case Else
                ' Only tasks 28 (add) and 29 (delete) are accepted. Any other id returns
                ' vbObjectError + 1.
                Err.Raise(vbObjectError + 1, "DBAccessServer.BriPort", "Invalid Task ID is specified!")
        End Select

        DoTask = 0

DoTaskResume:
        Exit Function

DoTaskError:
        ErrorMessageBox()
        ' Taken before Resume, which would reset Err.Number to 0.
        DoTask = Err.Number

        Resume DoTaskResume

    End Function

    '*****************************************************************
    ' Name: Add_SIPGateways
    ' Inputs:
    '       [in] dbDatabase
    '       [in, out] arrTaskData
    ' Returns:  Nothing
    ' Calls: AddGenericTable
    ' Date: Nov 10, 1999
    ' 
    '*****************************************************************
    Private Sub Add_SIPGateways(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, ByRef lFolderType As Integer, ByRef arrTaskData As Object)
        Dim lFirstFldLoop, lFirstFldLBound, lFirstFldUBound As Short
        Dim addGeneric As DBAccessServer_6_3_9.AddGenericTable
        ' Declared Integer to match the device id type used by other classes.
        Dim lDeviceID As Integer
        addGeneric = New DBAccessServer_6_3_9.AddGenericTable()

        ' arrTaskData(0) must be a one-dimensional array of existing device ids. Only SIPGateways
        ' rows are added here; no Devices row is created.
        lFirstFldLBound = LBound(arrTaskData(0), 1)
        lFirstFldUBound = UBound(arrTaskData(0), 1)
        'First loop through the data
        For lFirstFldLoop = lFirstFldLBound To lFirstFldUBound
            lDeviceID = arrTaskData(0)(lFirstFldLoop)

            addGeneric.Add(dbDatabase, "SIPGateways", lDeviceID, Nothing, Nothing)
        Next lFirstFldLoop
        addGeneric = Nothing
    End Sub

    '*****************************************************************
    ' Name: Delete_SIPGAteways
    ' Inputs:
    '       [in] dbDatabase
    '       [in, out] arrTaskData
    ' Returns:  Nothing
    ' Calls: Del_GenericTable
    ' Date: Nov 10, 1999
    ' 
    '*****************************************************************
    Private Sub Delete_SIPGateways(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, ByRef lFolderType As Integer, ByRef arrTaskData As Object)
        ' Delete passes arrTaskData itself, not arrTaskData(0) as Add does, so callers shape the
        ' data differently for the two tasks.
        Call Del_GenericTable(dbDatabase, "SIPGateways", arrTaskData)

        ' Runs only after the SIPGateways rows are removed.
        Call CleanDatabase(dbDatabase, arrTaskData, 23)
    End Sub
End Class
'end of file SIPGateway
