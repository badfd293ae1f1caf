' Contract for a child panel of a movement screen, exposing its parent, grids, focus return, and
' predicted focus.
Imports System.Windows
Imports System.Windows.Controls

Public Interface ITela_Filha_Movimento

    Property Tela_Pai As ITela_Movimento
    ReadOnly Property Grid_Raiz As Grid
    ReadOnly Property Grid_Em_Si As Grid
    ReadOnly Property Retorno_Foco As FrameworkElement
    Function Predict_Focus() As DependencyObject

End Interface
