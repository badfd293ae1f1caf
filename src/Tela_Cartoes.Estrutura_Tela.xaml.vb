Imports S9_Classes
Imports S9_Classes.Classe_Cartao_Credito_Parcelas

Partial Public Class Tela_Cartoes
    Inherits System.Windows.Controls.UserControl
    Implements ITela_Edicao_Local

#Region "Implementação ITela_Edicao_Local"

    Private WithEvents _Tela_Pai As ITela_Pai_Cartoes
    ''' <summary>
    ''' Binds only when the parent implements ITela_Pai_Cartoes. Any other parent leaves _Tela_Pai
    ''' as Nothing, so Tela_Carregada later does nothing.
    ''' </summary>
    Sub Define_Tela_Pai(Tela_Pai As ITela_Pai) Implements ITela_Edicao_Local.Define_Tela_Pai

        If TypeOf Tela_Pai Is ITela_Pai_Cartoes Then

            _Tela_Pai = Tela_Pai

            Grid_Listagem.DataContext = _Tela_Pai.Controlador.Controlador_Cartoes
            Grid_Edicao.DataContext = _Tela_Pai.Controlador.Controlador_Cartoes

            ' The action buttons take the card permission object as DataContext, not the
            ' controller, so their state follows the user's card permissions.
            B_Novo.DataContext = Controlador.Permissoes_Usuario_Selecionado.CartaoCreditoVM
            B_Salvar.DataContext = Controlador.Permissoes_Usuario_Selecionado.CartaoCreditoVM
            B_Editar.DataContext = Controlador.Permissoes_Usuario_Selecionado.CartaoCreditoVM
            B_Deletar.DataContext = Controlador.Permissoes_Usuario_Selecionado.CartaoCreditoVM

        End If

    End Sub

#End Region

#Region "DataContext"

    Dim WithEvents _Cartoes As Linq.Cartoes

#End Region

#Region "Carregando Estrutura de Telas"

    ''' <summary>
    ''' Selects and caches the current card only when a parent was accepted before Loaded.
    ''' </summary>
    Private Async Sub Tela_Carregada(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' Verificando se a tela foi carregada em Pessoas
        If _Tela_Pai IsNot Nothing Then

            'Seleciona o benef no grid 
            Grid_Listagem.SelectedItem = _Tela_Pai.Controlador.Controlador_Cartoes.Linq_Cartao_Credito

            'pega o objeto linq associado a fatura para trazer somente os itens daquela fatura
            _Cartoes = Grid_Listagem.SelectedItem

            ' Tooltip em campos
            Atribui_Tooltips()

            'Minhas permissões em tela
            Permissoes()

        End If

    End Sub
#End Region

#Region "Foco"

    ''' <summary>
    ''' The pause runs on a worker thread. The focus check after it runs back on the UI context,
    ''' once the button states have had time to change.
    ''' </summary>
    Private Async Sub Verifica_Foco_Botoes()

        Await Task.Run(AddressOf PauseBriefly)

        ' Se o botão gravar ficou desabilitado com o foco, passa o foco para o botão novo
        If B_Gravar.IsFocused And Not B_Gravar.IsEnabled Then
            ' Focus moves only when B_Gravar both holds focus and is disabled.
            B_Novo.Focus()
        End If

    End Sub

#End Region

End Class
