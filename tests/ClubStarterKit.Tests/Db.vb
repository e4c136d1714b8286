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
    ''' <summary>Runs SQL with its values as parameters, given as name and value pairs.</summary>
    Sub Exec(ByVal sql As String, ParamArray namesAndValues As Object())
        Dim cmd As New QueryCommand(sql, "ClubStarterKitData")
        For i As Integer = 0 To namesAndValues.Length - 1 Step 2
            cmd.AddParameter(CStr(namesAndValues(i)), namesAndValues(i + 1))
        Next
        DataService.ExecuteQuery(cmd)
    End Sub

    ''' <summary>Makes the old Events table anew and empty, as the schema has it (the Update Tables button drops it).</summary>
    Sub NewEventsTable()
        Clear("ClubEvents")
        Exec("DROP TABLE IF EXISTS Events")
        Exec("CREATE TABLE Events (id INT NOT NULL AUTO_INCREMENT PRIMARY KEY, starttime DATETIME, endtime DATETIME, title VARCHAR(500), " &
             "description LONGTEXT, staticURL VARCHAR(500), photo INT, album INT, RSVP BOOLEAN, TotalAttendance INT, CurrentAttendance INT)")
    End Sub

    ''' <summary>Adds an event (photo 3, album 5, RSVP, 20 in all, 12 now) ending two hours after start; returns its id.</summary>
    Function AddEvent(ByVal title As String, ByVal description As String, ByVal start As DateTime) As Integer
        Exec("INSERT INTO Events (starttime, endtime, title, description, staticURL, photo, album, RSVP, TotalAttendance, CurrentAttendance) " &
             "VALUES (@start, @end, @title, @description, @url, @photo, @album, @rsvp, @total, @current)",
             "@start", start, "@end", start.AddHours(2), "@title", title, "@description", description, "@url", "old.htm",
             "@photo", 3, "@album", 5, "@rsvp", True, "@total", 20, "@current", 12)
        Using reader As IDataReader = DataService.GetReader(New QueryCommand("SELECT MAX(id) FROM Events", "ClubStarterKitData"))
            reader.Read()
            Return reader.GetInt32(0)
        End Using
    End Function
End Module
