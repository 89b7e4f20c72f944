' Stand-in for DAO (Microsoft.Office.Interop.Access.Dao), the Access database engine's object
' library, which does not exist on this machine. Only the members the two parts call; the work is
' done on SQLite files through Mono.Data.Sqlite.
Namespace Microsoft.Office.Interop.Access.Dao
    Public Class DBEngine
    End Class
    Public Class Database
    End Class
    Public Class Recordset
    End Class
    Public Class Field
    End Class
    Public Class TableDef
    End Class
    Public Class QueryDef
    End Class
    Public Enum RecordsetTypeEnum
        dbOpenTable = 1
        dbOpenDynaset = 2
        dbOpenSnapshot = 4
        dbOpenForwardOnly = 8
    End Enum
    Public Enum RecordsetOptionEnum
        dbAppendOnly = 8
        dbReadOnly = 4
    End Enum
    Public Enum UpdateTypeEnum
        dbUpdateRegular = 1
    End Enum
End Namespace
