Friend Class actMetaDatabase

    Public Sub Convert()

        ' The only step here, counted once in GetOperations.
        MetaDatabase.Update()

        frMain.IncrementProgress()


    End Sub

    Public Function GetOperations() As Short
        'Return the number of operations to Drive the progress bar

        GetOperations = 1

    End Function

End Class
