' Filter panel for a search screen over Meta_Venda records, hosted inside a Tela_Busca_Simples
' window. It finds that parent window by walking up the visual tree. Its save and clear buttons
' hand off to the parent's filter controller. The branch filter text box commits its text to its
' binding when Tab is pressed or its context menu closes. It also opens a branch lookup through
' that same controller.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Recursos
Public Class MetaVendasBuscaFiltro
    Inherits UserControl

    Public Property Nao_Altera_Filtro As Boolean = False

    Private _Tela_Pai As Tela_Busca_Simples(Of S9DbContext, Meta_Venda, Meta_Venda, Classe_Meta_Vendas, Tela_Meta_Vendas)

    Public Property Tela_Pai As Tela_Busca_Simples(Of S9DbContext, Meta_Venda, Meta_Venda, Classe_Meta_Vendas, Tela_Meta_Vendas)
        Get
            ' Lookup is lazy and cached; if no matching ancestor exists yet, the field stays
            ' Nothing and the search repeats on the next read.
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Busca_Simples(Of S9DbContext, Meta_Venda, Meta_Venda, Classe_Meta_Vendas, Tela_Meta_Vendas))(Me, Nothing)
            End If
            Return _Tela_Pai
        End Get
        Set(value As Tela_Busca_Simples(Of S9DbContext, Meta_Venda, Meta_Venda, Classe_Meta_Vendas, Tela_Meta_Vendas))
            _Tela_Pai = value
        End Set
    End Property

    Private Sub M_Filial_ContextMenuClosing(sender As Object, e As ContextMenuEventArgs) Handles M_Filial.ContextMenuClosing
        ' Commits the typed text to the bound source now rather than waiting for the binding's own
        ' update trigger.
        Filial_Filtro_Meta_Vendas.GetBindingExpression(TextBox.TextProperty).UpdateSource()
    End Sub

    Private Sub Filial_Filtro_Meta_Vendas_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Filial_Filtro_Meta_Vendas.Clicou_Lupa
        ' Opens the branch selection with the current box text passed as an argument.
        Tela_Pai.Controlador.Controlador_Filtro.Detalhe_Filial_Filtro.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Filiais - Busca", Tela_Pai.Buscar, Nothing, Filial_Filtro_Meta_Vendas.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Tela_Pai.Buscar, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub B_Gravar_Click(sender As Object, e As RoutedEventArgs) Handles B_Gravar.Click
        Tela_Pai.Controlador.Controlador_Filtro.Gravar_Lista()
    End Sub

    Private Sub B_Limpar_Click(sender As Object, e As RoutedEventArgs) Handles B_Limpar.Click
        Tela_Pai.Controlador.Controlador_Filtro.Limpar_Propriedades()
    End Sub

    Private Sub Filial_Busca_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Filial_Filtro_Meta_Vendas.PreviewKeyDown
        If e.Key = Key.Tab Then
            ' Marking the key handled cancels normal Tab navigation, so focus goes only to the
            ' parent's search control.
            e.Handled = True
            Filial_Filtro_Meta_Vendas.GetBindingExpression(TextBox.TextProperty).UpdateSource()
            Tela_Pai.Setar_Foco_Buscar()
        End If
        ' Runs for every key press, not only Tab.
        Tela_Pai.Buscar.Reseta_7_Segundos()
    End Sub
End Class
