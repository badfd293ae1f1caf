' Code-behind for the filial counters panel; it only holds the parent screen reference.
Imports System.Windows.Controls.Primitives
Imports Janelas_Pesquisa
Public Class UC_Parametros_Filial_Contadores
    Public Property Tela_Pai As Tela_Parametros_Filial
End Class
