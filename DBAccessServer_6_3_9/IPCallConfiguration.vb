' Runs IP call configuration tasks on a DAO database. DoTask picks adding or deleting by task ID
' and returns the error number. Adding reads the product code from VersionDatabase once. It then
' creates one IPCallConfigurations row per device ID, and for version 1 or 5 it sets that row's
' DTMF level and encodings with an SQL UPDATE. Deleting removes the rows through the generic
' delete helper and then cleans the database with the same task data.
Imports System.Runtime.InteropServices
<ProgId("IPCallConfiguration_NET.IPCallConfiguration")> Public Class IPCallConfiguration
	Function DoTask(ByRef dbCurrent As Microsoft.Office.Interop.Access.Dao.Database, ByRef lTaskId As Integer, _
					ByRef lFolderType As Integer, ByRef arrTaskData As Object) As Integer

		On Error GoTo ErrorHandler
			Select Case lTaskId
				Case DBAccessServer_6_3_9.DefinesIpcc.DBIPCC_ADD_IPCC
					Call Add_IPCallConfigurations(dbCurrent, lFolderType, arrTaskData)
				Case DBAccessServer_6_3_9.DefinesIpcc.DBIPCC_DEL_IPCC
					Call Delete_IPCallConfigurations(dbCurrent, lFolderType, arrTaskData)
				Case Else
					Err.Raise(vbObjectError + 51, "DBAccessServer.BriPort", "Invalid Task ID is specified!")
			End Select

' Success falls through to here with Err.Number at zero, so no message shows and DoTask returns 0.
' An unknown task ID raises vbObjectError + 51, which lands here and is returned.
ErrorHandler:
		If Err.Number <> 0 Then
			Call ErrorMessageBox()
		End If
		DoTask = Err.Number

	End Function
	Private Sub Add_IPCallConfigurations(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, _
										 ByRef lFolderType As Integer, ByRef arrTaskData As Object)
		Dim i As Short
		Dim product As Short
		Dim versionNumber As Short
		Dim iStartPos As Short
		Dim iStoppPos As Short
		Dim lDeviceID As Integer
		Dim sqlstring As String

		Dim cfgpcma_table As New AddGenericTable

		With dbDatabase.OpenRecordset("VersionDatabase")
			product = .Fields("product").Value
			.Close()
		End With

		' Only the low four bits count: a product of &H25 gives 5 and triggers the UPDATE below,
		' while &H23 gives 3 and skips it.
		versionNumber = product And &HF

		' arrTaskData(0) holds the device IDs; each must fit an Integer, or the assignment raises an
		' overflow error.
		iStartPos = LBound(arrTaskData(0))
		iStoppPos = UBound(arrTaskData(0))

		For i = iStartPos To iStoppPos

			lDeviceID = arrTaskData(0)(i)

			With cfgpcma_table
				Call .Add(dbDatabase, "IPCallConfigurations", lDeviceID, Nothing, Nothing)

				If versionNumber = 1 Or versionNumber = 5 Then
					sqlstring = "UPDATE IPCallConfigurations SET IPCallConfigurations.transmit_dtmf_level = 2, IPCallConfigurations.dtmf_encoding_setting = 1, IPCallConfigurations.speech_encoding_setting = 1 "
					sqlstring = sqlstring & "WHERE IPCallConfigurations.call_configuration_id = " & CInt(lDeviceID)
					dbDatabase.Execute(sqlstring)
				End If
			End With
		Next

		cfgpcma_table = Nothing

	End Sub
	Private Sub Delete_IPCallConfigurations(ByRef dbDatabase As Microsoft.Office.Interop.Access.Dao.Database, _
											ByRef lFolderType As Integer, ByRef arrTaskData As Object)

		AddDeleteGeneric.Del_GenericTable(dbDatabase, "IPCallConfigurations", arrTaskData)
		Cleanup.CleanDatabase(dbDatabase, arrTaskData, 22)

	End Sub
End Class
