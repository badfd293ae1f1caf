Imports System.Windows.Controls

''' <summary>
''' The panel that lays out the bars and lines of a chart (GraficoItemsControl's items), one after the other in its
''' Orientation, as a StackPanel does.
''' </summary>
Public Class GraficoStackPanel
    Inherits StackPanel

End Class
