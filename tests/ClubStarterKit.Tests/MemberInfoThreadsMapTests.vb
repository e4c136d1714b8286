Imports System.Web.UI.WebControls

''' <summary>MemberInfo's thread map: each form of SaveThreadsMap replaces the member's threads.</summary>
Public Class MemberInfoThreadsMapTests
    Private Shared ReadOnly Member1 As New Guid("11111111-1111-1111-1111-111111111111")

    <Fact>
    Public Sub SaveThreadsMap_ReplacesTheMembersThreads_InEachForm()
        Db.Clear("Threads", "MembersThreads")
        ' Three fresh threads, whose ids come from the database.
        Dim ids As Integer() = Enumerable.Range(0, 3).Select(Function(i) NewThreadId()).ToArray()
        Dim threads As New ThreadsCollection()
        threads.Add(ClubStarterKit.Data.Threads.FetchByID(ids(0)))
        threads.Add(ClubStarterKit.Data.Threads.FetchByID(ids(1)))
        ' The collection form maps the first two threads.
        MemberInfo.SaveThreadsMap(Member1, threads)
        Assert.Equal({ids(0), ids(1)}, ThreadIds(MemberInfo.GetThreadsCollection(Member1)))

        Dim items As New ListItemCollection()
        ' Only selected items count: c is kept and a is ignored, and the two threads mapped before
        ' are dropped.
        items.Add(New ListItem("c", ids(2).ToString()) With {.Selected = True})
        items.Add(New ListItem("a", ids(0).ToString()))
        MemberInfo.SaveThreadsMap(Member1, items)
        Assert.Equal({ids(2)}, ThreadIds(MemberInfo.GetThreadsCollection(Member1)))

        ' The array form replaces the map again, and each new row's last-read time is set near
        ' now.
        MemberInfo.SaveThreadsMap(Member1, {ids(0), ids(2)})
        Dim member As New MemberInfo()
        member.Memberid = Member1
        Assert.Equal({ids(0), ids(2)}, ThreadIds(member.GetThreadsCollection()))
        Dim rows As MembersThreadsCollection = member.MembersThreadsRecords()
        Assert.Equal(2, rows.Count)
        Assert.All(rows, Sub(r) Assert.InRange(r.Lastread, DateTime.Now.AddDays(-1), DateTime.Now.AddDays(1)))

        ' Removes every thread row for the member.
        MemberInfo.DeleteThreadsMap(Member1)
        Assert.Empty(member.GetThreadsCollection())
    End Sub

    Private Shared Function NewThreadId() As Integer
        Dim thread As New Threads()
        thread.Save()
        Return thread.Threadid
    End Function

    ''' <summary>
    ''' Ids are sorted so the comparisons ignore the order in which rows come back.
    ''' </summary>
    Private Shared Function ThreadIds(ByVal threads As ThreadsCollection) As Integer()
        Return threads.Select(Function(t) t.Threadid).OrderBy(Function(i) i).ToArray()
    End Function
End Class
