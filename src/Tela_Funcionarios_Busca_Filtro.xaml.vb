' Code-behind for the employee search filter panel, which passes every action to the filter
' controller reached through the enclosing search screen. Tela_Pai is found in the visual tree on
' first use and cached, so every handler relies on the panel sitting inside that generic search
' screen. Saving and clearing go straight to Controlador_Filtro. The branch field pushes its text
' into its binding before the search or menu closes, so the filter holds the typed value.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class Tela_Funcionarios_Busca_Filtro

    Private _Tela_Pai As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Funcionarios, S9_Classe_Dados.Funcionarios, S9_Classes.Classe_Funcionarios, Tela_Funcionarios)
    Public Property Tela_Pai() As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Funcionarios, S9_Classe_Dados.Funcionarios, S9_Classes.Classe_Funcionarios, Tela_Funcionarios)
        Get
            ' The ancestor lookup runs only while the field is empty; a Nothing result leaves it
            ' empty, so the lookup repeats on the next access.
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Funcionarios, S9_Classe_Dados.Funcionarios, S9_Classes.Classe_Funcionarios, Tela_Funcionarios))(Me, Nothing)
            End If

            Return _Tela_Pai
        End Get
        Set(value As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Funcionarios, S9_Classe_Dados.Funcionarios, S9_Classes.Classe_Funcionarios, Tela_Funcionarios))
            _Tela_Pai = value
        End Set
    End Property

    Private Sub B_Gravar_Click(sender As Object, e As RoutedEventArgs) Handles B_Gravar.Click
        ' Any failure while saving is shown in a dialog with the exception message instead of
        ' leaving the click handler.
        Try
            Tela_Pai.Controlador.Controlador_Filtro.Gravar_Lista()
        Catch ex As Exception
            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                                      "Erro", "Houve o erro abaixo ao tentar gravar o filtro na tela de busca." & vbCrLf & vbCrLf & ex.Message,
                                      Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Nothing, B_Gravar, Nothing)
        End Try
    End Sub

    Private Sub B_Limpar_Click(sender As Object, e As RoutedEventArgs) Handles B_Limpar.Click
        'Setar a propriedade para limpeza e depois alterar todas as propriedades para nulo
        Tela_Pai.Controlador.Controlador_Filtro.Limpar_Propriedades()
    End Sub

    Public Property Nao_Altera_Filtro As Boolean = False

    Private Sub Filial_Busca_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Filial_Busca.Clicou_Lupa
        ' Passes Filial_Busca and its current text to the branch selection, with the border style
        ' parsed from the parent's Nome_Estilo_Borda_Externa.
        Tela_Pai.Controlador.Controlador_Filtro.Detalhe_Filial.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Filiais - Busca", Filial_Busca, Nothing, Filial_Busca.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Nothing, False, False, JaltaRio_Funcoes.Ex_Enumeradores.Ler_Item(Of S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos, String)(Tela_Pai.Nome_Estilo_Borda_Externa, True), Nothing, 0, True, True, Tela_Pai.Permite_Arrastar, "")
    End Sub

    Private Sub Filial_Busca_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Filial_Busca.PreviewKeyDown
        If e.Key = Key.Tab Then
            ' Marking the key handled stops normal Tab navigation; the binding is pushed first so
            ' the text reaches the source before focus moves to the search.
            e.Handled = True
            Filial_Busca.GetBindingExpression(TextBox.TextProperty).UpdateSource()
            Tela_Pai.Setar_Foco_Buscar()
        End If
    End Sub

    Private Sub M_Filial_SubmenuClosed(sender As Object, e As RoutedEventArgs) Handles M_Filial.SubmenuClosed
        'FOrçar o bind para não perder antes da busca
        Filial_Busca.GetBindingExpression(TextBox.TextProperty).UpdateSource()
    End Sub

End Class
