' Holds a list of ClubEvent records through SubSonic's ActiveList base class.
Namespace ProgressDB

    <System.Serializable()> _
    Public Class ClubEventCollection
        Inherits SubSonic.ActiveList(Of ClubEvent, ClubEventCollection)
        Public Sub New()
        End Sub

    End Class
End Namespace
