Imports System.Linq.Expressions

''' <summary>
''' Raised by Tela_Busca_Basicos before each search: the handler may set Filtro, a further
''' condition the rows must meet (e.g. from the search's own filter panel).
''' </summary>
Public Class Tela_Busca_Basica_Adiciona_FiltroEventArgs(Of T)
    Inherits EventArgs

    Public Property Filtro As Expression(Of Func(Of T, Boolean))

End Class
