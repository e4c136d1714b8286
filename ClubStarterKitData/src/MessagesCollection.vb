Imports System
Imports SubSonic
Imports SubSonic.Utilities
' ReSharper disable InconsistentNaming
''' <summary>
''' Collection of Messages
''' </summary>
<Serializable()> _
Public Class MessagesCollection
	Inherits ActiveList(Of Messages, MessagesCollection)
	''' <summary>
	''' Parameterless constructor lets callers write New MessagesCollection().Where(...).Load()
	''' in one chain.
	''' </summary>
	Public Sub New()

	End Sub
	
			
End Class
