<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test helpers. The tests share one database, so each empties the tables it uses first.
''' </summary>
Friend Module Db
    Sub Clear(ParamArray tables As String())
        For Each table As String In tables
            DataService.ExecuteQuery(New QueryCommand("DELETE FROM " & table, "ClubStarterKitData"))
        Next
    End Sub

    Function AsGuid(ByVal value As Object) As Guid
        Return If(TypeOf value Is Guid, DirectCast(value, Guid), New Guid(value.ToString()))
    End Function

    ''' <summary>Runs the procedure and returns one column of every row it selects.</summary>
    Function Read(ByVal sp As StoredProcedure, ByVal column As String) As List(Of Object)
        Dim values As New List(Of Object)
        Using reader As IDataReader = sp.GetReader()
            While reader.Read()
                values.Add(reader(column))
            End While
        End Using
        Return values
    End Function
End Module
