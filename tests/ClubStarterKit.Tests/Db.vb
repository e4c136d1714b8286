<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Test helper: the tests share one database, so each empties the tables it uses first.</summary>
Friend Module Db
    Sub Clear(ParamArray tables As String())
        For Each table As String In tables
            DataService.ExecuteQuery(New QueryCommand("DELETE FROM " & table, "ClubStarterKitData"))
        Next
    End Sub
End Module
