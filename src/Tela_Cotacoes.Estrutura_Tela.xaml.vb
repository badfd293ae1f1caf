Imports LanteDor.DirtyChecker
Imports S9_Classes
Imports JaltaRioControls
Partial Public Class Tela_Cotacoes
    Inherits JaltaRioTela_Acoplavel

#Region "Implementação ITela_Edicao_Local"

    ''' <summary>
    ''' Parent typed as ITela_Pai_Cotacoes, and only a parent of that type is accepted.
    ''' </summary>
    Private WithEvents _Tela_Pai As ITela_Pai_Cotacoes

    Sub Define_Tela_Pai(Tela_Pai As ITela_Pai)

        If TypeOf Tela_Pai Is ITela_Pai_Cotacoes Then

            _Tela_Pai = Tela_Pai

            ' Both grids share Controlador_Cotacoes, so the listing and the edit form read the
            ' same controller.
            Grid_Listagem.DataContext = _Tela_Pai.Controlador.Controlador_Cotacoes
            Grid_Edicao.DataContext = _Tela_Pai.Controlador.Controlador_Cotacoes

            ' The buttons follow the CotacaoVM permission object.
            B_Novo.DataContext = Controlador.Permissoes_Usuario_Selecionado.CotacaoVM
            B_Salvar.DataContext = Controlador.Permissoes_Usuario_Selecionado.CotacaoVM
            B_Editar.DataContext = Controlador.Permissoes_Usuario_Selecionado.CotacaoVM
            B_Deletar.DataContext = Controlador.Permissoes_Usuario_Selecionado.CotacaoVM

        End If

    End Sub

#End Region

#Region "DataContext"

    ''' <summary>
    ''' Declared WithEvents, so handlers bound with Handles follow each new object assigned to this
    ''' field.
    ''' </summary>
    Dim WithEvents _Cotacao_Selecionada As BetaDB.Cotacoes

#End Region

#Region "Carregando Estrutura de Telas"

    ' Carrega Listagem
    Private Async Sub Tela_Carregada(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' Verificando se a tela foi carregada em Pessoas
        If _Tela_Pai IsNot Nothing Then

            'Seleciona o benef no grid 
            Grid_Listagem.SelectedItem = _Tela_Pai.Controlador.Controlador_Cotacoes.Linq_Cotacao

            'pega o objeto linq associado a fatura para trazer somente os itens daquela fatura
            _Cotacao_Selecionada = Grid_Listagem.SelectedItem

            ' Tooltip em campos
            Atribui_Tooltips()

            ' Carrega Tabelas e Ajustes Iniciais da Tela
            Await Carregar_Tabelas_e_SliderItens_De_Menu()

            'Minhas permissões em tela
            Permissoes()

        End If

    End Sub


#End Region


End Class
