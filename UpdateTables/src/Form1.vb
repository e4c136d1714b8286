''' <summary>
''' Copies every row of the old Events table into new ClubEvent records through SubSonic, then drops
''' the old table, all in one button click. The load handler hides the status label, which the click
''' handler shows during the run and sets to COMPLETE at the end.
''' </summary>
Public Class Form1

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        ' The button is never enabled again, so the copy and drop run at most once while this form
        ' is open.
        Button1.Enabled = False
        Label2.Visible = True
        Me.Cursor = Cursors.WaitCursor

        'event table now called Club Events
        Dim events As IDataReader = SubSonic.DataService.GetReader(New SubSonic.QueryCommand("SELECT starttime, endtime, title, description, staticURL, photo, album, RSVP, TotalAttendance, CurrentAttendance FROM Events"))
        ' Get ordinals follow the SELECT column order; a NULL in any column but staticURL throws
        ' and stops before the drop, and the reader is closed either way.
        Try
            While events.Read
                Dim newEvent As New UpdateTables.ProgressDB.ClubEvent()
                newEvent.Album = events.GetInt32(6)
                newEvent.CurrentAttendance = events.GetInt32(9)
                newEvent.Description = events.GetString(3)
                newEvent.Endtime = events.GetDateTime(1)
                ' The old table has no location columns, so both location fields get empty
                ' strings.
                newEvent.LocationDirections = ""
                newEvent.LocationName = ""
                newEvent.Photo = events.GetInt32(5)
                newEvent.Rsvp = events.GetBoolean(7)
                newEvent.Starttime = events.GetDateTime(0)
                newEvent.StaticURL = If(events.IsDBNull(4), "", events.GetString(4))
                newEvent.Title = events.GetString(2)
                newEvent.TotalAttendance = events.GetInt32(8)
                ' IsNew makes Save insert a row rather than update an existing one.
                newEvent.IsNew = True
                newEvent.Save()
            End While
        Finally
            events.Close()
        End Try

        Dim Sql As String = "DROP TABLE [dbo].[Events]"
        Dim query As New SubSonic.QueryCommand(Sql)
        SubSonic.DataService.ExecuteQuery(query)

        ' This reset is reached only on success, so any exception leaves the wait cursor showing.
        Me.Cursor = Cursors.Default
        Label2.Text = "COMPLETE"
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Label2.Visible = False
    End Sub
End Class
