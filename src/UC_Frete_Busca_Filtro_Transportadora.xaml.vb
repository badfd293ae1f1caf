' Code-behind for a filter panel inside a freight carrier search screen. Tela_Pai finds the
' enclosing generic search screen by walking up the visual tree and caches it. Both button
' handlers go through that screen's controller to act on the freight filter: Gravar saves the
' filter list and shows any exception in a dialog, while Limpar clears the filter's properties.
' The panel must sit within that screen's visual tree for the handlers to reach the controller.
Imports System.Windows
Imports JaltaRio_Funcoes
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Funcoes

Public Class UC_Frete_Busca_Filtro_Transportadora

    Public Property Nao_Altera_Filtro As Boolean = False

    Private _Tela_Pai As Tela_Busca_Simples(Of S9DbContext,
                                       Frete,
                                       Frete_Transportadora_Busca,
                                       Classe_Frete_Transportadora,
                                       UC_Tela_Transportadora)
    Public Property Tela_Pai As Tela_Busca_Simples(Of S9DbContext,
                                       Frete,
                                       Frete_Transportadora_Busca,
                                       Classe_Frete_Transportadora,
                                       UC_Tela_Transportadora)
        Get
            ' The tree search runs only while no reference is held, so later reads reuse the first
            ' result, and a value assigned through the setter skips the search entirely.
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Busca_Simples(Of S9DbContext,
                                                                                     Frete,
                                                                                     Frete_Transportadora_Busca,
                                                                                     Classe_Frete_Transportadora,
                                                                                     UC_Tela_Transportadora))(Me)
            End If
            Return _Tela_Pai
        End Get
        Set(value As Tela_Busca_Simples(Of S9DbContext,
                                       Frete,
                                       Frete_Transportadora_Busca,
                                       Classe_Frete_Transportadora,
                                       UC_Tela_Transportadora))
            _Tela_Pai = value
        End Set
    End Property

    Private Sub B_Gravar_Click(sender As Object, e As RoutedEventArgs) Handles B_Gravar.Click
        Try
            Tela_Pai.Controlador.Controlador_Frete_Filtro.Gravar_Lista()
        Catch Ex As Exception
            ' The exception message is appended after a fixed prefix and two line breaks, and the
            ' dialog is given the parent's root and screen objects.
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Erro", "Houve o erro abaixo ao gravar." & vbNewLine & vbNewLine & Ex.Message, , , , , , , B_Gravar)
            Exit Sub
        End Try

    End Sub

    Private Sub B_Limpar_Click(sender As Object, e As RoutedEventArgs) Handles B_Limpar.Click
        ' Unlike Gravar, this handler has no Try block, so an exception from Limpar_Propriedades
        ' is not caught here.
        Tela_Pai.Controlador.Controlador_Frete_Filtro.Limpar_Propriedades()
    End Sub

End Class
