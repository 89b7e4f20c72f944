Friend Class actVersion

    Public Sub Convert()

        'IS-500 2.0
        m_majorSrcVersion = 2
        m_minorSrcVersion = 0
        m_dbSrcVersion = 10
        m_buildIDSrc = 386

        frMain.IncrementProgress()

    End Sub

    Public Function GetOperations() As Short
        'Return the number of operations to Drive the progress bar

        GetOperations = 1

    End Function

End Class
