' Code-behind for the simple filter panel of the stock-count search. Its only logic exposes the
' host search screen, which it finds by walking up the visual tree and caches once found.
Imports System.Windows
Imports S9_Classes
Imports S9_Classe_Dados
Imports JaltaRio_Funcoes

Public Class Tela_Contagem_Estoque_Busca_Filtro_Simples
    Public ReadOnly Property Tela_Busca() As Tela_Busca_Simples(Of S9DbContext, Contagem_Estoque, Contagem_Estoque, Classe_Contagem_Estoque, Tela_Contagem_Estoque)
        Get
            ' Here the host's third type argument is Contagem_Estoque, so this panel finds only a
            ' screen built with that exact type.
            Static _Tela_Busca As Tela_Busca_Simples(Of S9DbContext, Contagem_Estoque, Contagem_Estoque, Classe_Contagem_Estoque, Tela_Contagem_Estoque)

            If _Tela_Busca Is Nothing Then
                _Tela_Busca = Localiza_Visual_Parent(Of Tela_Busca_Simples(Of S9DbContext, Contagem_Estoque, Contagem_Estoque, Classe_Contagem_Estoque, Tela_Contagem_Estoque))(Localiza_Visual_Parent(Of UIElement)(Me))
            End If

            Return _Tela_Busca
        End Get
    End Property

    Private Sub Tela_Contagem_Estoque_Busca_Filtro_Simples_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

    End Sub

End Class
