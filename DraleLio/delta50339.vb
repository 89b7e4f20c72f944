Imports Microsoft.Office.Interop.Access
Imports Microsoft.Office.Interop.Access.Dao

Class delta50339

    ''' <summary>
    ''' Row i holds the column name at (i, 0) and the table name at (i, 1).
    ''' </summary>
    Private PasswordFields(,) As String
    
    ''' <summary>
    ''' The first bound is the last row index, so 14 gives 15 entries. Adding a column means raising
    ''' it.
    ''' </summary>
    Public Sub New()
    '--------------------------------------------------------------------------------------
    'Purpose:   This defines the password settings for Passwords management
    '--------------------------------------------------------------------------------------
        Dim strPassword(14, 1) As String
        'The table, column pair determines what settings will be encoded
        strPassword(0, 0) = "nt_password"
        strPassword(0, 1) = "AVDAPInformation"
        strPassword(1, 0) = "monitor_password"
        strPassword(1, 1) = "AVDAPInformation"
        strPassword(2, 0) = "email_password"
        strPassword(2, 1) = "AVDAPInformation"
        strPassword(3, 0) = "keyset_database_programming_password"
        strPassword(3, 1) = "CPInformation"
        strPassword(4, 0) = "ip_ports_password"
        strPassword(4, 1) = "CPInformation"
        strPassword(5, 0) = "email_password"
        strPassword(5, 1) = "EmailGatewaySettings"
        strPassword(6, 0) = "card_password"
        strPassword(6, 1) = "IPBoards"
        strPassword(7, 0) = "authentication_password"
        strPassword(7, 1) = "IPNetworkConfigurations"
        strPassword(8, 0) = "ips_web_ssh_password"
        strPassword(8, 1) = "IPSSettings"
        strPassword(9, 0) = "password_4_0_plus"
        strPassword(9, 1) = "PasswordsSystem"
        strPassword(10, 0) = "remote_password"
        strPassword(10, 1) = "RemoteConfigSettings"
        strPassword(11, 0) = "authentication_password"
        strPassword(11, 1) = "SIPGateways"
        strPassword(12, 0) = "password"
        strPassword(12, 1) = "SocketConnections"
        strPassword(13, 0) = "password"
        strPassword(13, 1) = "Stations"
        strPassword(14, 0) = "omni_password"
        strPassword(14, 1) = "SystemManager"
        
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
    
        PertainsToVersion = "5.0.3.39"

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
    
        PertainsToBuildID = 39

    End Function
    
    ''' <summary>
    ''' Windows-1252 uses one byte per character, so the byte count equals strPassword.Length. A
    ''' value whose first byte is below 0x80 returns an empty string. Otherwise each byte becomes
    ''' lowercase hex, so bytes 0xC3 and 0x61 give "c361". PadLeft pads with a space, so a byte
    ''' below 0x10 gives, for example, " 5".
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
            ' Only the first byte is tested. Later bytes are encoded whatever their value.
            If (bytChar(0) And &H80) Then
                For x = 0 To strPassword.Length - 1
                    Transform = Transform.Insert(Transform.Length, System.Convert.ToString(bytChar(x), 16).PadLeft(2))
                Next x
            End If
        End If
                
    End Function 
        
    Public Sub ApplyTo(ByRef dbSrc As Database, ByRef dbTgt As Database, ByRef frController As frMain)

    '**********************************************************************
    'Purpose:    This code block will upgrade our system from release 5.0.3.38
    '            to 5.0.3.39.  This was provided from the engineering build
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
            ' Every row is edited. Transform's output is hex digits, all below 0x80, so running
            ' this step a second time empties every value it encoded.
            Do While Not rs.EOF
                rs.Edit()
                ' Null becomes an empty string, so no Null remains in these columns afterwards.
                If (IsDBNull(rs.Fields(strColumnName).Value)) Then
                    strTempPassword = ""
                Else
                    strTempPassword = Transform(rs.Fields(strColumnName).Value)
                End If
                rs.Fields(strColumnName).Value = strTempPassword
                rs.Update(Dao.UpdateTypeEnum.dbUpdateRegular)
                rs.MoveNext()
            Loop
            rs.Close()
            rs = Nothing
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
    strHandleException = "delta50339"
    If HandleException(strHandleException) Then Resume
    ' Leaving through safe_exit keeps the columns already rewritten and skips the rest of the
    ' list.
    If Not rs Is Nothing Then rs.Close()
    Resume safe_exit
        
    End Sub
    
End Class
