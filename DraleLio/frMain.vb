' Converts a source database into a new database for a chosen target version, driven by a quoted
' command line, and reports progress to a progress bar, an optional log file and an optional
' outbound named pipe. frMain_Load parses the arguments, opens and version-checks the source,
' copies an empty target database into place, and lets CallingAllRegistrars fill the PTP and delta
' collections through Register before it starts tmrStart. tmrStart_Tick then runs the stages in a
' fixed order: validity check, voice mail analysis, PTPs, data transfer, compaction, cabinet
' upgrades, deltas, string and static tables, and the final file swap. After each stage it checks
' the shared m_bAbort flag, which FormClosing sets, and jumps to Cleanup when the flag is raised.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.IO.Pipes
Imports System.IO

Friend Class frMain
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Registers an Operation object of the specified type for the specified product.  
    ''' </summary>
    ''' <param name="nType">The Operation type to be registered (Either PTP or Delta)</param>
    ''' <param name="nProdID">The product for which the operation should be performed.</param>
    ''' <param name="objToReg">The Operation object to be registered for the specified product.</param>
    ''' <remarks></remarks>
    Public Sub Register(ByRef nType As Byte, ByRef nProdID As String, ByRef objToReg As Object)

        ' Errors are resumed because a keyed Item lookup raises when the key is absent. That
        ' error, read from Err.Number just after the lookup, is what tells the code to create and
        ' store a new inner collection for this key.
        On Error Resume Next

        Dim col As Collection

        ' Type 1 files the object under m_colPTP and type 2 under m_colDelta; any other type is
        ' ignored. Only objects registered under a key equal to m_strCountry are read later,
        ' because PerformPTPs and ApplyDeltas look up with that value.
        If (nType = 1) Then
            col = m_colPTP.Item(nProdID)
            If (Err.Number <> 0) Then
                Err.Clear()
                col = New Collection
                m_colPTP.Add(col, nProdID)
            End If
            ' Objects keep their registration order. PerformPTPs stops at the first PTP whose
            ' version is newer than the source, so PTPs must be registered in ascending version
            ' order or later ones are never reached.
            col.Add(objToReg)
        ElseIf (nType = 2) Then
            col = m_colDelta.Item(nProdID)
            If (Err.Number <> 0) Then
                Err.Clear()
                col = New Collection
                m_colDelta.Add(col, nProdID)
            End If
            col.Add(objToReg)
        End If

    End Sub

    ''' <summary>
    ''' Increments the progress bar
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub IncrementProgress()

        ' Any error here is swallowed, for example Value passing Maximum when a stage's step count
        ' is too small, so progress reporting never stops a conversion.
        On Error GoTo ErrorHandler

        Dim nPercent As Integer

        ' DoEvents lets the form repaint and process the Abort button and close requests. This is
        ' how FormClosing can raise m_bAbort while a long stage is still running on the same
        ' thread.
        pbOperation.Value = pbOperation.Value + 1
        Application.DoEvents()
        Application.DoEvents()

        ' Example: Value 45 with Maximum 180 gives 45 / 180 * 100 = 25, which is sent to the pipe
        ' together with the current status label text.
        nPercent = CInt(pbOperation.Value / pbOperation.Maximum * 100)

        WriteToPipe(nPercent, lblOpDescription.Text)

Exit Sub

    ErrorHandler:

    End Sub

    Private Sub cmdAbort_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAbort.Click
        ' The form is not torn down directly. Closing goes through frMain_FormClosing, which
        ' confirms with the user and raises m_bAbort so that the running stage can stop at its
        ' next check.
        Me.Close()
    End Sub

    Private Sub frMain_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Centres the form on the primary screen. The division gives a Double, and Option Strict
        ' Off lets it convert back to the Integer position on assignment.
        Me.Left = (Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        Me.Top = (Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2
        Dim strParams As String
        Dim nPipeNameEndPos, nErrorCode As Short
        Dim strConvertTo, strCabinetUpgrade, strSourceDB, strDefaultDBName As String
        Dim strTemp As String
        Dim strSourceVersion As String

        'Have to use CDAO to avoid 3049 errors
        DAODBEngine_definst = New Microsoft.Office.Interop.Access.Dao.DBEngine
        ' The message is shown but Load carries on. Every later OpenDatabase and CompactDatabase
        ' call in this form goes through this one engine instance.
        If DAODBEngine_definst Is Nothing Then
            MessageBox.Show(Me, "Could not open the database.  Verify that the Access Database Engine is installed.", Application.ProductName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error, System.Windows.Forms.MessageBoxDefaultButton.Button1)
        End If

        ' The arguments must look like "pipe" "source path" "target version" "upgrade" "log path"
        ' "Verbose": each value quoted and separated by exactly one space. The parser below strips
        ' fixed widths around each quote, so any other spacing shifts every later field.
        strParams = Trim(Command)

        'Validate parameters
        If (strParams = "") Then
            ' An empty command line cannot be parsed, so Load stops here and closes the form
            ' through Cleanup.
            HandleFatalError("(AccXfer) No parameters were supplied (Command String: " & strParams & ").")
            GoTo Cleanup
        End If

        ' Later stages read these flags. Resetting them here means each run starts with no abort,
        ' no error, no product label and no voice mail defaults requested.
        m_strProd = ""
        m_bAbort = False
        m_bErrorOccurred = False
        m_bDefaultHostnameAndDHCP = False
        m_bDefaultEmailSystem = False

        'Get the pipe name
        strParams = Strings.Right(strParams, Len(strParams) - 1)
        ' Worked example: after the leading quote is dropped, ab" "cd" has length 8 and its first
        ' quote at 3, so the name is the 2 characters ab. The next Right(8 - 2 - 3) keeps cd",
        ' which drops the name, its closing quote, the space and the next opening quote.
        nPipeNameEndPos = InStr(strParams, """") - 1
        m_strPipeName = Strings.Left(strParams, nPipeNameEndPos)

        ' An empty pipe name leaves the writer and client Nothing. SetStatus and FormClosed test
        ' the writer before writing, so the run continues with only the progress bar and the log.
        If Not String.IsNullOrWhiteSpace(m_strPipeName) Then
            Try
                ' Connects to the local pipe whose name is "Convert" plus the given name,
                ' write-only, and waits at most 20000 ms for the server before the call fails.
                m_pipeNamedPipeClient = New NamedPipeClientStream(".", "Convert" & m_strPipeName, PipeDirection.Out, PipeOptions.None, System.Security.Principal.TokenImpersonationLevel.Impersonation)
                m_pipeNamedPipeClient.Connect(20000)
                m_streamNamedPipeWriter = New StreamWriter(m_pipeNamedPipeClient)
                WriteStatusToPipe("Initializing...")
            Catch e As Exception
                ' Any failure, including a connect timeout, drops both objects. Later code then
                ' sees no pipe and the conversion goes on without one instead of stopping.
                If Not IsNothing(m_streamNamedPipeWriter) Then
                    m_streamNamedPipeWriter = Nothing
                End If
                If Not IsNothing(m_pipeNamedPipeClient) Then
                    If m_pipeNamedPipeClient.IsConnected Then
                        m_pipeNamedPipeClient.Close()
                    End If
                    m_pipeNamedPipeClient = Nothing
                End If
            End Try
        End If

        'Get the source database name
        strParams = Strings.Right(strParams, Len(strParams) - nPipeNameEndPos - 3)
        ' The same fixed-width step extracts the source database path. nPipeNameEndPos is reused
        ' for every field, so each Right must run before the next InStr.
        nPipeNameEndPos = InStr(strParams, """") - 1
        m_strSourceFilePath = Strings.Left(strParams, nPipeNameEndPos)

        ' The source is verified before the target. That makes this call the one that records the
        ' country name, country code and raw product code, which every later country test and
        ' lookup uses.
        If (VerifyDB(m_strSourceFilePath, m_dbSource) = False) Then
            GoTo Cleanup
        End If

        ' Fills m_strSrcVersion with the concatenated digits used in text comparisons and
        ' m_strSourceVersion with the dotted form used in messages. It also sets the m_*SrcVersion
        ' fields that the downgrade check below compares.
        If (GetSourceVersion(m_dbSource, m_strSrcVersion, m_strSourceVersion) = False) Then
            GoTo Cleanup
        End If

        'Set up destination filename
        m_strDestFolder = System.IO.Path.GetDirectoryName(m_strSourceFilePath)
        ' The root name is reused for the .dbs backup, the .mdb backup and the final output name
        ' in tmrStart_Tick's Cleanup.
        m_strRootName = System.IO.Path.GetFileNameWithoutExtension(m_strSourceFilePath)

        'Get the version to convert to
        strParams = Strings.Right(strParams, Len(strParams) - nPipeNameEndPos - 3)
        nPipeNameEndPos = InStr(strParams, """") - 1
        ' The target version is a dotted string such as 6.1.2.9. GetDatabasePath reads the major
        ' part before the first dot, so the value must contain a dot.
        m_strTargetVersion = Strings.Left(strParams, nPipeNameEndPos)

        'Note: Relies on Target version
        m_strVersionFolder = GetDatabasePath()

        'Copy the appropriate database file to the destination path and open it
        m_strDestFilePath = m_strDestFolder & "\converted" & System.IO.Path.GetExtension(m_strSourceFilePath)

        ' The empty template whose extension matches the source is copied as the new target. If
        ' the version folder has no such template, both the template and the output fall back to
        ' .accdb, so the output extension can differ from the source's.
        strSourceDB = m_strVersionFolder & "\empty" & System.IO.Path.GetExtension(m_strSourceFilePath)

        If (System.IO.File.Exists(strSourceDB) = False) Then
            m_strDestFilePath = m_strDestFolder & "\converted.accdb"
            strSourceDB = m_strVersionFolder & "\empty.accdb"
        End If

        ' Overwrites any converted file left by an earlier run, so each run starts from a fresh
        ' empty template.
        System.IO.File.Copy(strSourceDB, m_strDestFilePath, True)

        ' The target is verified after the source. VerifyDB then compares the target's country and
        ' product label with those already recorded and rewrites the target's VersionCP product
        ' when they differ.
        If (VerifyDB(m_strDestFilePath, m_dbTarget) = False) Then
            GoTo Cleanup
        End If

        If (GetTargetVersion(m_dbTarget, m_strTgtVersion, m_strTargetVersion) = False) Then
            GoTo Cleanup
        End If

        'BEGIN Gather static tables now before anything
        'Restore the scheme so that we are getting the static tables (TelephoneNumbers for NAV) and not the table regular table already present.
        strTemp = m_strDestFolder & "\" & m_strRootName & ".dbs"
        ' The .dbs file is backed up only once. Repeated runs therefore keep the first original as
        ' the backup, not a schema copy written by an earlier run.
        If Not File.Exists(strTemp & ".bak") Then
            File.Copy(strTemp, strTemp & ".bak")
        End If
        ' The schema.dbs from the target version folder then replaces the working .dbs file under
        ' the source's root name.
        File.Copy(GetDatabasePath() & "\schema.dbs", strTemp, True)

        'This is necessary, since we want to update the static tables from Version.mdb for conversions to earlier versions that do not have
        'real static tables
        If ((m_majorTgtVersion < 3) Or (m_majorTgtVersion = 3 And m_minorTgtVersion < 1)) Then
            ' Example: target 3.0.x gives major 3 and minor 0, so the list of static tables comes
            ' from the reference database next to the executable. Target 3.1 or later reads the
            ' list from the new target database itself.
            strSourceDB = Path.GetDirectoryName(System.Windows.Forms.Application.ExecutablePath) & "\dbVistatoAccess.mdb"
        Else
            strSourceDB = m_strDestFilePath
        End If

        ' GatherStaticTables fills m_colStaticTables. PerformPTPs uses it to leave those tables
        ' out of the row transfer.
        If (GatherStaticTables(strSourceDB) = False) Then
            GoTo Cleanup
        End If

        'END Gather static tables
        'Get the hardware upgrade value
        strParams = Strings.Right(strParams, Len(strParams) - nPipeNameEndPos - 3)
        nPipeNameEndPos = InStr(strParams, """") - 1
        strTemp = Strings.Left(strParams, nPipeNameEndPos)
        ' Valid values are 0 to 11. Value 0 keeps the source hardware. tmrStart_Tick maps the
        ' other values to a board type, and PerformCabinetUpgrades maps them to a chain of upgrade
        ' routines.
        m_nCabinetUpgrade = CShort(strTemp)
        m_bInServiceMode = False

        If (Err.Number <> 0) Or (m_nCabinetUpgrade < 0) Or (m_nCabinetUpgrade >= 12) Then
            HandleFatalError("(AccXfer) Hardware upgrade value is invalid (Command String: " & strParams & ").")
            GoTo Cleanup
        End If

        'Get the temp log file for conversion
        strParams = Strings.Right(strParams, Len(strParams) - nPipeNameEndPos - 3)
        nPipeNameEndPos = InStr(strParams, """") - 1
        m_strTempLogFile = Strings.Left(strParams, nPipeNameEndPos)
        ' Moves past the log path so that the last field, the logging flag, starts at the front of
        ' strParams.
        strParams = Strings.Right(strParams, Len(strParams) - nPipeNameEndPos - 3)

        'Get the logging flag
        nPipeNameEndPos = InStr(strParams, """") - 1
        strTemp = Strings.Left(strParams, nPipeNameEndPos)
        ' Only the exact text Verbose turns on per-table log lines. String.CompareTo is
        ' case-sensitive, so "verbose" leaves logging brief.
        m_bVerbose = (strTemp.CompareTo("Verbose") = 0)

        If (m_iSrcProduct = 64) Then
            If (m_majorTgtVersion < m_majorSrcVersion) Then
                HandleUpgradeError()
                GoTo Cleanup
            ElseIf (m_majorTgtVersion = m_majorSrcVersion) Then
                If (m_minorTgtVersion < m_minorSrcVersion) Then
                    HandleUpgradeError()
                    GoTo Cleanup
                ElseIf (m_minorTgtVersion = m_minorSrcVersion) Then
                    If (m_dbTgtVersion < m_dbSrcVersion) Then
                        HandleUpgradeError()
                        GoTo Cleanup
                    ElseIf (m_dbTgtVersion = m_dbSrcVersion) Then
                        If (m_buildIDTgt < m_buildIDSrc) Then
                            HandleUpgradeError()
                            GoTo Cleanup
                        ElseIf (m_buildIDTgt = m_buildIDSrc) Then
                            'ORBIT# 152610, AR# 179204

                            'Currently we do not support a down to upgrade. All upgrades are from old to new. 
                            'Downing for the same version is not allowed.
                            If (m_nCabinetUpgrade <= 1) Then
                                HandleError("This program can only perform database upgrades. To convert from a system with higher capacity to a system with smaller capacity is invalid.")
                                GoTo Cleanup
                            End If
                        End If
                    End If
                End If
            End If
        End If

        If (m_strTgtVersion >= "30") Then
            m_nMaxBoards = 32
        Else
            m_nMaxBoards = 16
        End If
        If (m_strTgtVersion >= "40") Then
            m_strDigitalEndpointText = "Digital Telephone"
        Else
            m_strDigitalEndpointText = "Digital Endpoint"
        End If
        ' Must run after the target version and country are known, because the default database
        ' file is chosen from both.
        If Not (OpenDefaultDatabase()) Then
            GoTo Cleanup
        End If

        SetLocalNodeNumber()

        ' The collections are created just before CallingAllRegistrars, which fills them through
        ' Register, so each load starts with empty lists.
        m_colPTP = New Collection
        m_colDelta = New Collection

        ' Me is passed so that the registrars can call back into Register on this form.
        CallingAllRegistrars(Me)

        pbOperation.Value = 0

        ' The conversion itself runs from the timer tick. By then Load has returned and the form
        ' has been shown.
        tmrStart.Enabled = True

        Exit Sub

    ' Every failure above jumps here. Closing the form hands control to FormClosing and then
    ' FormClosed, which close the databases and send the final pipe message.
    Cleanup:
        Me.Close()
        Exit Sub

    End Sub
    Private Sub HandleUpgradeError()

        HandleError("This program can only perform database upgrades. To convert from " _
                    & m_strSourceVersion _
                    & " to " _
                    & m_strTargetVersion _
                    & " is invalid.")
    End Sub

    Private Sub HandleDBCorruptError()

        HandleFatalError("The database may be corrupt. Please run DB Test on the database prior to converting.")

    End Sub

    ''' <summary>
    ''' Adds a feature code to the database.
    ''' </summary>
    ''' <param name="strExt">The extension on which to add the feature code.</param>
    ''' <param name="nLogical_ID">The logical ID of the feature code to be added.</param>
    ''' <param name="bAdminFlag">True if the feature code is admin only. False otherwise.</param>
    ''' <param name="bDirFlag">True if the feature code should be added to the directory. False otherwise.</param>
    ''' <param name="bDiagFlag">True if the feature code is for diagnotics only. False otherwise.</param>
    ''' <remarks></remarks>
    Public Sub AddFeatureCode(ByRef strExt As String, ByRef nLogical_ID As Short, ByRef bAdminFlag As Boolean, ByRef bDirFlag As Boolean, ByRef bDiagFlag As Boolean)
        ' adds check for error -- in case where feature code is already present.
        Dim strSQL, strExtension As String
        Dim bValidNumber As Boolean
        Dim rsDevices, rsTemp As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim nNewDevID As Integer

        ' If a feature code with this logical ID already exists, nothing is added. Callers can
        ' therefore run this for the same ID more than once.
        strSQL = "SELECT * FROM [FeatureCodes] WHERE [logical_number_id] = " & nLogical_ID
        Err.Clear()
        rsTemp = m_dbTarget.OpenRecordset(strSQL)

        If (Err.Number <> 0) Then
            Exit Sub
        End If

        If Not rsTemp.EOF Then 'Don't add it again
            Exit Sub
        End If

        rsTemp.Close()

        rsTemp = Nothing

        'Check to see if the extension is available or not.  Changes Site ID feature code in a multi-site system
        strSQL = "SELECT * FROM [Devices] WHERE [extension] = """ & Replace(strExt, """", """""") & """ AND [device_type] NOT IN (201,202,150,215,216)"
        ' Device types 201, 202, 150, 215 and 216 are left out of every extension search here, so
        ' their extensions never block a new feature code.
        rsTemp = m_dbTarget.OpenRecordset(strSQL)
        ' The requested extension is free. It is still used only when no existing extension has
        ' strExt as its first three characters and no existing extension equals a leading part of
        ' strExt. Otherwise GetNextPExtension chooses one.
        If rsTemp.EOF Then
            bValidNumber = False
            rsDevices = m_dbTarget.OpenRecordset("SELECT * FROM Devices WHERE device_type NOT IN (201,202,150,215,216) ORDER BY extension")
            strSQL = "Select extension From Devices Where Left(extension, 3) = """ & Replace(strExt, """", """""") & """ AND [device_type] NOT IN (201,202,150,215,216)"
            rsTemp = m_dbTarget.OpenRecordset(strSQL)
            If (rsTemp.EOF) Then
                strExtension = strExt
                rsDevices.MoveLast()
                ' Each shorter prefix is searched in turn. For "123" the searches are "123", "12"
                ' and "1", and the first one found makes the extension unusable.
                Do While Len(strExtension)
                    rsDevices.MoveFirst()
                    rsDevices.FindFirst("extension = '" & Replace(strExtension, "'", "''") & "'")
                    strExtension = Strings.Left(strExtension, Len(strExtension) - 1)
                    bValidNumber = rsDevices.NoMatch
                    If Not bValidNumber Then Exit Do
                Loop
            End If
        Else
            ' The extension is already taken. bValidNumber stays False, so the choice below also
            ' falls to GetNextPExtension.
            strSQL = GetNextPExtension(m_dbTarget)
        End If

        ' strSQL is reused here to carry the chosen extension into the new Devices row.
        If bValidNumber Then
            strSQL = strExt
        Else
            strSQL = GetNextPExtension(m_dbTarget)
        End If

        rsTemp.Close()
        rsTemp = Nothing

        rsTemp = m_dbTarget.OpenRecordset("Devices")
        rsTemp.AddNew()
        rsTemp.Fields("extension").Value = strSQL
        rsTemp.Fields("device_type").Value = DEVICE_TYPE_FEATURE_CODE
        rsTemp.Fields("node_id").Value = m_nLocalNodeID
        ' device_id is read between AddNew and Update. That value links the FeatureCodes row below
        ' to the device just created.
        nNewDevID = rsTemp.Fields("device_id").Value
        rsTemp.Update()
        rsTemp.Close()
        rsTemp = Nothing

        rsTemp = m_dbTarget.OpenRecordset("FeatureCodes")
        rsTemp.AddNew()
        rsTemp.Fields("device_id").Value = nNewDevID
        rsTemp.Fields("logical_number_id").Value = nLogical_ID
        rsTemp.Fields("administrators_only_flag").Value = bAdminFlag
        rsTemp.Fields("directory_entry_flag").Value = bDirFlag
        rsTemp.Fields("diagnostics_only_flag").Value = bDiagFlag
        rsTemp.Update()

		rsTemp = Nothing

		' Sets MetaDatabase.feature_codes to the logical ID just added, so it always reflects the
		' most recent call.
		strSQL = "UPDATE [MetaDatabase] SET [feature_codes] = " & nLogical_ID
		m_dbTarget.Execute(strSQL)

	End Sub

    Private Function GetIPDeviceCount(ByRef strVersion As String) As Short
        'Counts the number of IP devices in the source database, works for deprecated features as well
        Dim nResults As Short
        Dim rs As Microsoft.Office.Interop.Access.Dao.Recordset

        nResults = 0

        ' The version string is compared as text, so "70" and anything that sorts after it
        ' qualify; other versions return 0. MoveLast is needed because a DAO recordset's
        ' RecordCount counts only the rows visited so far.
        If (strVersion >= "70") Then
            rs = m_dbSource.OpenRecordset("SELECT * FROM [IPVoiceChannels] WHERE [type_id] = 1")
            rs.MoveLast()
            nResults = CShort(rs.RecordCount)
            rs.Close()
        End If

        GetIPDeviceCount = nResults

    End Function

    ''' <summary>
    ''' Verifies whether a database is valid by opening the database, checking the version on it.
    ''' </summary>
    ''' <param name="strDB">The path of the database to be verified.</param>
    ''' <param name="dbReturn">The return variable containing the database object itself.  If the database is invalid, then this will be set to nothing and the function will return false.</param>
    ''' <returns>Returns true if the database is valid, false otherwise.</returns>
    ''' <remarks></remarks>
    Private Function VerifyDB(ByRef strDB As String, ByRef dbReturn As Microsoft.Office.Interop.Access.Dao.Database) As Boolean

        ' Opens strDB into the caller's variable and checks that both version tables exist. On the
        ' first call it records country and product data; on later calls it realigns a mismatched
        ' database to the first. Errors are resumed and tested after each open, so a bad path or a
        ' missing table becomes a message and a False result.
        On Error Resume Next

        Dim rsTemp As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim strNewCountry As String
        Dim sngNewVersion As String
        Dim nCPCCode, strCountryCode, strPlatform As Short


        VerifyDB = False

        ' Opened non-exclusive and read-write, through the same DAO engine that every other
        ' database in the form uses.
        dbReturn = DAODBEngine_definst.OpenDatabase(strDB, False)

        If (Err.Number <> 0) Then
            HandleError("The database '" & strDB & "' is invalid or could not be opened. Please verify the name or select a valid database.")
            Exit Function
        Else

            ' VersionCP is opened only to prove that it exists. A database lacking either version
            ' table is reported as possibly corrupt.
            rsTemp = dbReturn.OpenRecordset("VersionCP")

            If (Err.Number <> 0) Then
                HandleDBCorruptError()
                Exit Function
            End If

            rsTemp.Close()

            rsTemp = dbReturn.OpenRecordset("VersionDatabase")

            If (Err.Number <> 0) Then
                HandleDBCorruptError()
                Exit Function
            End If

            sngNewVersion = ""

            'Added a check for the 5000 US DB with Japan has PCCode set to US
            'VersionDatabase has Product Code = 67 with a major version Version = 5 and Minor = 1. Minor Version Version >= 36 ->correct version. The version check for the product
            'should be switched to UK instead of US
            nCPCCode = rsTemp.Fields("product").Value
            If ((nCPCCode = 67) And (rsTemp.Fields("major_version").Value = 5) And (rsTemp.Fields("minor_version").Value = 1) And (rsTemp.Fields("minor_version").Value < 36)) Then
                m_dbSource.Execute("Update VersionCP Set VersionCP.product = " & (69))
                m_dbSource.Execute("Update VersionDatabase Set VersionDatabase.product = " & (69))
                nCPCCode = 69

            End If

            ' Bit 16384 is cleared before decoding. Example: product 16453 becomes 69; 69 And 15 =
            ' 5 gives the country name Australia, and 69 And 112 = 64 gives the platform label.
            If ((nCPCCode And 16384) = 16384) Then
                nCPCCode = nCPCCode Xor 16384
            End If

            strCountryCode = nCPCCode And 15

            ' Country codes other than 0, 1, 2, 5 and 8 are named Unknown. OpenDefaultDatabase
            ' later rejects any code it has no default file for.
            strNewCountry = IIf(strCountryCode = 0, "North America", IIf(strCountryCode = 1, "United Kingdom", IIf(strCountryCode = 2, "Japan", IIf(strCountryCode = 8, "Mexico", IIf(strCountryCode = 5, "Australia", "Unknown")))))

            strPlatform = nCPCCode And 112

            If (strPlatform = 64) Then
                sngNewVersion = "5000 CP"
            End If

            'If the country has already been set and a database with a different country has been encountered...
            If (m_strCountry = "") Then
                ' The first database verified sets the country, code and raw product. In Load that
                ' is always the source, because the source is verified before the target.
                m_strCountry = strNewCountry
                m_nCountry = strCountryCode
                m_nSrcProduct = rsTemp.Fields("product").Value
            ElseIf (m_strCountry <> strNewCountry) Then
                'Force the target to be in the correct country format
                m_dbTarget.Execute("Update VersionCP Set VersionCP.product= " & m_nSrcProduct)
            End If

            ' The platform label follows the same rule: the first one wins. A later database whose
            ' country or label differs gets its VersionCP product overwritten with the source's
            ' raw product.
            If (m_strProd = "") Then
                m_strProd = sngNewVersion

            ElseIf (m_strProd <> sngNewVersion) Then
                'Force the target to be in the correct version/product format
                m_dbTarget.Execute("Update VersionCP Set VersionCP.product= " & m_nSrcProduct)
            End If

            rsTemp.Close()

            rsTemp = Nothing

            ' True is reached only when the database opened and both version tables could be read.
            VerifyDB = True

        End If

    End Function
    ''' <summary>
    ''' Reads the first VersionDatabase row into the m_*Src fields and builds two strings through
    ''' the ByRef parameters: concatenated digits for comparisons and a dotted form for messages. On
    ''' failure it closes the database and sets the caller's variable to Nothing.
    ''' </summary>
    Private Function GetSourceVersion(ByRef dbSource As Microsoft.Office.Interop.Access.Dao.Database, ByRef sglVersion As String, ByRef strVersion As String) As Boolean
        Dim rsTemp As Microsoft.Office.Interop.Access.Dao.Recordset

        GetSourceVersion = False

        rsTemp = dbSource.OpenRecordset("VersionDatabase")

        If (Err.Number <> 0) Then
            HandleDBCorruptError()
        Else

            ' Only bits 16, 32 and 64 of product are kept. Platform checks elsewhere can then
            ' compare against 64 without regard to the country bits.
            m_iSrcProduct = rsTemp.Fields("product").Value And 112
            m_majorSrcVersion = rsTemp.Fields("major_version").Value
            m_minorSrcVersion = rsTemp.Fields("minor_version").Value
            m_dbSrcVersion = rsTemp.Fields("db_version").Value

            If (m_iSrcProduct = 64) Then
                m_buildIDSrc = rsTemp.Fields("build_id").Value
                strVersion = m_majorSrcVersion & "." & m_minorSrcVersion & "." & m_dbSrcVersion & "." & m_buildIDSrc
                sglVersion = m_majorSrcVersion & m_minorSrcVersion & m_dbSrcVersion & m_buildIDSrc
            Else
                ' Other platforms have no build number here, and minor_change takes its place.
                ' Example: 3, 1, 2 and minor change 4 give "3.124" and "3124".
                m_minorChange = rsTemp.Fields("minor_change").Value
                m_release = rsTemp.Fields("release").Value

                'Modified code using proper revision numbers
                'm_release is the number from the VersionCP table AND the UI
                'm_minorChange is not shown on the UI as part of the version
                strVersion = CStr(m_majorSrcVersion) & "." & m_minorSrcVersion & m_dbSrcVersion & m_minorChange
                sglVersion = m_majorSrcVersion & m_minorSrcVersion & m_dbSrcVersion & m_minorChange

            End If

            rsTemp.Close()

            rsTemp = Nothing

            GetSourceVersion = True

            Exit Function

        End If

        dbSource.Close()

        dbSource = Nothing

    End Function
    ''' <summary>
    ''' Target versions always use the four-part form with build_id, whatever the platform. On
    ''' failure the database is closed and the caller's variable is cleared, as in GetSourceVersion.
    ''' </summary>
    Private Function GetTargetVersion(ByRef dbTarget As Microsoft.Office.Interop.Access.Dao.Database, ByRef sglVersion As String, ByRef strVersion As String) As Boolean
        Dim rsTemp As Microsoft.Office.Interop.Access.Dao.Recordset

        GetTargetVersion = False

        rsTemp = dbTarget.OpenRecordset("VersionDatabase")

        If (Err.Number <> 0) Then
            HandleDBCorruptError()
        Else

            m_majorTgtVersion = rsTemp.Fields("major_version").Value
            m_minorTgtVersion = rsTemp.Fields("minor_version").Value
            m_dbTgtVersion = rsTemp.Fields("db_version").Value
            m_buildIDTgt = rsTemp.Fields("build_id").Value

            strVersion = m_majorTgtVersion & "." & m_minorTgtVersion & "." & m_dbTgtVersion & "." & m_buildIDTgt
            sglVersion = m_majorTgtVersion & m_minorTgtVersion & m_dbTgtVersion & m_buildIDTgt

            rsTemp.Close()

            rsTemp = Nothing

            GetTargetVersion = True

            Exit Function

        End If

        dbTarget.Close()

        dbTarget = Nothing

    End Function
    Private Function CompareDeltaToSource(ByRef nMajor As Integer, ByRef nMinor As Integer, ByRef nDatabase As Integer, ByRef nBuild As Integer) As Boolean

        CompareDeltaToSource = False

        If (nMajor < m_majorSrcVersion) Then
            CompareDeltaToSource = False
        ElseIf (nMajor > m_majorSrcVersion) Then
            CompareDeltaToSource = True
        ElseIf (nMinor < m_minorSrcVersion) Then
            CompareDeltaToSource = False
        ElseIf (nMinor > m_minorSrcVersion) Then
            CompareDeltaToSource = True
        ElseIf (nDatabase < m_dbSrcVersion) Then
            CompareDeltaToSource = False
        ElseIf (nDatabase > m_dbSrcVersion) Then
            CompareDeltaToSource = True
        ElseIf (nBuild <= m_buildIDSrc) Then
            CompareDeltaToSource = False
        ElseIf (nBuild > m_buildIDSrc) Then
            CompareDeltaToSource = True
        End If

    End Function
    ''' <summary>
    ''' Returns True when the given version is at or below the target, using the same field order.
    ''' Equal versions count as True, so a delta for exactly the target version is applied.
    ''' </summary>
    Private Function CompareDeltaToTarget(ByRef nMajor As Integer, ByRef nMinor As Integer, ByRef nDatabase As Integer, ByRef nBuild As Integer) As Boolean
        CompareDeltaToTarget = False
        If (nMajor > m_majorTgtVersion) Then
            CompareDeltaToTarget = False
        ElseIf (nMajor < m_majorTgtVersion) Then
            CompareDeltaToTarget = True
        ElseIf (nMinor > m_minorTgtVersion) Then
            CompareDeltaToTarget = False
        ElseIf (nMinor < m_minorTgtVersion) Then
            CompareDeltaToTarget = True
        ElseIf (nDatabase > m_dbTgtVersion) Then
            CompareDeltaToTarget = False
        ElseIf (nDatabase < m_dbTgtVersion) Then
            CompareDeltaToTarget = True
        ElseIf (nBuild > m_buildIDTgt) Then
            CompareDeltaToTarget = False
        ElseIf (nBuild <= m_buildIDTgt) Then
            CompareDeltaToTarget = True
        End If
    End Function
    ''' <summary>
    ''' Reads the StaticAccessTables list from strFromDB into m_colStaticTables, keyed by table
    ''' name. PerformPTPs can then test whether a table is static with a single keyed lookup.
    ''' </summary>
    Private Function GatherStaticTables(ByRef strFromDB As String) As Boolean

        On Error Resume Next

        Dim dbFrom As Microsoft.Office.Interop.Access.Dao.Database
        Dim rs As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim strTableName As String

        GatherStaticTables = False
        'Step 0:  This should not be needed due to version but moved the static tables check here.
        'Open the database
        dbFrom = DAODBEngine_definst.OpenDatabase(strFromDB, False)

        If (Err.Number <> 0) Then
            HandleError("The database '" & strFromDB & "' is invalid (Could not be opened).")
            Exit Function
        End If

        'Verify the database is of the proper version
        rs = dbFrom.OpenRecordset("StaticAccessTables", Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenForwardOnly)
        If (Err.Number <> 0) Then
            HandleDBCorruptError()
            Exit Function
        End If

        'Step 1: Identify static tables
        m_colStaticTables = New Collection
        ' Set True before the loop, so any error while reading rows is resumed and the result is
        ' still True. A duplicate name raises on Add and is skipped, so each name is kept only
        ' once.
        GatherStaticTables = True
        While (rs.EOF = False)
            strTableName = rs.Fields("TableName").Value
            m_colStaticTables.Add(strTableName, strTableName)
            rs.MoveNext()
        End While

        rs.Close()

        rs = Nothing

        ' Only the list of names is kept; the database it came from is closed here.
        dbFrom.Close()

    End Function
    ''' <summary>
    ''' Once the conversion has finished or been aborted, this handler lets the close go ahead
    ''' without a prompt.
    ''' </summary>
    Private Sub frMain_FormClosing(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim Cancel As Boolean = eventArgs.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason
        'used when unloading the form so we don't lose any data

        'Be sure we want to cancel
        If ((m_bConvertDone = False) And (m_bAbort = False)) Then
            'if unload by the user then m_bAbort needs to be True
            If ((UnloadMode = System.Windows.Forms.CloseReason.UserClosing) Or (UnloadMode = CloseReason.FormOwnerClosing)) Then
                ' A user close asks for confirmation. Yes raises m_bAbort, and if configuration is
                ' done the close is still cancelled so that the running stage sees the flag and
                ' closes the form itself. No simply cancels the close.
                If (MsgBox("Are you sure that you want to cancel the conversion?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Cancel 5000 CP Database Conversion") = MsgBoxResult.Yes) Then
                    m_bAbort = True

                    'If a dialog box is displayed in frConfigure, this will close it down, and call frConfigure.cmdCancel_Click
                    If m_bConfigurationDone Then
                        Cancel = True
                    End If
                Else
                    Cancel = True
                End If
            Else
                ' Closes for any other reason abort without asking, so the running stage stops at
                ' its next m_bAbort check.
                m_bAbort = True
            End If
        End If
        eventArgs.Cancel = Cancel
    End Sub

    Private Sub frMain_FormClosed(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        On Error Resume Next

        Dim strWRKfile As String
        Dim strFile As String
        Dim strLDBfile As String

        ' Errors are resumed, so closing a database that is already closed or Nothing does not
        ' stop the rest of the teardown.
        m_dbDefault.Close()

        m_dbSource.Close()

        m_dbTarget.Close()
        If (m_strDestFilePath <> "") Then
            ' Polls once a second, pumping messages, until no file matches the lock-file name
            ' built from the destination path. The form does not finish closing while that file is
            ' still present.
            strLDBfile = Strings.Left(m_strDestFilePath, Len(m_strDestFilePath) - 6) & "laccdb"
            strFile = Dir(strLDBfile)
            While (strFile <> "")
                Sleep(1000)
                Application.DoEvents()
                strFile = Dir()
            End While
        End If

        ' Removes the per-process copy of the default database that OpenDefaultDatabase made.
        File.Delete(m_strTempDefaultFilePath)

        m_colPTP = Nothing
        m_colDelta = Nothing
        m_colTransfer = Nothing

        ' The last pipe message reports how the run ended: EXCEPTION with the stored error text
        ' takes priority, EXIT follows an abort, and DONE means neither happened. The writer is
        ' closed before the pipe it wraps.
        If Not m_streamNamedPipeWriter Is Nothing Then
            If m_bErrorOccurred Then
                WriteToPipe("EXCEPTION", m_strError)
            ElseIf (m_bAbort) Then
                WriteToPipe("EXIT", "")
            Else
                WriteToPipe("DONE", "")
            End If
            m_streamNamedPipeWriter.Close()
            m_pipeNamedPipeClient.Close()
        End If

    End Sub
    ''' <summary>
    ''' Runs the PTP objects for the source country and version, then decides which source tables
    ''' need their rows copied. It returns the row count of those tables, which tmrStart_Tick uses
    ''' as the progress maximum for TransferData.
    ''' </summary>
    Private Function PerformPTPs() As Integer
        Dim col As Collection
        Dim op As Object
        Dim rs As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim nStartOps As Short
        Dim nRecordCount As Short
        Dim nPTPRecords As Integer
        Dim strTableName As String
        Dim sourceTableDef As Microsoft.Office.Interop.Access.Dao.TableDef
        Dim strMappingName As String

        PerformPTPs = 0

        'Total add ops for this version
        col = New Collection

        nStartOps = 0

        ' Only PTPs whose PertainsToVersion is at or below m_strSrcVersion, compared as text, are
        ' selected. The loop stops at the first newer one, which is why registration order
        ' matters.
        For Each op In m_colPTP.Item(m_strCountry)
            If (op.PertainsToVersion <= m_strSrcVersion) Then
                col.Add(op)
                nStartOps = nStartOps + op.NumOperations
            Else
                Exit For
            End If
        Next

        'Add the source tables count, though only 1 table requires an add operation
        pbOperation.Maximum = nStartOps + m_dbSource.TableDefs.Count

        For Each op In col

            ' Each PTP receives both databases and this form, so it can report progress through
            ' IncrementProgress and read m_bAbort.
            op.ApplyTo(m_dbSource, m_dbTarget, Me)

            If (m_bAbort) Then
                Exit Function
            End If

        Next

        m_dbSource.Close()

        m_dbSource = Nothing

        'NOTE: Legacy phones PTPs MUST be performed before the database is opened with the CP driver
        m_dbSource = DAODBEngine_definst.OpenDatabase(m_strSourceFilePath, False)

        'Count how many actual entries should be in the log file
        nPTPRecords = 0

        ' From here on errors are resumed. A failed lookup in m_colStaticTables is how a table is
        ' recognised as not static.
        On Error Resume Next

        m_colTransfer = New Collection

        For Each sourceTableDef In m_dbSource.TableDefs
            strTableName = sourceTableDef.Name

            nRecordCount = sourceTableDef.RecordCount

            '... get the real record count, though this is expensive...
            rs = m_dbSource.OpenRecordset(strTableName)
            ' The real row count comes from walking the whole recordset, replacing the TableDefs
            ' value read just above.
            nRecordCount = 0
            While Not rs.EOF
                nRecordCount = nRecordCount + 1
                rs.MoveNext()
            End While

            'Skip system tables
            If (Strings.Left(strTableName, 4) <> "MSys") Then

                'Check if we need to transfer the data in this table
                strMappingName = m_colStaticTables(strTableName)

                ' An error means the name is not in m_colStaticTables, so the table's rows are
                ' queued for transfer. Static tables and system tables are never queued.
                If (Err.Number <> 0) Then
                    Err.Clear()

                    'No transfer for 0-entry tables
                    If (nRecordCount > 0) Then
                        nPTPRecords = nPTPRecords + nRecordCount

                        ' The TableDef itself is queued. TransferData opens it later and matches
                        ' it to a target table by name.
                        m_colTransfer.Add(sourceTableDef)
                    End If
                End If
            End If

            If (m_bAbort) Then
                Exit Function
            End If

            ' One progress step per source table, matching the TableDefs count added to the
            ' maximum above.
            IncrementProgress()
        Next

        PerformPTPs = nPTPRecords

    End Function
    ''' <summary>
    ''' The timer is disabled first, so the whole conversion runs exactly once, on the UI thread.
    ''' </summary>
    Private Sub tmrStart_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tmrStart.Tick
        'Stop the timer
        tmrStart.Enabled = False

        On Error GoTo PROC_ERR_LOGFILE

        ' If the log file cannot be created, PROC_ERR_LOGFILE clears m_strLogFile and resumes past
        ' these lines, and the conversion runs without a log. Every log write checks m_strLogFile
        ' for that reason.
        System.IO.Directory.CreateDirectory(Path.GetDirectoryName(m_strTempLogFile))
        m_ioLogFile = My.Computer.FileSystem.OpenTextFileWriter(m_strTempLogFile, False, System.Text.Encoding.Default)
        m_strLogFile = m_strTempLogFile
PROC_EXIT_LOGFILE:

        On Error Resume Next

        'Check conversion validity.  (Cabinet upgrading means that all is fine.)
        If (ConversionTypeIsValid() = False) Then
            ' ConversionTypeIsValid also records m_nSourceCPUType and may reset the upgrade value
            ' to 0. It must therefore run before AnalyzeVoiceMail and the board mapping below. An
            ' invalid combination still goes ahead if the user chooses OK.
            If (MsgBox("The requested system conversion is not allowed. Do you wish to go ahead with the database conversion?", MsgBoxStyle.OkCancel) = MsgBoxResult.Cancel) Then
                m_bAbort = True
                GoTo Cleanup
            End If
        End If

        ' AnalyzeVoiceMail only asks questions and sets flags or m_bAbort.
        ' Perform5400To5600Upgrade applies those flags later.
        AnalyzeVoiceMail()

        If (m_bAbort) Then
            GoTo Cleanup
        End If

        Dim strTemp As String
        Dim rs As Microsoft.Office.Interop.Access.Dao.Recordset


        ' Values 0 to 11 set the target board type. Value 0 keeps the source board type.
        Select Case m_nCabinetUpgrade
            Case 0
                strTemp = "SELECT [type_id] FROM [Boards] WHERE [board_id] = 8"
                rs = m_dbSource.OpenRecordset(strTemp)
                m_nTargetCPUType = rs.Fields("type_id").Value
                rs.Close()

            Case 1
                m_nTargetCPUType = 878

            Case 2
                m_nTargetCPUType = 879

            Case 3
                m_nTargetCPUType = 990
            Case 4, 5, 6, 7, 8, 9, 10, 11
                m_nTargetCPUType = 1270

        End Select

        Dim nPTPRecordCount As Integer

        nPTPRecordCount = PerformPTPs()

        If (m_bAbort) Then
            GoTo Cleanup
        End If

        ' Created after the PTPs have run and before any cabinet upgrade, which calls
        ' MetaDatabase.Update.
        MetaDatabase = New MetaDatabaseClass

        ' Only sources whose product bits are not 64 are analysed here. PerformCabinetUpgrades
        ' later calls Convert on the same object for the source types that need it.
        If (m_iSrcProduct <> 64) Then
            ConvertElderixToIT5K = New ConvertElderixToIT5KClass
            ConvertElderixToIT5K.Analyze()

            If (m_bAbort) Then
                GoTo Cleanup
            End If
        End If

        SetStatus("Transferring data...")

        'Calculate the total number of steps
        pbOperation.Value = 0
        ' The row total from PerformPTPs becomes the maximum, because TransferData takes one step
        ' per copied row.
        pbOperation.Maximum = nPTPRecordCount

        TransferData()

        If (m_bAbort) Then
            GoTo Cleanup
        End If

        '***************
        Dim strOldFileName As String
        Dim strNewFileName As String
        Dim rsSource As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim rsTarget As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim iSourceProd As Short
        Dim iNewProd As Short

        'Compact the db
        strOldFileName = m_dbTarget.Name

        ' Example: C:\d\converted.accdb is compacted into C:\d\convertedc.accdb, which then
        ' replaces the original file under its old name.
        strNewFileName = Path.GetDirectoryName(strOldFileName) & "\" & Path.GetFileNameWithoutExtension(strOldFileName) & "c" & Path.GetExtension(strOldFileName)

        ' The target must be closed before CompactDatabase can read it. It is reopened under its
        ' original name afterwards, so m_dbTarget is valid again for the stages below.
        m_dbTarget.Close()
        m_dbTarget = Nothing
        DAODBEngine_definst.CompactDatabase(strOldFileName, strNewFileName)

        My.Computer.FileSystem.DeleteFile(strOldFileName)

        My.Computer.FileSystem.MoveFile(strNewFileName, strOldFileName)

        m_dbTarget = DAODBEngine_definst.OpenDatabase(strOldFileName, False)

        ' Open the dbs
        rsSource = m_dbSource.OpenRecordset("VersionCP")
        iSourceProd = rsSource.Fields("Product").Value

        ' Keeps the country and other bits, forces the platform bits to 64 and drops every bit
        ' above 4095. Example: 16449 (16384 + 65) keeps 65; 17 loses bit 16 and becomes 1 Or 64 =
        ' 65.
        iNewProd = (rsSource.Fields("Product").Value And (Not 112)) Or 64S

        iNewProd = iNewProd And 4095

        If (iNewProd <> 64) Then
            ' Not North America...
            ' The only other acceptable values are 65 and 69
            If (((iNewProd = 65) = False) And ((iNewProd = 69) = False)) Then
                ' Found some unacceptable value. Should change it to 64 and log a warning.
                WriteToPipe("WARNING", "The product type in the source database is invalid and has been changed to 5000 CP - North America.&#x0a;Review the details in the log file and make any necessary changes prior to restoring the database.")
                If ((m_strLogFile) <> "") Then
                    m_ioLogFile.WriteLine(vbCrLf & "WARNING: The product number in the source database (VersionCP or VersionDatabase) has an unexpected incorrect value of " & iSourceProd & ". The product number has been set to 64 (5000 US) in the target database. Please review and make necessary changes prior to restoring the database." & vbCrLf)
                End If
                iNewProd = 64
            End If
        End If

        ' Both version tables of the target get the same product value, so a later VerifyDB on
        ' this file sees a consistent product.
        m_dbTarget.Execute("UPDATE [VersionCP] SET [Product] = " & iNewProd)
        m_dbTarget.Execute("UPDATE [VersionDatabase] SET [Product] = " & iNewProd)

        rsSource = m_dbSource.OpenRecordset("VersionAVDAP")

        Dim strOSInfo As String

        ' The OS value from the source's first VersionAVDAP row is written into every target row.
        strOSInfo = rsSource.Fields("os").Value
        rsTarget = m_dbTarget.OpenRecordset("VersionAVDAP")
        While Not rsTarget.EOF
            rsTarget.Edit()
            rsTarget.Fields("os").Value = strOSInfo
            rsTarget.Update()
            rsTarget.MoveNext()
        End While
        rsTarget.Close()

        rsSource.Close()

        rsTarget = m_dbTarget.OpenRecordset("QueryDefaultNetworkGroup")
        m_nDefaultNetworkGroupID = rsTarget.Fields("device_id").Value
        rsTarget.Close()

        '***************

        If (m_nCabinetUpgrade > 0) Then
            ' Hardware upgrades run after the data transfer and the product fix, and before the
            ' deltas are applied.
            PerformCabinetUpgrades()

            MetaDatabase.Update()
            IncrementProgress()

            If (m_bAbort) Then
                GoTo Cleanup
            End If
        End If

        ' These four flags are cleared here and read after ApplyDeltas to choose the password
        ' warning. Anything that sets them must run in between.
        m_bPasswordsBlank = False
        m_bPasswordsFirstEntry = False
        m_bPasswordsAtLeastOneNotBlank = False
        m_bPasswordsFirstBlank = False

        'Set flag for Para_Time_and_Scheduling Cab Upgrade DB Version 11		 
        '##################################################################################################################################
        If ((m_majorSrcVersion = 6 And m_minorSrcVersion = 0 And m_buildIDSrc <= 79 And m_buildIDTgt >= 81) Or (m_majorSrcVersion = 6 And (m_minorSrcVersion = 0) And m_buildIDSrc <= 79 And m_majorTgtVersion = 6 And (m_minorTgtVersion = 1))) Then
            ' The Range flags below are only ever raised to 1 in this routine, and all of them are
            ' set before ApplyDeltas runs. This one: source 6.0 with build 79 or earlier, and a
            ' target build of 81 or later or a 6.1 target.
            Range601181 = 1
        End If

        'Set flag for Para_Time_and_Scheduling Cab Upgrade DB Version 10		 
        '##################################################################################################################################
        If (((m_majorSrcVersion = 5 And m_minorSrcVersion = 1 And m_dbSrcVersion = 0 And m_buildIDSrc >= 36) Or (m_majorSrcVersion = 6 And m_minorSrcVersion = 0 And m_dbSrcVersion <= 10 And m_buildIDSrc <= 66)) And m_majorTgtVersion = 6 And m_minorTgtVersion = 0 And m_dbTgtVersion = 11 And m_buildIDTgt >= 70) Or (((m_majorSrcVersion = 5 And m_minorSrcVersion = 1 And m_dbSrcVersion = 0 And m_buildIDSrc >= 36) Or (m_majorSrcVersion = 6 And m_minorSrcVersion = 0 And m_dbSrcVersion <= 10 And m_buildIDSrc <= 66)) And (m_majorTgtVersion = 6 And m_minorTgtVersion = 1)) Then
            ' Source 5.1.0 with build 36 or later, or 6.0 with database version at most 10 and
            ' build at most 66. Target 6.0.11 with build 70 or later, or any 6.1 target.
            Range51036_601066 = 1
        End If

        If (((m_majorSrcVersion = 6 And m_minorSrcVersion = 0 And m_dbSrcVersion = 9 And m_buildIDSrc >= 57) Or (m_majorSrcVersion = 6 And m_minorSrcVersion = 0 And m_dbSrcVersion = 10 And m_buildIDSrc <= 66)) And m_majorTgtVersion = 6 And m_minorTgtVersion = 0 And m_dbTgtVersion = 11 And m_buildIDTgt >= 70) Or (((m_majorSrcVersion = 6 And m_minorSrcVersion = 0 And m_dbSrcVersion = 9 And m_buildIDSrc >= 57) Or (m_majorSrcVersion = 6 And m_minorSrcVersion = 0 And m_dbSrcVersion = 10 And m_buildIDSrc <= 66)) And (m_majorTgtVersion = 6 And m_minorTgtVersion = 1)) Then
            ' Same targets as the flag above, but for sources 6.0.9 with build 57 or later, or
            ' 6.0.10 with build at most 66.
            Range60957_601066 = 1
        End If

        If ((m_majorSrcVersion = 6 And m_minorSrcVersion = 0 And m_dbSrcVersion = 10 And (m_buildIDSrc = 63 Or m_buildIDSrc = 64 Or m_buildIDSrc = 65 Or m_buildIDSrc = 66) And m_majorTgtVersion = 6 And m_minorTgtVersion = 0 And m_dbTgtVersion = 11 And m_buildIDTgt >= 70) Or ((m_majorSrcVersion = 6 And m_minorSrcVersion = 0 And m_dbSrcVersion = 10 And (m_buildIDSrc = 63 Or m_buildIDSrc = 64 Or m_buildIDSrc = 65 Or m_buildIDSrc = 66)) And (m_majorTgtVersion = 6 And m_minorTgtVersion = 1))) Then
            ' Same targets again, for 6.0.10 sources with builds 63 to 66 only.
            Range601063_601066 = 1
        End If

        If ((m_majorSrcVersion = 6 And m_minorSrcVersion = 0 And m_dbSrcVersion = 10 And m_buildIDSrc = 66 And m_majorTgtVersion = 6 And m_minorTgtVersion = 0 And m_dbTgtVersion = 11 And m_buildIDTgt >= 70) Or ((m_majorSrcVersion = 6 And m_minorSrcVersion = 0 And m_dbSrcVersion = 10 And m_buildIDSrc = 66) And (m_majorTgtVersion = 6 And m_minorTgtVersion = 1))) Then
            Range601066 = 1
        End If

        '--------------------------------------Range6129-------------------------------------
        '303: 6.2 GA release user defined buttons cab upgrade is dependent on 6.1.2.206.
        If ((m_majorSrcVersion = 6 And m_minorSrcVersion = 0 And m_dbSrcVersion >= 8 And m_buildIDSrc >= 22) And ((m_majorTgtVersion = 6 And m_minorTgtVersion = 1 And m_dbTgtVersion >= 2 And m_buildIDTgt >= 9)) Or (m_majorSrcVersion = 6 And m_minorSrcVersion = 1 And (m_dbSrcVersion <= 1 And m_buildIDSrc <= 8) And (m_majorTgtVersion = 6 And m_minorTgtVersion = 1 And m_dbTgtVersion >= 2 And m_buildIDTgt >= 9))) Then
            ' Source 6.0 with database version at least 8 and build at least 22, or 6.1 with
            ' database version at most 1 and build at most 8. The target must be 6.1 with database
            ' version at least 2 and build at least 9.
            Range6129 = 1
        End If
        '--------------------------------------Range61351-------------------------------------
        'BEGIN 6.1.2 GA - Based on DB Minor version in the Source/Target
        If ((m_majorSrcVersion = 6 And m_minorSrcVersion = 0 And m_majorTgtVersion = 6 And m_minorTgtVersion = 1) Or (m_majorSrcVersion = 6 And m_minorSrcVersion = 0 And m_majorTgtVersion = 6 And m_minorTgtVersion = 0) Or (m_majorSrcVersion = 6 And m_minorSrcVersion = 1 And m_majorTgtVersion = 6 And m_minorTgtVersion = 1)) Then
            ' Raised for 6.0 to 6.1, 6.0 to 6.0 and 6.1 to 6.1 conversions, whatever the database
            ' version or build.
            Range61351 = 1
        End If

        If ((m_majorSrcVersion = 6 And m_minorSrcVersion <= 3) Or (m_majorSrcVersion = 6 And m_minorSrcVersion = 3 And m_dbSrcVersion <= 7 And m_buildIDSrc < 76)) Then
            ' True for every 6.x source whose minor version is 3 or below.
            Range63776 = 1
        End If


        ApplyDeltas()

        If (m_bAbort) Then
            GoTo Cleanup
        End If

        SetStatus("Updating string table...")
        ' String and static tables are replaced after the deltas, so their final contents come
        ' from the language and flavor package databases.
        UpdateStringTable()
        SetStatus("Updating static tables...")
        UpdateStaticTables()

        Dim strWarning As String = ""
        Dim strWarningDetails As String = ""

        ' Shown only outside service mode, when the source is not platform 64 or is below major 4,
        ' and the target is major 4 or later. The first password flag that is True picks the text.
        If ((m_bInServiceMode = False) And ((m_iSrcProduct <> 64) Or (m_majorSrcVersion < 4)) And (m_majorTgtVersion >= 4)) Then

            strWarningDetails = ("Enhanced security is included in the Elderix 5000 Communications Platform " & CStr(m_majorTgtVersion) & "." & m_minorTgtVersion & " release.")

            If (m_bPasswordsBlank) Then
                strWarning = ("As part of this enhanced security, an account with the username ""admin"" has been created in the converted database.  Once this database has been restored on a system, you will need to use the ""admin"" username and default password to access DB Programming.")

            ElseIf (m_bPasswordsFirstEntry) Then
                strWarning = ("As part of this enhanced security, the administrator account in the converted database has been assigned the username ""admin"".  To access the converted database you will need to log in with the username ""admin"", and the password previously assigned to the administrator account.")

            ElseIf (m_bPasswordsAtLeastOneNotBlank) Then
                strWarning = ("As part of this enhanced security, the administrator account in the converted database has been assigned the username ""admin"".  To access the converted database you will need to log in with the username ""admin"", and the password previously assigned to the administrator account." & "&#x0a;" & "The remaining accounts have been assigned default usernames (e.g., ""user3"").  Please go to the System Accounts folder in DB Programming to modify these accounts and increase password strength where needed.")

            ElseIf (m_bPasswordsFirstBlank) Then
                strWarning = ("As part of this enhanced security, the administrator account in the converted database has been assigned the username ""admin"".  Once this database has been restored on a system, you will need to log in with the username ""admin"" and default password." & "&#x0a;" & "The remaining accounts have been assigned default usernames (e.g., ""user3"").  Please go to the System Accounts folder in DB Programming to modify these accounts and increase password strength where needed.")

            End If

            If (strWarning <> "") Then

                ' "&#x0a;" is the XML character reference for a line feed and is sent as literal
                ' text.
                WriteWarningToPipeAndLog(strWarningDetails & "&#x0a;" & strWarning & "&#x0a;" & "For more information, refer to the help files or documentation included with the product release.")

                m_bWarningOccured = True

            End If

        End If


' Reached after success and from every abort jump. Errors are still resumed here, so closing
' databases that are already closed does not stop the file swap.
Cleanup:

        m_dbSource.Close()

        m_dbTarget.Close()

        m_dbDefault.Close()
        Dim strOutput As String

        ' Whenever the converted file exists, the source is deleted and replaced by the converted
        ' file under the source's name with the converted file's extension. Example: C:\d\site.mdb
        ' with C:\d\converted.accdb gives C:\d\site.accdb. A failure here jumps to DBError, which
        ' skips the backup steps below.
        If File.Exists(m_strDestFilePath) Then
            On Error GoTo DBError
            File.Delete(m_strSourceFilePath)
            strOutput = Path.GetDirectoryName(m_strSourceFilePath) & "\" & Path.GetFileNameWithoutExtension(m_strSourceFilePath) & Path.GetExtension(m_strDestFilePath)
            File.Copy(m_strDestFilePath, strOutput, True)
            File.Delete(m_strDestFilePath)
        End If
        Dim strTarget As String
        Dim strBackup As String
        Dim strVersionRef As String

        strTarget = m_strDestFolder & "\" & m_strRootName & ".mdb"
        strBackup = m_strDestFolder & "\" & m_strRootName & ".mdb.bak"
        strVersionRef = m_strVersionFolder & "\version_ref.mdb"

        ' An old .mdb is moved to .mdb.bak only when no .mdb.bak exists yet, a .accdb.bak of the
        ' same root exists, and the .mdb is still present.
        If (File.Exists(strBackup) = False) Then
            If ((File.Exists(m_strDestFolder & "\" & m_strRootName & ".accdb.bak")) And (File.Exists(strTarget))) Then
                File.Move(strTarget, strBackup)
            End If
        End If

        ' version_ref.mdb from the version folder then takes the .mdb name. Without it, a leftover
        ' .mdb is deleted whenever a .accdb of the same root exists.
        If (File.Exists(strVersionRef)) Then
            File.Copy(strVersionRef, strTarget, True)
        Else
            If File.Exists(m_strDestFolder & "\" & m_strRootName & ".accdb") Then
                File.Delete(strTarget)
            End If
        End If

' Both the normal path and DBError arrive here. The log and the configuration form are shut down
' with errors resumed.
DBCopyRestore:
        On Error Resume Next
        'Turn off logging
        m_strLogFile = ""

        'Close the log file
        m_ioLogFile.Close()

        ' Finally, close the configuration form. Its default instance exists only if something
        ' created it, and testing it against Nothing creates none (frMain may be disposed by now).
        If frConfigure IsNot Nothing Then frConfigure.Close()

        'Flag this routine as done so that the timer will be stopped.
        m_bConvertDone = True
        ' m_bConvertDone is already True, so FormClosing lets this close through without a prompt.
        Me.Close()
        ' A Cancel closes the form inside IncrementProgress's DoEvents, which under Mono swallows the
        ' quit message, so the message loop would wait forever; the program ends here instead.
        End

        Exit Sub

PROC_ERR_LOGFILE:
        MsgBox("There was a problem opening the log file (ERROR " & Err.Number & "):" & vbCrLf & "Log file name is """ & m_strLogFile & """" & vbCrLf & Err.Description & vbCrLf & vbCrLf & "Conversion results will not be logged.", MsgBoxStyle.Critical, "Log File Error")
        m_strLogFile = ""
        ' The conversion goes on without a log.
        Resume PROC_EXIT_LOGFILE

DBError:
        MsgBox("Could not finish copy of converted database over original: " & Err.Description)
        Resume DBCopyRestore
    End Sub

    ''' <summary>
    ''' Replaces the whole StringTable in the target with the language table for the source country.
    ''' The rows are read straight from the language database through a Jet IN clause.
    ''' </summary>
    Private Sub UpdateStringTable()

        Dim strTargetSchema As String
        Dim strCurrentGroup As String

        Dim strTableName As String
        Dim strFieldToMatch As String
        Dim strValueToMatch As String

        Dim rsFP As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim rsDelete As Microsoft.Office.Interop.Access.Dao.Recordset
        'New code added to update String table during DB programming versions
        Dim strDBOutput As String
        Dim strLanguage As String

        IncrementProgress()
        ' The language database is looked for in the target version folder with the output's
        ' extension first, then as Languages.mdb two folders above the executable.
        strDBOutput = m_strVersionFolder & "\Languages" & Path.GetExtension(m_strDestFilePath)
        If (File.Exists(strDBOutput) = False) Then
            'Need to get it from the user folder
            strDBOutput = Path.GetDirectoryName(Path.GetDirectoryName(System.Windows.Forms.Application.ExecutablePath)) & "\Languages.mdb"
        End If

        If (File.Exists(strDBOutput) = False) Then
            HandleError("The language database is missing: " & strDBOutput)
            Exit Sub
        End If

        Try
            m_dbTarget.Execute("DELETE * FROM [StringTable]")

            ' Country code 1 selects LanguageUK. Every other code, including 2, 5 and 8, uses
            ' LanguageUS.
            strLanguage = IIf(m_nCountry = 0, "LanguageUS", IIf(m_nCountry = 1, "LanguageUK", "LanguageUS"))

            ' Single quotes in the path are doubled, so the path stays one quoted SQL literal.
            m_dbTarget.Execute("INSERT INTO StringTable SELECT * FROM " & strLanguage & " IN '" & Replace(strDBOutput, "'", "''") & "'")

        Catch ex As Exception
            HandleTryCatchException("Exception occurred copying string table from language database", ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Refills the target tables listed by a country query in the flavor package database. Each row
    ''' names a package table and a target table; the target table is emptied and then reloaded from
    ''' the package table.
    ''' </summary>
    Private Sub UpdateStaticTables()
        Dim str As String
        Dim strFP, strFlavorPackage As String
        Dim rsFP, rsTarget, rsSource As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim dbFP As Microsoft.Office.Interop.Access.Dao.Database
        Dim strSQL As String
        Dim strSourceTable, strUserTable As String
        Dim strDBOutput As String


        strDBOutput = m_strVersionFolder & "\FlavorPackage" & Path.GetExtension(m_strDestFilePath)

        ' A per-process copy in the local application data folder keeps concurrent runs apart. The
        ' copy is deleted after the loop.
        strFlavorPackage = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\FP" & Process.GetCurrentProcess.Id.ToString() & Path.GetExtension(m_strDestFilePath)

        If (File.Exists(strDBOutput) = False) Then
            HandleError("The flavor package database is missing: " & strDBOutput)
            Exit Sub
        End If


        Try

            File.Copy(strDBOutput, strFlavorPackage, True)

            ' Country code 1 uses the UK query; every other code uses the US query.
            strFP = IIf(m_nCountry = 0, "QueryFlavorUS_CClass", IIf(m_nCountry = 1, "QueryFlavorUK_CClass", "QueryFlavorUS_CClass"))

            ' The copy is opened shared, because its tables are read through the IN clause below
            ' while it is open.
            dbFP = DAODBEngine_definst.OpenDatabase(strFlavorPackage, False)
            rsFP = dbFP.OpenRecordset(strFP)

            ' Progress restarts here, with one step per listed table pair.
            pbOperation.Value = 0
            pbOperation.Maximum = rsFP.RecordCount

            While Not rsFP.EOF

                strSourceTable = rsFP.Fields("source_table").Value
                strUserTable = rsFP.Fields("user_table").Value

                If ((m_strLogFile) <> "") And (m_bVerbose) Then
                    m_ioLogFile.WriteLine("Updating status tables... " & strSourceTable & "-->" & strUserTable)
                End If

                'Step 1: Delete everything from the user table
                m_dbTarget.Execute("DELETE * FROM " & strUserTable)

                'Step 2: Copy data from source to target
                m_dbTarget.Execute("INSERT INTO " & strUserTable & " SELECT * FROM " & strSourceTable & " IN '" & Replace(strFlavorPackage, "'", "''") & "'")

                IncrementProgress()

                rsFP.MoveNext()

            End While

            rsFP.Close()

            dbFP.Close()

            File.Delete(strFlavorPackage)

        Catch ex As Exception
            HandleTryCatchException("Exception occurred copying static tables from flavor package database", ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Reads the source board type in slot 8 and checks that the requested hardware upgrade is
    ''' allowed from it. Any type not listed is accepted and flags m_bSourceIsElderix. A missing slot
    ''' 8 row returns False.
    ''' </summary>
    Private Function ConversionTypeIsValid() As Boolean

        Dim str As String
        Dim rs As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim rsInfo As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim nChassisTypeNum As Integer
        Dim bProcessingServer As Boolean
        Dim bProcessorExpansionCard As Boolean


        ConversionTypeIsValid = False ' default to invalid

        On Error GoTo ErrorHandler
        ' Only the board in slot 8 is read. If that row is missing, the result stays False.
        str = "SELECT * FROM [Boards] WHERE [slot_number] = 8"
        rs = m_dbSource.OpenRecordset(str, Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenSnapshot,
                                  Microsoft.Office.Interop.Access.Dao.RecordsetOptionEnum.dbReadOnly)


        If (Err.Number <> 0) Or (rs.EOF = True) Then
            Exit Function
        End If

        m_nSourceCPUType = rs.Fields("type_id").Value
        m_bSourceIsElderix = False

        Select Case m_nSourceCPUType

            ' Type 878 accepts every upgrade value, but 1 is turned into 0 here. That pair then
            ' runs no cabinet upgrade and skips voice mail analysis, which exits when the value is
            ' 0.
            Case 878

                If (m_nCabinetUpgrade = 1) Then
                    m_nCabinetUpgrade = 0
                End If
                ConversionTypeIsValid = True

            ' Types 879 and 990 accept every value except the ones they rule out: 879 rejects 1
            ' and 2, and 990 rejects 1, 2 and 3.
            Case 879

                If ((m_nCabinetUpgrade <> 1) And (m_nCabinetUpgrade <> 2)) Then
                    ConversionTypeIsValid = True
                End If

            Case 990

                If ((m_nCabinetUpgrade <> 1) And (m_nCabinetUpgrade <> 2) And (m_nCabinetUpgrade <> 3)) Then
                    ConversionTypeIsValid = True
                End If

            ' Types 4, 5, 6, 8, 9 and 10 each accept 0 and a fixed subset of 5 to 11, and type 11
            ' accepts only 0. Type 7 is not listed, so it falls to Case Else.
            Case 4
                If ((m_nCabinetUpgrade = 0) Or (m_nCabinetUpgrade = 5) Or (m_nCabinetUpgrade = 6) Or (m_nCabinetUpgrade = 7) Or (m_nCabinetUpgrade = 8) Or (m_nCabinetUpgrade = 9) Or (m_nCabinetUpgrade = 10) Or (m_nCabinetUpgrade = 11)) Then
                    ConversionTypeIsValid = True
                End If

            Case 5
                If ((m_nCabinetUpgrade = 0) Or (m_nCabinetUpgrade = 7) Or (m_nCabinetUpgrade = 9) Or (m_nCabinetUpgrade = 11)) Then
                    ConversionTypeIsValid = True
                End If

            Case 6
                If ((m_nCabinetUpgrade = 0) Or (m_nCabinetUpgrade = 7) Or (m_nCabinetUpgrade = 10) Or (m_nCabinetUpgrade = 11)) Then
                    ConversionTypeIsValid = True
                End If

            Case 8
                If ((m_nCabinetUpgrade = 0) Or (m_nCabinetUpgrade = 9) Or (m_nCabinetUpgrade = 10) Or (m_nCabinetUpgrade = 11)) Then
                    ConversionTypeIsValid = True
                End If

            Case 9
                If ((m_nCabinetUpgrade = 0) Or (m_nCabinetUpgrade = 11)) Then
                    ConversionTypeIsValid = True
                End If

            Case 10
                If ((m_nCabinetUpgrade = 0) Or (m_nCabinetUpgrade = 11)) Then
                    ConversionTypeIsValid = True
                End If

            Case 11
                If (m_nCabinetUpgrade = 0) Then
                    ConversionTypeIsValid = True
                End If

            ' Type 1270 is judged by chassis type and the two CPInformation flags. Chassis 0 with
            ' neither flag accepts every value, turning 1 into 0. Each added feature narrows the
            ' list, down to chassis 1 with both flags, which accepts only 0. Any other chassis
            ' value leaves the result False.
            Case 1270
                rsInfo = m_dbSource.OpenRecordset("CPInformation")
                nChassisTypeNum = rsInfo.Fields("chassis_type").Value
                bProcessingServer = rsInfo.Fields("processing_server").Value
                bProcessorExpansionCard = rsInfo.Fields("processor_expansion_card").Value
                rsInfo.Close()
                If ((nChassisTypeNum = 0) And (bProcessingServer = False) And (bProcessorExpansionCard = False)) Then
                    If (m_nCabinetUpgrade = 1) Then
                        m_nCabinetUpgrade = 0
                    End If
                    ConversionTypeIsValid = True
                ElseIf ((nChassisTypeNum = 0) And (bProcessingServer = False) And (bProcessorExpansionCard = True)) Then
                    If ((m_nCabinetUpgrade = 0) Or (m_nCabinetUpgrade = 7) Or (m_nCabinetUpgrade = 9) Or (m_nCabinetUpgrade = 11)) Then
                        ConversionTypeIsValid = True
                    End If
                ElseIf ((nChassisTypeNum = 0) And (bProcessingServer = True) And (bProcessorExpansionCard = False)) Then
                    If ((m_nCabinetUpgrade = 0) Or (m_nCabinetUpgrade = 7) Or (m_nCabinetUpgrade = 10) Or (m_nCabinetUpgrade = 11)) Then
                        ConversionTypeIsValid = True
                    End If
                ElseIf ((nChassisTypeNum = 0) And (bProcessingServer = True) And (bProcessorExpansionCard = True)) Then
                    If ((m_nCabinetUpgrade = 0) Or (m_nCabinetUpgrade = 11)) Then
                        ConversionTypeIsValid = True
                    End If
                ElseIf ((nChassisTypeNum = 1) And (bProcessingServer = False) And (bProcessorExpansionCard = False)) Then
                    If ((m_nCabinetUpgrade = 0) Or (m_nCabinetUpgrade = 9) Or (m_nCabinetUpgrade = 10) Or (m_nCabinetUpgrade = 11)) Then
                        ConversionTypeIsValid = True
                    End If
                ElseIf ((nChassisTypeNum = 1) And (bProcessingServer = False) And (bProcessorExpansionCard = True)) Then
                    If ((m_nCabinetUpgrade = 0) Or (m_nCabinetUpgrade = 11)) Then
                        ConversionTypeIsValid = True
                    End If
                ElseIf ((nChassisTypeNum = 1) And (bProcessingServer = True) And (bProcessorExpansionCard = False)) Then
                    If ((m_nCabinetUpgrade = 0) Or (m_nCabinetUpgrade = 11)) Then
                        ConversionTypeIsValid = True
                    End If
                ElseIf ((nChassisTypeNum = 1) And (bProcessingServer = True) And (bProcessorExpansionCard = True)) Then
                    If (m_nCabinetUpgrade = 0) Then
                        ConversionTypeIsValid = True
                    End If
                End If
            Case Else

                ConversionTypeIsValid = True
                m_bSourceIsElderix = True
        End Select

ProcExit:

        On Error Resume Next
        rs.Close()
        Exit Function

ErrorHandler:

        ' HandleException chooses between retrying the failing statement with Resume and leaving
        ' through ProcExit. ProcExit closes the recordset and returns whatever result was set.
        If (HandleException("ConversionTypeIsValid")) Then

            Resume

        Else
            Resume ProcExit
        End If


    End Function

    ''' <summary>
    ''' Maps the upgrade value to a chain of steps. 1 runs ConvertElderixToIT5K.Convert only; 2 adds
    ''' Perform5200To5400Upgrade; 3 adds Perform5400To5600Upgrade after that. 4, 5, 8 and 9 go
    ''' straight to Perform5000CPUpgrade, while 6, 7, 10 and 11 run Perform5400To5600Upgrade first.
    ''' Steps the source type already covers are skipped.
    ''' </summary>
    Private Sub PerformCabinetUpgrades()

        Dim bIsProcessingServer As Boolean
        Dim transferDB As Microsoft.Office.Interop.Access.Dao.Recordset

        ' Errors are resumed, so a failing step does not stop the chain. The m_bAbort checks
        ' between steps are what end it early.
        On Error Resume Next

        pbOperation.Value = 0

        Select Case m_nCabinetUpgrade
            Case 1

                SetStatus("Upgrading To Elderix CS-5200...")

                ' Each Maximum counts the steps of the chain about to run: GetOperations() for the
                ' conversion, fixed counts for the upgrade routines, and one final step.
                pbOperation.Maximum = ConvertElderixToIT5K.GetOperations() + 1
                ConvertElderixToIT5K.Convert()

            Case 2
                SetStatus("Upgrading To Elderix CS-5400...")
                ' A type 878 source skips the conversion and goes straight to the slot change.
                If (m_nSourceCPUType = 878) Then
                    pbOperation.Maximum = 2 + 1
                Else
                    pbOperation.Maximum = ConvertElderixToIT5K.GetOperations() + 2 + 1
                    ConvertElderixToIT5K.Convert()
                    If (m_bAbort) Then

                        Exit Sub
                    End If
                End If

                'Perform upgrade
                Perform5200To5400Upgrade()


            Case 3
                SetStatus("Upgrading To Elderix CS-5600...")
                ' A type 879 source needs only the 5400 to 5600 step, type 878 needs both
                ' routines, and any other type is converted first.
                If (m_nSourceCPUType = 879) Then
                    pbOperation.Maximum = 2 + 4 + 1
                ElseIf (m_nSourceCPUType = 878) Then
                    pbOperation.Maximum = 2 + 4 + 2 + 1

                    Perform5200To5400Upgrade()

                Else
                    pbOperation.Maximum = ConvertElderixToIT5K.GetOperations() + 2 + 6 + 1
                    ConvertElderixToIT5K.Convert()
                    If (m_bAbort) Then

                        Exit Sub
                    End If

                    Perform5200To5400Upgrade()
                    If (m_bAbort) Then

                        Exit Sub
                    End If
                End If
                'Perform upgrade
                Perform5400To5600Upgrade()

            Case 4
                SetStatus("Upgrading to 5000 CP CS Controller...")
                If ((m_nSourceCPUType = 878) Or (m_nSourceCPUType = 879)) Then
                    pbOperation.Maximum = 1
                Else
                    pbOperation.Maximum = ConvertElderixToIT5K.GetOperations() + 1
                    ConvertElderixToIT5K.Convert()
                    If (m_bAbort) Then
                        Exit Sub
                    End If
                End If

                ' The arguments are chassis type, power supply type, processing server and
                ' expansion card. Values 4 to 7 pass 0 and 0, and 8 to 11 pass 1 and 1. Values 6,
                ' 7, 10 and 11 set the processing server, and 5, 7, 9 and 11 set the expansion
                ' card.
                Perform5000CPUpgrade(0, 0, False, False)

            Case 5
                SetStatus("Upgrading to 5000 CP CS Controller...")
                If ((m_nSourceCPUType = 878) Or (m_nSourceCPUType = 879) Or (m_nSourceCPUType = 1270)) Then
                    pbOperation.Maximum = 1
                Else
                    pbOperation.Maximum = ConvertElderixToIT5K.GetOperations() + 1
                    ConvertElderixToIT5K.Convert()
                    If (m_bAbort) Then
                        Exit Sub
                    End If
                End If

                Perform5000CPUpgrade(0, 0, False, True)

            Case 6
                SetStatus("Upgrading to 5000 CP CS Controller...")
                If ((m_nSourceCPUType = 878) Or (m_nSourceCPUType = 879) Or (m_nSourceCPUType = 1270)) Then
                    pbOperation.Maximum = 2 + 4 + 2

                    Perform5400To5600Upgrade()

                ElseIf (m_nSourceCPUType = 990) Then
                    pbOperation.Maximum = 2
                Else
                    pbOperation.Maximum = ConvertElderixToIT5K.GetOperations() + 6 + 2
                    ConvertElderixToIT5K.Convert()
                    If (m_bAbort) Then
                        Exit Sub
                    End If
                    Perform5400To5600Upgrade()
                    If (m_bAbort) Then
                        Exit Sub
                    End If
                End If

                Perform5000CPUpgrade(0, 0, True, False)

            Case 7
                SetStatus("Upgrading to 5000 CP CS Controller...")
                If ((m_nSourceCPUType = 878) Or (m_nSourceCPUType = 879)) Then
                    pbOperation.Maximum = 2 + 4 + 2

                    Perform5400To5600Upgrade()

                ElseIf (m_nSourceCPUType = 990) Then
                    pbOperation.Maximum = 2
                ElseIf (m_nSourceCPUType = 1270) Then
                    ' A type 1270 source that already has a processing server skips the 5400 to
                    ' 5600 step. Without one, that step runs first.
                    transferDB = m_dbSource.OpenRecordset("CPInformation")
                    bIsProcessingServer = transferDB.Fields("processing_server").Value
                    If (bIsProcessingServer) Then
                        pbOperation.Maximum = 2
                    Else
                        pbOperation.Maximum = 2 + 4 + 2

                        Perform5400To5600Upgrade()
                    End If
                Else
                    pbOperation.Maximum = ConvertElderixToIT5K.GetOperations() + 6 + 2
                    ConvertElderixToIT5K.Convert()
                    If (m_bAbort) Then
                        Exit Sub
                    End If
                    Perform5400To5600Upgrade()
                    If (m_bAbort) Then
                        Exit Sub
                    End If
                End If

                Perform5000CPUpgrade(0, 0, True, True)

            Case 8
                SetStatus("Upgrading to 5000 CP HX Controller...")
                If ((m_nSourceCPUType = 878) Or (m_nSourceCPUType = 879) Or (m_nSourceCPUType = 1270)) Then
                    pbOperation.Maximum = 1
                Else
                    pbOperation.Maximum = ConvertElderixToIT5K.GetOperations() + 1
                    ConvertElderixToIT5K.Convert()
                    If (m_bAbort) Then
                        Exit Sub
                    End If
                End If

                Perform5000CPUpgrade(1, 1, False, False)

            Case 9
                SetStatus("Upgrading to 5000 CP HX Controller...")
                If ((m_nSourceCPUType = 878) Or (m_nSourceCPUType = 879) Or (m_nSourceCPUType = 1270)) Then
                    pbOperation.Maximum = 1
                Else
                    pbOperation.Maximum = ConvertElderixToIT5K.GetOperations() + 1
                    ConvertElderixToIT5K.Convert()
                    If (m_bAbort) Then
                        Exit Sub
                    End If
                End If

                Perform5000CPUpgrade(1, 1, False, True)

            Case 10
                SetStatus("Upgrading to 5000 CP HX Controller...")

                If ((m_nSourceCPUType = 878) Or (m_nSourceCPUType = 879)) Then
                    pbOperation.Maximum = 2 + 4 + 2

                    'Perform upgrade
                    Perform5400To5600Upgrade()

                ElseIf (m_nSourceCPUType = 990) Then
                    pbOperation.Maximum = 2
                ElseIf (m_nSourceCPUType = 1270) Then
                    transferDB = m_dbSource.OpenRecordset("CPInformation")
                    bIsProcessingServer = transferDB.Fields("processing_server").Value
                    If (bIsProcessingServer) Then
                        pbOperation.Maximum = 2
                    Else
                        pbOperation.Maximum = 2 + 4 + 2

                        'Perform upgrade
                        Perform5400To5600Upgrade()
                    End If
                Else
                    pbOperation.Maximum = ConvertElderixToIT5K.GetOperations() + 6 + 2
                    ConvertElderixToIT5K.Convert()
                    If (m_bAbort) Then
                        Exit Sub
                    End If

                    'Perform upgrade
                    Perform5400To5600Upgrade()

                    If (m_bAbort) Then
                        Exit Sub
                    End If
                End If

                'Perform upgrade
                Perform5000CPUpgrade(1, 1, True, False)

            Case 11

                SetStatus("Upgrading to 5000 CP HX Controller...")

                If ((m_nSourceCPUType = 878) Or (m_nSourceCPUType = 879)) Then
                    pbOperation.Maximum = 2 + 4 + 2

                    'Perform upgrade
                    Perform5400To5600Upgrade()

                ElseIf (m_nSourceCPUType = 990) Then
                    pbOperation.Maximum = 2
                ElseIf (m_nSourceCPUType = 1270) Then
                    transferDB = m_dbSource.OpenRecordset("CPInformation")
                    bIsProcessingServer = transferDB.Fields("processing_server").Value
                    If (bIsProcessingServer) Then
                        pbOperation.Maximum = 2
                    Else
                        pbOperation.Maximum = 2 + 4 + 2

                        'Perform upgrade
                        Perform5400To5600Upgrade()
                    End If
                Else
                    pbOperation.Maximum = ConvertElderixToIT5K.GetOperations() + 6 + 2
                    ConvertElderixToIT5K.Convert()
                    If (m_bAbort) Then
                        Exit Sub
                    End If

                    'Perform upgrade
                    Perform5400To5600Upgrade()

                    If (m_bAbort) Then
                        Exit Sub
                    End If
                End If

                'Perform upgrade
                Perform5000CPUpgrade(1, 1, True, True)
        End Select

    End Sub

    ''' <summary>
    ''' Writes the chassis, power supply and two feature flags into every CPInformation row and sets
    ''' board 8 to the new controller type. It adds an IP board in slot 9 unless the board there is
    ''' type 845. The Booleans concatenate as True or False, which Jet SQL accepts as literals.
    ''' </summary>
    Private Sub Perform5000CPUpgrade(ByRef yChassisType As Byte, ByRef yPowerSupply As Byte, ByRef bProcessingServer As Boolean, ByRef bProcessorExpansionCard As Boolean)
        ' lets check for some error handling
        On Error GoTo ErrorHandler
        Dim rs As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim str, strBoardsTable, strTemp As String
        Dim cpu As Short

        str = "UPDATE [CPInformation] SET [chassis_type] = " & yChassisType
        m_dbTarget.Execute(str)

        str = "UPDATE [CPInformation] SET [power_supply_type] = " & yPowerSupply
        m_dbTarget.Execute(str)

        str = "UPDATE [CPInformation] SET [processing_server] = " & bProcessingServer
        m_dbTarget.Execute(str)

        str = "UPDATE [CPInformation] SET [processor_expansion_card] = " & bProcessorExpansionCard
        m_dbTarget.Execute(str)

        strBoardsTable = "UPDATE Boards SET type_id = " & VB.Format("0", 1270) & " WHERE slot_number = 8"
        m_dbTarget.Execute(strBoardsTable)

        strTemp = "SELECT type_id FROM Boards WHERE slot_number = 9"

        rs = m_dbTarget.OpenRecordset(strTemp)

        ' If slot 9 has no row at all, no IP board is added.
        If (Not rs.EOF) Then
            cpu = rs.Fields("type_id").Value
            If (cpu <> 845) Then
                InsertIPBoard(9)
            End If
        End If

        rs.Close()

        rs = Nothing

        ' Target strings of at least "50", compared as text, get a mailbox limit of 250 on the
        ' first MetaDatabaseAVDAP row, but only when a processing server is present.
        If (m_strTgtVersion >= "50") Then
            Dim bytProcMailboxLimitChange As Integer
            If (bProcessingServer) Then
                bytProcMailboxLimitChange = 250
                Dim rsTarget As Microsoft.Office.Interop.Access.Dao.Recordset
                rsTarget = m_dbTarget.OpenRecordset("MetaDatabaseAVDAP")
                If (Not rsTarget.EOF) And (Not rsTarget.BOF) Then
                    rsTarget.Edit()
                    rsTarget.Fields("uvm_enhanced_email_synchronization_mailbox_limit").Value = bytProcMailboxLimitChange
                    rsTarget.Update()
                    rsTarget.Close()
                End If
            End If
        End If

        IncrementProgress()

ProcExit:

        On Error Resume Next
        Exit Sub

ErrorHandler:

        If (HandleException("UpdateCPInfoForPlatform")) Then

            Resume

        Else
            Resume ProcExit
        End If


    End Sub

    ''' <summary>
    ''' Changes board 8 to type 879 and adds an IP board in slot 9. IP channels are rebalanced only
    ''' when both the source and the target major versions are below 2. It makes two progress steps.
    ''' </summary>
    Private Sub Perform5200To5400Upgrade()

        Const nNewSlot As Short = 9

        Dim nChannelsWithPVC As Short
        Dim nNewIPEndpointChannels As Short
        Dim nExtraFaxChannels As Short
        Dim str As String

        ' lets check for some error handling
        On Error GoTo ErrorHandler

        'Step 1:  Set IP board type (based on model); remove CODEC
        str = "UPDATE [Boards] SET [type_id] = " & 879 & " WHERE [slot_number] = 8"
        m_dbTarget.Execute(str)

        'Insert the new board
        InsertIPBoard(nNewSlot)

        'IP Fax is now IP Endpoint, so no need to convert data

        '---------------------------------------------------------------------
        ' Load the VoIP/IP Fax resources for 'nNewSlot'
        '---------------------------------------------------------------------

        IncrementProgress()

        If ((m_majorTgtVersion < 2) And (m_majorSrcVersion < 2)) Then
            ' A value of -1 means the source has no IPChannelAllocations row, and then no channel
            ' change is made.
            nChannelsWithPVC = GetIPResourceAllocations("ip_networking_channels")

            If (nChannelsWithPVC <> -1) Then

                'Channel count 3 was introduced as an intermediate for the 2.1.0 releases, but is invalid for 2.2.0 onwards
                If (nChannelsWithPVC = 3) Then
                    str = "UPDATE [IPChannelAllocations] SET [ip_networking_channels] = " & 6
                    m_dbTarget.Execute(str)
                    nChannelsWithPVC = 6
                End If

                nNewIPEndpointChannels = GetIPResourceAllocations("ip_fax_channels")

                ' Fax channels count double up to 14, and each fax channel beyond 14 counts once.
                ' Example: 6 networking and 10 fax channels give 120 - 6 - 20 = 94 endpoint
                ' channels; 16 fax channels give 28 + 2 = 30 and 120 - 6 - 30 = 84.
                If (nNewIPEndpointChannels < 14) Then
                    nNewIPEndpointChannels = (nNewIPEndpointChannels * 2)
                Else
                    nExtraFaxChannels = nNewIPEndpointChannels - 14
                    nNewIPEndpointChannels = 28 + nExtraFaxChannels
                End If

                nNewIPEndpointChannels = 120S - nChannelsWithPVC - nNewIPEndpointChannels

                str = "UPDATE [IPChannelAllocations] SET [ip_endpoint_channels] = " & nNewIPEndpointChannels
                m_dbTarget.Execute(str)
            End If

        End If
        IncrementProgress()

ProcExit:

        On Error Resume Next
        Exit Sub

ErrorHandler:

        If (HandleException("Perform5200To5400Upgrade")) Then

            Resume

        Else
            Resume ProcExit
        End If


    End Sub

    ''' <summary>
    ''' Changes board 8 to type 990, moves port and password settings into IPSSettings, and applies
    ''' the choices recorded by AnalyzeVoiceMail. It makes six progress steps.
    ''' </summary>
    Private Sub Perform5400To5600Upgrade()

        ' lets check for some error handling
        On Error GoTo ErrorHandler
        Dim rs, rsSourceDB, rsTargetDB As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim rsNew As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim rsTarget As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim str As String
        Dim fldSourceMetaDB As Microsoft.Office.Interop.Access.Dao.Field

        'Step 1: Set IP board type (based on model)
        str = "UPDATE [Boards] SET [type_id] = " & 990 & " WHERE [slot_number] = 8"
        m_dbTarget.Execute(str)

        IncrementProgress()

        '---------------------------------------------------------------------
        'Add default IP settings
        str = "SELECT * FROM [IPSSettings]"
        rsNew = m_dbTarget.OpenRecordset(str)
        '----------
        If (rsNew.EOF) Then
            ' An empty IPSSettings table gets one row with ID 1, so the edits below have a row to
            ' change.
            rsNew.AddNew()

            'Initialize to defaults; essentially copied from \charmrom\cpdatab\facility.asm
            rsNew.Fields("ips_setting_id").Value = 1

            rsNew.Update()
        End If

        rsNew.Close()

        ' The port settings are copied from the first CpcIPPorts row, if that row exists.
        rsNew = m_dbTarget.OpenRecordset("IPSSettings")
        rsTarget = m_dbTarget.OpenRecordset("CpcIPPorts")

        If (rsTarget.EOF = False) Then
            rsTarget.Edit()
            rsNew.Edit()
            rsNew.Fields("ips_listening_port").Value = rsTarget.Fields("listening_port").Value
            rsNew.Fields("ips_web_listening_port").Value = rsTarget.Fields("web_listening_port").Value
            rsNew.Fields("ips_web_server").Value = rsTarget.Fields("web_server").Value
            rsNew.Fields("ips_ssh_server_port").Value = rsTarget.Fields("ssh_server_port").Value
            rsNew.Fields("ips_enable_ssh_server").Value = rsTarget.Fields("enable_ssh_server").Value
            rsNew.Update()

        End If

        rsTarget.Close()

        '---------------------------------------------------------------------
        rsSourceDB = m_dbTarget.OpenRecordset("CPInformation")

        ' The password is taken from the target's first CPInformation row.
        If Not (rsSourceDB.EOF) Then
            rsNew.Edit()
            rsNew.Fields("ips_web_ssh_password").Value = rsSourceDB.Fields("ip_ports_password").Value
            rsNew.Update()
        End If

        rsSourceDB.Close()

        ' Set by AnalyzeVoiceMail when the user accepted the default hostname.
        If (m_bDefaultHostnameAndDHCP) Then
            rsNew.Edit()
            rsNew.Fields("ips_hostname").Value = "IT-5000"
            rsNew.Update()
        End If

        rsNew.Close()

        IncrementProgress()

        Dim rsVersionAVDAP As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim rsAVDAP As Microsoft.Office.Interop.Access.Dao.Recordset

        rsVersionAVDAP = m_dbTarget.OpenRecordset("VersionAVDAP")
        rsVersionAVDAP.Edit()
        ' OS value 5 becomes 6. voice_mail_type 5 likewise becomes 6 just below.
        If (rsVersionAVDAP.Fields("OS").Value = "5") Then
            rsVersionAVDAP.Fields("OS").Value = "6"
        End If
        rsVersionAVDAP.Update()
        rsVersionAVDAP.Close()


        'Modify VM setting from embedded to SMTP
        rsAVDAP = m_dbTarget.OpenRecordset("AVDAP")
        rsAVDAP.Edit()
        If (rsAVDAP.Fields("voice_mail_type").Value = "5") Then
            rsAVDAP.Fields("voice_mail_type").Value = 6
        End If
        rsAVDAP.Update()
        rsAVDAP.Close()

        ' Set by AnalyzeVoiceMail when the user chose to turn SMTP off. It clears email_system on
        ' the first AVDAPInformation row.
        If (m_bDefaultEmailSystem) Then
            rsNew = m_dbTarget.OpenRecordset("AVDAPInformation")

            If Not (rsNew.EOF) Then
                rsNew.Edit()
                rsNew.Fields("email_system").Value = 0
                rsNew.Update()
                rsNew.Close()
            End If
        End If

        'Default all_ring_hg_setup_request_priority_threshold to 30 as part of the upgrade
        IncrementProgress()
        Dim rsFlags As Microsoft.Office.Interop.Access.Dao.Recordset
        rsFlags = m_dbTarget.OpenRecordset("Flags")
        If rsFlags.Fields("all_ring_hg_setup_request_priority_threshold").Value < 30 Then
            rsFlags.Edit()
            rsFlags.Fields("all_ring_hg_setup_request_priority_threshold").Value = 30
            rsFlags.Update()
        End If
        rsFlags.Close()
        IncrementProgress()

        rsAVDAP = m_dbTarget.OpenRecordset("AVDAP")
        ' The recording codec is set to 10 only when the first AVDAP row is enabled and the target
        ' major version is 3 or later.
        If (rsAVDAP.Fields("enable_flag").Value = True) Then
            If (m_majorTgtVersion >= 3) Then
                rsAVDAP = m_dbTarget.OpenRecordset("AVDAPInformation")
                rsAVDAP.Edit()
                rsAVDAP.Fields("recording_codec").Value = 10
                rsAVDAP.Update()
                rsAVDAP.Close()
            End If
        End If
        IncrementProgress()

        rs = m_dbTarget.OpenRecordset("IPChannelAllocations")
        ' Networking channels are raised to at least 6; larger values are kept.
        If rs.Fields("ip_networking_channels").Value < 6 Then
            rs.Edit()
            rs.Fields("ip_networking_channels").Value = 6
            rs.Update()
        End If
        rs.Close()

        rsSourceDB = m_dbSource.OpenRecordset("SELECT * FROM MetaDatabase")
        rsTargetDB = m_dbTarget.OpenRecordset("SELECT * FROM MetaDatabase")

        ' The source's socket_max_level2_oai is checked only if that field exists. A value of 100
        ' or more sets the target to 250; smaller values leave the target unchanged.
        If Not (rsSourceDB.EOF) And Not (rsTargetDB.EOF) Then
            For Each fldSourceMetaDB In rsSourceDB.Fields
                If (fldSourceMetaDB.Name = "socket_max_level2_oai") Then
                    'Change the default value for socket_max_level2_oai to the value 250 if the source value is 100 or more
                    If (rsSourceDB.Fields("socket_max_level2_oai").Value >= 100) Then
                        rsTargetDB.Edit()
                        rsTargetDB.Fields("socket_max_level2_oai").Value = 250
                        rsTargetDB.Update()
                    End If
                    Exit For
                End If
            Next
        End If
        rsSourceDB.Close()
        rsTargetDB.Close()
        IncrementProgress()

ProcExit:
        On Error Resume Next
        rsTarget.Close()
        Exit Sub

ErrorHandler:

        If (HandleException("Perform5400To5600Upgrade")) Then

            Resume

        Else
            Resume ProcExit
        End If


    End Sub

    Private Sub ApplyDeltas()

        Dim colTemp As Collection
        Dim bAddOp As Boolean
        Dim bMustPerform As Boolean
        Dim nMaj, nMin, nDB, nBuild, nStartMajorVersion, nStartMinorVersion, nStartDBVersion, nStartBuild As Integer
        Dim nTotalOps As Short : nTotalOps = 0
        Dim op As Object
        Dim strVersion As String

        colTemp = New Collection

        bAddOp = False
        bMustPerform = False

        For Each op In m_colDelta.Item(m_strCountry)
            nMaj = op.PertainsToMajorVersion
            nMin = op.PertainsToMinorVersion
            nDB = op.PertainsToDatabaseVersion
            nBuild = op.PertainsToBuildID

            bAddOp = CompareDeltaToSource(nMaj, nMin, nDB, nBuild)

            If (bAddOp) Then
                strVersion = op.PertainsToVersion
                'Check if the delta is range based like 5.2.x.xxx-5.2.13.xxx
                If (strVersion.Contains("-")) Then
                    'Change the start range from 5-2-x to 5-2-13
                    nStartMajorVersion = op.StartsWithMajorVersion
                    nStartMinorVersion = op.StartsWithMinorVersion
                    nStartDBVersion = op.StartsWithDatabaseVersion
                    nStartBuild = op.StartsWithBuildID
                    ' For a range delta, the PertainsTo version is checked against the source and
                    ' the StartsWith version against the target. A range that overlaps the upgrade
                    ' path is therefore applied even if its end lies past the target.
                    bMustPerform = CompareDeltaToTarget(nStartMajorVersion, nStartMinorVersion, nStartDBVersion, nStartBuild)
                Else
                    bMustPerform = CompareDeltaToTarget(nMaj, nMin, nDB, nBuild)
                End If
            End If

            If (bAddOp = True And bMustPerform = True) Then
                colTemp.Add(op)
                nTotalOps = nTotalOps + op.NumOperations
            Else
            End If
        Next

        If (colTemp.Count > 0) Then
            SetStatus("Applying deltas...")
            pbOperation.Value = 0
            ' The maximum is the sum of NumOperations over the selected deltas, plus one.
            pbOperation.Maximum = nTotalOps + 1

            For Each op In colTemp
                SetStatus("Applying deltas... " & op.PertainsToVersion)
                op.ApplyTo(m_dbSource, m_dbTarget, Me)
                If (m_bAbort) Then
                    Exit For
                End If
            Next
        End If

    End Sub
    ''' <summary>
    ''' Copies every row of each queued source table into the target table of the same name, field
    ''' by field, through FieldBinding objects built once per table. Tables missing from the target
    ''' are skipped, and the progress bar is advanced by their RecordCount.
    ''' </summary>
    Private Sub TransferData()

        Dim colBindings As Collection
        Dim binding As FieldBinding
        Dim sourceField, targetField As Microsoft.Office.Interop.Access.Dao.Field
        Dim nTotalRecords As Integer
        Dim rsTarget As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim i As Short
        Dim rsDB As Microsoft.Office.Interop.Access.Dao.Recordset
        rsTarget = Nothing
        nTotalRecords = 0

        Err.Clear()

        ' Errors are resumed. Err.Number after each lookup decides whether a table or field has a
        ' match in the target.
        On Error Resume Next

        For i = 1 To m_colTransfer.Count

            Dim sourceTable, targetTable As Microsoft.Office.Interop.Access.Dao.TableDef

            sourceTable = Nothing
            sourceTable = m_colTransfer.Item(i)

            Err.Clear()

            rsDB = sourceTable.OpenRecordset()
            If (Err.Number = 0) Then

                targetTable = Nothing
                targetTable = m_dbTarget.TableDefs(sourceTable.Name)

                If ((m_strLogFile) <> "") And (m_bVerbose) Then
                    m_ioLogFile.WriteLine("Transferring Data... " & sourceTable.Name)
                End If

                If (Err.Number = 0) Then
                    rsTarget = targetTable.OpenRecordset()
                End If

                If (Err.Number <> 0) Then
                    Err.Clear()
                    pbOperation.Value = pbOperation.Value + sourceTable.RecordCount
                    System.Windows.Forms.Application.DoEvents()
                Else
                    colBindings = Nothing
                    colBindings = New Collection

                    ' Source fields with no target field of the same name are dropped. The one
                    ' exception is system_forwarding_path_id, which is bound to
                    ' forwarding_path_id.
                    For Each sourceField In rsDB.Fields
                        targetField = rsTarget.Fields(sourceField.Name)

                        If (Err.Number = 0) Then
                            binding = New FieldBinding
                            binding.Initialize(sourceField, targetField)
                            colBindings.Add(binding)
                            binding = Nothing
                        Else
                            Err.Clear()

                            If (sourceField.Name = "system_forwarding_path_id") Then
                                targetField = rsTarget.Fields("forwarding_path_id")
                                If (Err.Number = 0) Then
                                    binding = New FieldBinding
                                    binding.Initialize(sourceField, targetField)
                                    colBindings.Add(binding)
                                    binding = Nothing
                                Else
                                    Err.Clear()
                                End If
                            End If
                        End If
                    Next

                    ' Each source row becomes one new target row. Only the bound fields are set;
                    ' every other target field keeps the value AddNew gives it.
                    While Not (rsDB.EOF)

                        rsTarget.AddNew()

                        For Each binding In colBindings
                            binding.TransferData()
                        Next

                        rsTarget.Update()

                        rsDB.MoveNext()

                        nTotalRecords = nTotalRecords + 1

                        ' One progress step per row, matching the row total that PerformPTPs
                        ' returned.
                        IncrementProgress()

                        If (m_bAbort) Then

                            Exit Sub
                        End If

                    End While

                    rsTarget.Close()

                    rsTarget = Nothing
                End If

                rsDB.Close()

                rsDB = Nothing
            Else
                Err.Clear()
                pbOperation.Value = pbOperation.Value + sourceTable.RecordCount
            End If

        Next
    End Sub

    ''' <summary>
    ''' Returns the number of IP resource allocations for the specified IP resource type.  This function assumes that the source product is the Elderix.
    ''' </summary>
    ''' <param name="strResourceType">The IP resource type</param>
    ''' <returns>The number of IP resource allocations for the specified IP resource type in the source database</returns>
    ''' <remarks></remarks>
    Public Function GetIPResourceAllocations(ByRef strResourceType As String) As Short

        ' Returns -1 when the table cannot be opened or has no rows. Otherwise it returns the
        ' named field from the first row.
        On Error Resume Next

        Dim rsDB As Microsoft.Office.Interop.Access.Dao.Recordset

        GetIPResourceAllocations = -1

        rsDB = m_dbSource.OpenRecordset("Select * From IPChannelAllocations", Microsoft.Office.Interop.Access.Dao.RecordsetTypeEnum.dbOpenSnapshot,
                                        Microsoft.Office.Interop.Access.Dao.RecordsetOptionEnum.dbReadOnly)

        If ((Err.Number = 0) And (Not rsDB.EOF)) Then
            GetIPResourceAllocations = rsDB.Fields(strResourceType).Value
            rsDB.Close()
        End If

    End Function

    ''' <summary>
    ''' Runs only for a hardware upgrade on sources whose VersionAVDAP os is 5 or 6 and whose
    ''' email_system is 3. It asks the user and records the answer as m_bDefaultHostnameAndDHCP,
    ''' m_bDefaultEmailSystem or m_bAbort; it writes nothing to a database.
    ''' </summary>
    Private Sub AnalyzeVoiceMail()

        Dim rsSource As Microsoft.Office.Interop.Access.Dao.Recordset
        Dim strHostname As String

        If (m_nCabinetUpgrade = 0) Then
            Exit Sub
        End If

        On Error GoTo ErrorHandler

        rsSource = m_dbSource.OpenRecordset("VersionAVDAP")

        If ((rsSource.Fields("os").Value = 5) Or (rsSource.Fields("os").Value = 6)) Then

            rsSource.Close()
            rsSource = m_dbSource.OpenRecordset("AVDAPInformation")

            If (rsSource.Fields("email_system").Value = 3) Then

                ' Sources whose product bits are not 64 are always prompted, because the default
                ' IP settings they receive have a blank hostname.
                If (m_iSrcProduct <> 64) Then

                    If (MsgBox("The default IP settings for the 5000 CP do not support the current Voice Mail and Email System types. " & _
                               "For embedded (basic) voice mail with SMTP, a hostname must be defined and either DHCP must be enabled " & _
                               "or a DNS search list and IP address must be defined. DHCP is enabled by default, but the hostname is blank." & vbCrLf & vbCrLf & _
                               "For now, would you like to set the hostname to IT-5000?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes) Then

                        m_bDefaultHostnameAndDHCP = True

                    Else

                        If (MsgBox("Because the IP Settings will not support " & _
                                   "Unified Voice Messaging with SMTP, you must either turn off SMTP or abort the conversion." & _
                                   vbCrLf & vbCrLf & _
                                   "Click OK to turn of SMTP or Cancel to abort the conversion.", MsgBoxStyle.OkCancel) = MsgBoxResult.Ok) Then

                            m_bDefaultEmailSystem = True

                        Else
                            m_bAbort = True

                        End If

                    End If

                Else

                    ' Other sources are prompted only if their current IP settings fail the test
                    ' below. Upgrade value 3 always prompts.
                    If (m_nCabinetUpgrade <> 3) Then
                        rsSource.Close()
                        rsSource = m_dbSource.OpenRecordset("CpcIPPorts")

                        If (IsDBNull(rsSource.Fields("hostname").Value) = True) Then
                            strHostname = ""
                        Else
                            strHostname = rsSource.Fields("hostname").Value
                        End If

                        ' The settings fail when the hostname is null or empty, or when DHCP is
                        ' off and either there is no DNS search list or the primary DNS address is
                        ' all zeros in either written form.
                        If ((strHostname = "") Or _
                            ((Not (rsSource.Fields("ip_address_assignment_dhcp").Value)) And ((rsSource.Fields("dns_search_list").Value = 0) Or (rsSource.Fields("primary_dns_ip_address").Value = "0.0.0.0") Or (rsSource.Fields("primary_dns_ip_address").Value = "000.000.000.000")))) Then

                            If (MsgBox("The current IP Settings do not support the current Voice Mail and Email System types. " & _
                                       "For embedded (basic) voice mail with SMTP, a hostname must be defined and either DHCP must be enabled " & _
                                       "or a DNS search list and IP address must be defined. " & vbCrLf & vbCrLf & _
                                       "For now, would you like to set the hostname to IT-5000 and turn on DHCP?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes) Then

                                m_bDefaultHostnameAndDHCP = True

                            Else

                                If (MsgBox("Because the IP Settings will not support " & _
                                           "Unified Voice Messaging with SMTP, you must either turn off SMTP or abort the conversion." & _
                                           vbCrLf & vbCrLf & _
                                           "Click OK to turn of SMTP or Cancel to abort the conversion.", MsgBoxStyle.OkCancel) = MsgBoxResult.Ok) Then

                                    m_bDefaultEmailSystem = True

                                Else
                                    m_bAbort = True

                                End If

                            End If
                        End If
                    Else

                        'Processing Server
                        If (MsgBox("The default IP settings for the Processing Server do not support the current Voice Mail and Email System types. " & _
                                   "For embedded (basic) voice mail with SMTP, a hostname must be defined and either DHCP must be enabled " & _
                                   "or a DNS search list and IP address must be defined. DHCP is enabled by default, but the hostname is blank." & vbCrLf & vbCrLf & _
                                   "For now, would you like to set the hostname to IT-5000?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes) Then

                            m_bDefaultHostnameAndDHCP = True
                        Else
                            If (MsgBox("Because the IP Settings will not support " & _
                                      "Unified Voice Messaging with SMTP, you must either turn off SMTP or abort the conversion." & _
                                      vbCrLf & vbCrLf & _
                                       "Click OK to turn of SMTP or Cancel to abort the conversion.", MsgBoxStyle.OkCancel) = MsgBoxResult.Ok) Then

                                m_bDefaultEmailSystem = True
                            Else
                                m_bAbort = True

                            End If
                        End If
                    End If
                End If
            End If
        End If

ProcExit:

        On Error Resume Next
        rsSource.Close()
        Exit Sub

ErrorHandler:

        If (HandleException("AnalyzeVoiceMail")) Then

            Resume

        Else
            Resume ProcExit
        End If


    End Sub
    ''' <summary>
    ''' Returns the Default Database Path based on the target version and country.
    ''' </summary>
    ''' <remarks></remarks>
    Private Function GetDatabasePath() As String
        Dim strKeyCode As String
        Dim strPath As String
        Dim nDotPos As Integer
        Dim nVersion As Integer
        Dim strBaseKey As String
        Dim strDatabasePath As String = ""
        GetDatabasePath = Nothing
        strPath = Nothing

        ' Extract the major version element
        nDotPos = InStr(m_strTargetVersion, ".")
        nVersion = CInt(m_strTargetVersion.Substring(0, nDotPos - 1))

        If (nVersion < 4) Then
            strBaseKey = "CallaTor\CS5000\Versions"
        Else
            strBaseKey = "CallaTor\CS5000\Versions_4_0_Plus"
        End If

        ' The 32-bit registry view under Wow6432Node is tried first, then the native key. The
        ' CLSID found there is looked up for its Database Path value, again Wow6432Node first.
        ' Nothing is returned if no key is found.
        strDatabasePath = "HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\" & strBaseKey & "\" & m_strTargetVersion

        strKeyCode = My.Computer.Registry.GetValue(strDatabasePath, "CLSID", Nothing)

        If (strKeyCode IsNot Nothing) Then

            strPath = My.Computer.Registry.GetValue("HKEY_CLASSES_ROOT\Wow6432Node\CLSID\" + strKeyCode, "Database Path", Nothing)

            If (strPath = Nothing) Then
                strPath = My.Computer.Registry.GetValue("HKEY_CLASSES_ROOT\CLSID\" + strKeyCode, "Database Path", Nothing)
            End If
        Else
            strDatabasePath = "HKEY_LOCAL_MACHINE\SOFTWARE\" & strBaseKey & "\" & m_strTargetVersion
            strKeyCode = My.Computer.Registry.GetValue(strDatabasePath, "CLSID", Nothing)

            If (strKeyCode IsNot Nothing) Then

                strPath = My.Computer.Registry.GetValue("HKEY_CLASSES_ROOT\Wow6432Node\CLSID\" + strKeyCode, "Database Path", Nothing)

                If (strPath = Nothing) Then
                    strPath = My.Computer.Registry.GetValue("HKEY_CLASSES_ROOT\CLSID\" + strKeyCode, "Database Path", Nothing)
                End If

            End If
        End If

        GetDatabasePath = strPath

    End Function
    ''' <summary>
    ''' Opens the default database programming database.
    ''' </summary>
    ''' <returns>Returns true if the database was successfully opened.  Otherwise, returns false.  If false, a crash is guaranteed.</returns>
    ''' <remarks></remarks>
    Private Function OpenDefaultDatabase() As Boolean
        Dim strPath As String
        m_strTempDefaultFilePath = String.Empty
        On Error GoTo DefaultError

        ' If GetDatabasePath returns Nothing, control falls through to DefaultError with no error
        ' set. The message then carries an empty exception detail, and the function returns False.
        strPath = GetDatabasePath()
        If (Not (strPath) Is Nothing) Then
            Dim nDotPos As Integer
            Dim nVersion As Integer
            ' Extract the major version element
            nDotPos = InStr(m_strTargetVersion, ".")
            nVersion = CInt(m_strTargetVersion.Substring(0, nDotPos - 1))

            ' From major 5 the .accdb defaults are used and Australia, code 5, is supported. Below
            ' 5 only codes 0, 1, 2 and 8 have a default file.
            If nVersion >= 5 Then
                Select Case m_nCountry

                    Case 0
                        strPath = strPath & "\Default.accdb"
                    Case 1
                        strPath = strPath & "\DefaultUK.accdb"
                    Case 2
                        strPath = strPath & "\DefaultJapan.accdb"
                    Case 8
                        strPath = strPath & "\DefaultMex.accdb"
                    Case 5
                        strPath = strPath & "\DefaultAus.accdb"
                    Case Else
                        HandleFatalError("The database has an invalid country specification.")
                        Exit Function
                End Select
            Else
                Select Case m_nCountry
                    Case 0
                        strPath = strPath & "\Default.mdb"
                    Case 1
                        strPath = strPath & "\DefaultUK.mdb"
                    Case 2
                        strPath = strPath & "\DefaultJapan.mdb"
                    Case 8
                        strPath = strPath & "\DefaultMex.mdb"
                    Case Else
                        HandleFatalError("The database has an invalid country specification.")
                        Exit Function
                End Select
            End If

            ' The default is copied to Def plus the process ID in local application data and
            ' opened exclusively, so the installed copy is never opened. FormClosed deletes the
            ' copy.
            m_strTempDefaultFilePath = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "\Def" + System.Diagnostics.Process.GetCurrentProcess.Id.ToString() + Path.GetExtension(strPath)
            My.Computer.FileSystem.CopyFile(strPath, m_strTempDefaultFilePath, True)

            m_dbDefault = DAODBEngine_definst.OpenDatabase(m_strTempDefaultFilePath, True)

            OpenDefaultDatabase = True
            Exit Function

        End If

DefaultError:

        ' strPath becomes a bracketed detail only when a path was found.
        If (strPath <> "") Then
            strPath = " (File is missing or could not be copied to temporary folder. File:" & strPath & " Temporary folder:" & m_strTempDefaultFilePath & ")"
        End If

        HandleFatalError("Could not retrieve required information" & strPath & ".  Please make sure that " _
                         & "5000 CP Database Programming " & _
                         " is installed for this country (" & m_strCountry & ") and version (" _
                         & m_strTargetVersion & ").  Install or reinstall as needed." & "(Exception Details: " _
                         & Err.Description & ")")
        Err.Clear()
        Return False

    End Function
    ''' <summary>
    ''' The status goes to the label, then to the log file if one is open, then to the pipe if it is
    ''' connected.
    ''' </summary>
    Private Sub SetStatus(ByVal strStatus As String)

        lblOpDescription.Text = strStatus

        If ((m_strLogFile) <> "") Then
            m_ioLogFile.WriteLine(strStatus)

        End If

        If Not (m_streamNamedPipeWriter Is Nothing) Then
            WriteStatusToPipe(strStatus)
        End If

    End Sub
End Class
