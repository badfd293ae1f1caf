''' <summary>Asked by the zoom control before it zooms in: the handler names the element to bring close.</summary>
Public Class JaltaRioControleZoom_Aproximar_EventArgs
    Inherits EventArgs

    Public Property Objeto_Aproximar As Object

End Class
