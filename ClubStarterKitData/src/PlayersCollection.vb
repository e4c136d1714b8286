Imports System
Imports SubSonic
Imports SubSonic.Utilities
' ReSharper disable InconsistentNaming
''' <summary>
''' Collection of Players
''' </summary>
<Serializable()> _
Public Class PlayersCollection
	Inherits ActiveList(Of Players, PlayersCollection)
	''' <summary>
	''' Parameterless constructor lets callers write New PlayersCollection().Where(...).Load()
	''' in one chain.
	''' </summary>
	Public Sub New()

	End Sub
	
			
End Class
