''' <summary>
''' The scroll viewer of a grid's template (its PART_Scroll): MyVerticalScrollBar moves it to a vertical offset, so that
''' two grids can scroll together.
''' </summary>
Public Class JaltaRioDataGridScrollViewer
    Inherits ScrollViewer

    Private ReadOnly _Barra As Barra_Vertical

    Public Sub New()
        _Barra = New Barra_Vertical(Me)
    End Sub

    Public ReadOnly Property MyVerticalScrollBar As Barra_Vertical
        Get
            Return _Barra
        End Get
    End Property

    ''' <summary>The vertical bar of the viewer.</summary>
    Public Class Barra_Vertical

        Private ReadOnly Visor As ScrollViewer

        Public Sub New(Visor As ScrollViewer)
            Me.Visor = Visor
        End Sub

        Public Sub Seta_Valor_Offset_Vertical(Offset As Double)
            Visor.ScrollToVerticalOffset(Offset)
        End Sub

    End Class

End Class
