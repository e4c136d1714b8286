Imports System
Imports SubSonic
Imports SubSonic.Utilities
' ReSharper disable InconsistentNaming
''' <summary>
''' Collection of PlayersInStats
''' </summary>
<Serializable()> _
Public Class PlayersInStatsCollection
	Inherits ActiveList(Of PlayersInStats, PlayersInStatsCollection)
	''' <summary>
	''' Parameterless constructor supports the Where(...).Load() chain used by
	''' Players.PlayersInStatsRecords.
	''' </summary>
	Public Sub New()

	End Sub
	
			
End Class
