''' <summary>A JaltaRioSlider used as a side menu: its tabs stand in a column at the left.</summary>
Public Class JaltaRioSliderMenu
    Inherits JaltaRioSlider

    Public Sub New()
        Direcao_Slider = Orientation.Vertical
    End Sub

End Class
