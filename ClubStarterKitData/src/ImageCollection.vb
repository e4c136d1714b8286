Imports SubSonic


''' <summary>
''' Strongly-typed collection for Image.
''' </summary>
<Serializable()> _
Public Class ImageCollection
    Inherits ActiveList(Of Image, ImageCollection)
    ''' <summary>
    ''' A public parameterless constructor lets this typed Image list be created with New.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
