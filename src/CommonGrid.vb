''' <summary>
''' Renames DataTable columns in place from an old-to-new list; for each column the first matching
''' entry wins, a blank new name keeps the old one, and the same table instance is returned.
''' </summary>
Public Module CommonGrid
    Public Function ReplaceColumnName(Dt As DataTable, SubColNameList As List(Of SubsColName)) As DataTable

        For ColumnIndex = 0 To Dt.Columns.Count - 1

            Dim ColumnName As String = Dt.Columns(ColumnIndex).ColumnName
            Dim NewColumnName As String = ""

            For Each ColName As SubsColName In SubColNameList
                If ColumnName = ColName.OldColName Then NewColumnName = ColName.NewColName : Exit For
            Next

            Dt.Columns(ColumnIndex).ColumnName = IIf(NewColumnName <> "", NewColumnName, ColumnName)

        Next

        Return Dt

    End Function
End Module
