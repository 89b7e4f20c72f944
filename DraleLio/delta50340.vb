Imports Microsoft.Office.Interop.Access
Imports Microsoft.Office.Interop.Access.Dao

Class delta50340

    ''' <summary>
    ''' (i, 0) is the column and (i, 1) the table. SIPTranslators appears twice, once per column,
    ''' and is opened separately for each.
    ''' </summary>
    Private PasswordFields(,) As String
    
    Public Sub New()
    '--------------------------------------------------------------------------------------
    'Purpose:   This defines the password settings for Passwords management
    '--------------------------------------------------------------------------------------
        Dim strPassword(6, 1) As String
        'The table, column pair determines what settings will be encoded
        strPassword(0, 0) = "password"
        strPassword(0, 1) = "LocalMailboxEmailReaderProfile" 
        strPassword(1, 0) = "password"
        strPassword(1, 1) = "LocalMailboxes" 
        strPassword(2, 0) = "password"
        strPassword(2, 1) = "Mailboxes"
        strPassword(3, 0) = "dialup_password"
        strPassword(3, 1) = "NodesAVDAP"
        strPassword(4, 0) = "sip_account_password"
        strPassword(4, 1) = "SIPTranslators"
        strPassword(5, 0) = "authentication_password"
        strPassword(5, 1) = "SIPTranslators"
        strPassword(6, 0) = "password"
        strPassword(6, 1) = "Users"
        
        PasswordFields = strPassword
    End Sub

    Public Function NumOperations() As Short
    
    '-----------------------------------------------------------------------------
    ' Identify to the calling functions as to the number of delta methods
    ' inside of this class.
    '-----------------------------------------------------------------------------

        NumOperations = 1

    End Function
    
    Public Function PertainsToVersion() As String
    
    '-----------------------------------------------------------------------------
    ' Identify to the calling functions as to which version this delta class
    ' should be applied.
    '-----------------------------------------------------------------------------
    
        PertainsToVersion = "5.0.3.40"

    End Function
    
    Public Function PertainsToMajorVersion() As Integer
    
        PertainsToMajorVersion = 5

    End Function
    
    Public Function PertainsToMinorVersion() As Integer
    
        PertainsToMinorVersion = 0

    End Function
    
    Public Function PertainsToDatabaseVersion() As Integer
    
        PertainsToDatabaseVersion = 3

    End Function
    
    Public Function PertainsToBuildID() As Integer
    
        PertainsToBuildID = 40

    End Function
    
    ''' <summary>
    ''' Same rule as in delta50339. The result is empty unless the first Windows-1252 byte is 0x80
    ''' or above; otherwise each byte becomes two hex characters, so 0xE9 0x41 gives "e941".
    ''' </summary>
    Private Function Transform(ByRef strPassword As String) As String

    '-----------------------------------------------------------------------------
    ' Purpose:   Encode password. Only passwords whose first character is
    '            greater than 0x7F are transformed. Each character of such a
    '            password is converted to a two character hex representation.
    '-----------------------------------------------------------------------------
    
        Dim bytChar() As Byte
        Dim x As Integer
        Dim here As System.Text.Encoding

        'Set the default to return
        Transform = String.Empty

        'Set the encoding constant
        here = System.Text.Encoding.GetEncoding("Windows-1252")

         'Get a byte array filled with the characters in strPassword
        bytChar = here.GetBytes(strPassword)

        'If the first byte is greater than 0x7F then assume that
        'all the bytes are greater than 0x7f and perform the promotion
        'on each character.
        If strPassword.Length > 0 Then
            ' A nonzero And result counts as True, so only bit 7 of the first byte decides.
            If (bytChar(0) And &H80) Then
                For x = 0 To strPassword.Length - 1
                    Transform = Transform.Insert(Transform.Length, System.Convert.ToString(bytChar(x), 16).PadLeft(2))
                Next x
            End If
        End If
                
    End Function 
        
    Public Sub ApplyTo(ByRef dbSrc As Database, ByRef dbTgt As Database, ByRef frController As frMain)

    '**********************************************************************
    'Purpose:    This code block will upgrade our system from release 5.0.3.39
    '            to 5.0.3.40.  This was provided from the engineering build
    '            5.1.0.3 testing.
    '**********************************************************************
    
        On Error GoTo error_handler
    
        'set local vars
        Dim lngIndex As Integer
        
        'password fields and name of tables
        Dim strColumnName As String
        Dim strTableName As String
        Dim rs As Dao.Recordset
        Dim strTempPassword As String
        
        'encode the password fields of each table
        For lngIndex = 0 To PasswordFields.GetUpperBound(0)
            'get the column header name
            strColumnName = PasswordFields(lngIndex, 0)
            'get the table name
            strTableName = PasswordFields(lngIndex, 1)
           
            'create the recordset
            rs = dbTgt.OpenRecordset("SELECT " & strColumnName & " FROM [" & strTableName & "]")
            ' Each row is rewritten even when the result is unchanged. A value already in hex form
            ' comes back empty, so this step runs only once per database.
            Do While Not rs.EOF
                rs.Edit()
                ' Null passwords are stored as empty strings.
                If (IsDBNull(rs.Fields(strColumnName).Value)) Then
                    strTempPassword = ""
                Else
                    strTempPassword = Transform(rs.Fields(strColumnName).Value)
                End If
                ' Non-null values whose first byte is below 0x80 are replaced by an empty string.
                rs.Fields(strColumnName).Value = strTempPassword
                rs.Update(Dao.UpdateTypeEnum.dbUpdateRegular)
                rs.MoveNext()
            Loop
            rs.Close()
        Next
        Call frController.IncrementProgress()
        
    '**********************************************************************
    'Purpose: All done, just exit
    '**********************************************************************
    
    'Exit
safe_exit:
    
        Exit Sub

error_handler:
     'Interruption to program flow
    Dim strHandleException As String
    strHandleException = "delta50340"
    ' True from HandleException retries the failing statement. Otherwise the step ends at
    ' safe_exit with earlier columns already rewritten.
    If HandleException(strHandleException) Then Resume
    Resume safe_exit
        
    End Sub
    
End Class
