Imports System.Windows.Controls.Primitives

''' <summary>
''' The scroll bar of the grids' template: Descer_Maximo takes the list it scrolls to its end.
''' </summary>
Public Class JaltaRioScrollBar
    Inherits ScrollBar

    ''' <summary>Scrolls to the end (the bottom of a vertical bar, the right end of a horizontal one).</summary>
    Public Sub Descer_Maximo()
        If Orientation = Orientation.Vertical Then
            ScrollBar.ScrollToBottomCommand.Execute(Nothing, Me)
        Else
            ScrollBar.ScrollToRightEndCommand.Execute(Nothing, Me)
        End If
    End Sub

End Class
