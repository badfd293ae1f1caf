' Holds the credit part of a receipt or payment screen. It lets the user pick unidentified bank
' entries and customer cheques, remove them again, add the missing amount to the credit value, and
' open the credit-history and customer-information screens. Every list and amount lives on the
' parent screen's Controlador, so this control only opens child screens and passes their
' selections on. The bank-entry and cheque search screens are created on first use and kept in
' properties for later clicks. The cheque screen is rebuilt when the cash register changes or the
' cheque list is empty.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Classes
Imports S9_Classes.Classe_Financeiro_Contas_v2
Imports S9_Funcoes
Imports JaltaRio_Funcoes

Public Class CreditReceiptView
    Implements System.ComponentModel.INotifyPropertyChanged

#Region "Variáveis"

    ''' <summary>
    ''' Cached parent screen, filled on first read of Tela_Pai.
    ''' </summary>
    Private _Tela_Pai As ReceiptPaymentScreen

    Public ReadOnly Property Tela_Pai As ReceiptPaymentScreen
        Get
            ' The visual-tree search can return Nothing if the control is not in the tree yet, for
            ' example before Loaded. In that case nothing is cached and the next read searches
            ' again.
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of ReceiptPaymentScreen)(Me, Nothing)
            End If
            Return _Tela_Pai
        End Get
    End Property

    ''' <summary>
    ''' Declared WithEvents so the Handles clause on _Tela_Lancamento_Fechou_Tela is attached to
    ''' whatever instance is assigned here.
    ''' </summary>
    Private WithEvents _Tela_Lancamento As BankEntrySearchControl
    Public Property Tela_Lancamento As BankEntrySearchControl
        Get
            Return _Tela_Lancamento
        End Get
        Set(value As BankEntrySearchControl)
            _Tela_Lancamento = value
        End Set
    End Property

    ''' <summary>
    ''' Cached cheque search screen, reused by B_Seleciona_Cheques_Click while the cash register and
    ''' cheque list allow it.
    ''' </summary>
    Private _Tela_Pesquisar_Cheques As Tela_Financeiro_Minha_Lista_Busca_Cheques
    Public Property Tela_Pesquisar_Cheques As Tela_Financeiro_Minha_Lista_Busca_Cheques
        Get
            Return _Tela_Pesquisar_Cheques
        End Get
        Set(value As Tela_Financeiro_Minha_Lista_Busca_Cheques)
            _Tela_Pesquisar_Cheques = value
        End Set
    End Property

#End Region

#Region "Eventos"

    ''' <summary>
    ''' The search control is built, the parent's entry list is cleared and the handlers are
    ''' attached only on the first click. Because the handlers sit inside the Nothing check, later
    ''' clicks do not stack duplicate handlers. Valor_Maximo is set on every click, so the limit
    ''' follows the current missing amount. For example, if 150 is still missing, at most 150 can be
    ''' picked this time.
    ''' </summary>
    Private Sub B_Nao_Ident_Click(sender As Object, e As RoutedEventArgs) Handles B_Nao_Ident.Click
        '-----> Verifica Se a Lista de Lançamentos Já Foi Criada
        If Tela_Lancamento Is Nothing Then
            '-----> Cria a Lista de Lançamentos
            Tela_Lancamento = New BankEntrySearchControl(True, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True)
            '-----> Limpa a Lista de Lançamentos
            Tela_Pai.Controlador.Limpa_Lista_Lancamento()

            ' Selected installments are appended to the parent's unidentified-entries list, not
            ' substituted for it.
            AddHandler Tela_Lancamento.Concluiu_Pesquisa, Sub(Parcelas)
                                                              '-----> Adiciona as Parcelas Selecionados à Lista de Lançamentos Não Identificados
                                                              Tela_Pai.Controlador.Adiciona_Lista_Lancamento(Parcelas)
                                                          End Sub

            ' When the search screen closes, keyboard focus returns to the button that opened it.
            AddHandler Tela_Lancamento.Fechou_Tela, Sub()
                                                        '-----> Foca o Cursor do Teclado no Campo
                                                        B_Nao_Ident.Focus()
                                                    End Sub
        End If
        '-----> Determina o Valor Faltante à Tela de Lançamentos Não Identificados
        Tela_Lancamento.Controlador.Valor_Maximo = Tela_Pai.Controlador.Valor_Faltante
        '-----> Exibe a Tela de Selecionar as Parcelas Faltantes à Lista
        Exibir_Tela(Tela_Lancamento, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 300, 0, True,
                    Sub()
                        '-----> Foca o Cursor do Teclado no Campo
                        Tela_Lancamento.B_Busca.Focus()
                    End Sub,
                    Nothing, False, Nothing)
    End Sub

    ''' <summary>
    ''' When nothing is selected, a warning dialog is shown and nothing is removed. Otherwise the
    ''' selected rows are removed from the parent's customer cheque list.
    ''' </summary>
    Private Sub PART_Remover_Click(sender As Object, e As RoutedEventArgs) Handles PART_Cheque_Remover.Click
        '-----> Verifica Se Foi Selecionada Alguma Parcela
        If DataGrid_Selecionados_Cheques.SelectedItems.Count = 0 Then
            ' These locals shadow the Tela_Pai property inside this block, which is why
            ' Me.Tela_Pai is written to reach the property. They exist only inside the If, so the
            ' loop below uses the property again.
            Dim Tela_Pai As Grid
            Dim Tela_Desabilitar As Grid
            Tela_Pai = Me.Tela_Pai.Container_Raiz
            Tela_Desabilitar = Me.Tela_Pai.Container_Desabilitar
            ' Container_Raiz and Container_Desabilitar are used first. When either is Nothing, the
            ' parent's Tela_Raiz or Tela_Em_Si is used instead.
            If Tela_Pai Is Nothing Then Tela_Pai = Me.Tela_Pai.Tela_Raiz
            If Tela_Desabilitar Is Nothing Then Tela_Desabilitar = Me.Tela_Pai.Tela_Em_Si
            '-----> Aviso - Selecione Uma Parcela
            S9_Funcoes.Dialogo.Exibir(Tela_Pai,
                                Tela_Desabilitar,
                                "Atenção",
                                "Selecione ao menos um cheque de cliente para remover.",
                                Nothing, Nothing, False, "",
                                S9_Funcoes.Tamanhos_Dialogo_Modal.Medio,
                                Nothing,
                                PART_Cheque_Remover,
                                Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        '-----> Remove as Parcelas Selecionadas
        For Linha As Integer = DataGrid_Selecionados_Cheques.SelectedItems.Count - 1 To 0 Step -1
            ' The loop counts down from the last selected index. As each item leaves the bound
            ' list, the grid drops it from SelectedItems, so counting down keeps the remaining
            ' lower indexes valid.
            Tela_Pai.Controlador.Lista_Cheques_Cliente.Remove(DataGrid_Selecionados_Cheques.SelectedItems(Linha))
        Next

    End Sub

    ''' <summary>
    ''' Same flow as the cheque removal, but on the parent's unidentified bank-entry list and its
    ''' grid.
    ''' </summary>
    Private Sub PART_Lanc_Remover_Click(sender As Object, e As RoutedEventArgs) Handles PART_Lanc_Remover.Click
        '-----> Verifica Se Foi Selecionada Alguma Parcela
        If DataGrid_Selecionados_Lancamentos.SelectedItems.Count = 0 Then
            Dim Tela_Pai As Grid
            Dim Tela_Desabilitar As Grid
            Tela_Pai = Me.Tela_Pai.Container_Raiz
            Tela_Desabilitar = Me.Tela_Pai.Container_Desabilitar
            If Tela_Pai Is Nothing Then Tela_Pai = Me.Tela_Pai.Tela_Raiz
            If Tela_Desabilitar Is Nothing Then Tela_Desabilitar = Me.Tela_Pai.Tela_Em_Si
            '-----> Aviso - Selecione Uma Parcela
            S9_Funcoes.Dialogo.Exibir(Tela_Pai,
                                Tela_Desabilitar,
                                "Atenção",
                                "Selecione ao menos um cheque de cliente para remover.",
                                Nothing, Nothing, False, "",
                                S9_Funcoes.Tamanhos_Dialogo_Modal.Medio,
                                Nothing,
                                PART_Lanc_Remover,
                                Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        '-----> Remove as Parcelas Selecionadas
        For Linha As Integer = DataGrid_Selecionados_Lancamentos.SelectedItems.Count - 1 To 0 Step -1
            ' Counting down for the same reason as the cheque loop: each removal shrinks
            ' SelectedItems.
            Tela_Pai.Controlador.Lista_Lancamentos_Nao_Identificados.Remove(DataGrid_Selecionados_Lancamentos.SelectedItems(Linha))
        Next
    End Sub

    ''' <summary>
    ''' The missing amount is added to the current credit value rather than replacing it. For
    ''' example, a credit of 40 with 60 missing becomes 100. A second click adds whatever
    ''' Valor_Faltante reports at that moment.
    ''' </summary>
    Private Sub B_Total_Credito_Click(sender As Object, e As RoutedEventArgs) Handles B_Total_Credito.Click
        '-----> Adiciona o Valor Total à Caixa de Texto - Adiciona o Valor Necessário Para Pagar o Pedido
        Tela_Pai.Controlador.Linha.Credito_Valor += Tela_Pai.Controlador.Valor_Faltante
        '-----> Foca a Caxia de Texto
        B_Total_Credito.Focus()
    End Sub


#Region "Buscas - Eventos"

    ''' <summary>
    ''' Attached through WithEvents. Its body is empty, so the closing behaviour comes from the
    ''' AddHandler lambda set up in B_Nao_Ident_Click.
    ''' </summary>
    Private Sub _Tela_Lancamento_Fechou_Tela() Handles _Tela_Lancamento.Fechou_Tela
    End Sub

    '-----> Seleciona Crédito
    Private Sub B_Historico_Credito_Empresa_Click(sender As Object, e As RoutedEventArgs) Handles B_Historico_Credito_Empresa.Click

        ' Unlike the search screens, the history screen is created anew on every click and not
        ' cached.
        Dim Tela As New Tela_Financeiro_Credito_Lancamento_Historico
        AddHandler Tela.Fechou_Tela, Sub()
                                         '-----> Foca o Cursor do Teclado no Campo
                                         B_Historico_Credito_Empresa.Focus()
                                     End Sub

        Exibir_Tela(Tela, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 300, 0, True,
                    Sub()
                        Tela.B_Voltar_Historico.Focus()
                    End Sub,
                    Nothing, False, Nothing)

    End Sub
    '-----> Seleciona Cheques
    Private Sub B_Seleciona_Cheques_Click(sender As Object, e As RoutedEventArgs) Handles B_Seleciona_Cheques.Click
        ' Never assigned, so the screen is shown with a Nothing margin.
        Dim Margem As Nullable(Of Thickness)
        '-----> Verifica Se Foi Selecionado o Caixa
        If Tela_Pai.Controlador.Detalhe_Caixa.Valor_Salvar Is Nothing OrElse Tela_Pai.Controlador.Detalhe_Caixa.Valor_Salvar = 0 Then
            '-----> Aviso
            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz,
                                      Tela_Pai.Tela_Em_Si,
                                      "Atenção",
                                      "Informe o Caixa antes de selecionar os cheques.",
                                      Nothing, Nothing, False, "",
                                      S9_Funcoes.Tamanhos_Dialogo_Modal.Medio,
                                      Nothing,
                                      Tela_Pai.Caixa_Busca,
                                      Nothing, "", TextAlignment.Center, False, True, False)

            Exit Sub
        End If
        '-----> Verifica Se o Caixa Informado Mudou ou Se a Tela de Cheques Ainda Não Foram Abertas
        If Not Tela_Pesquisar_Cheques Is Nothing AndAlso (Tela_Pesquisar_Cheques.Controlador.Controlador_Dados.Detalhe_Caixa.Valor_Salvar = Tela_Pai.Controlador.Detalhe_Caixa.Valor_Salvar AndAlso Tela_Pai.Controlador.Lista_Cheques_Cliente.count <> 0) Then

        Else
            '-----> Cria a Tela de Busca
            Dim Controlador_Parcelas As New Classe_Financeiro_Contas_v2(S9_Ambiente.Enumerador.Financeiro.Pagar_Receber.Receber,
                              S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Tela_Financeiro)
            ' A fresh receivables controller is created for each rebuilt screen, limited to
            ' customer cheques.
            Tela_Pesquisar_Cheques = New Tela_Financeiro_Minha_Lista_Busca_Cheques(Controlador_Parcelas, Tela_Financeiro_Minha_Lista_Busca_Cheques.Tipo_Tela_Busca_Cheque.Cheque_De_Clientes)
            '-----> Determina o Caixa de Pesquisa da Tela de Cheques
            Tela_Pesquisar_Cheques.Ordem_Caixa = Tela_Pai.Controlador.Detalhe_Caixa.Valor_Salvar
            '-----> Limpa a Lista de cheques do Cliente
            Tela_Pai.Controlador.Limpa_Lista_Cheque_Cliente()
            '-----> Montam os Eventos de Retorno da Tela de Pesquisa de Parcelas
            AddHandler Tela_Pesquisar_Cheques.Entidades_Selecionadas, Sub(Parcelas As ObservableCollection(Of S9_Classe_Dados.IFinanceiro_Contas))
                                                                          '-----> Adiciona as Parcelas à Lista de Parcelas Selecionadas - Método Temporário
                                                                          Tela_Pai.Controlador.Adiciona_Lista_Cheque_Cliente(Parcelas.ToObservableCollection(Of S9_Classe_Dados.IFinanceiro_Contas)())
                                                                      End Sub

            ' Focus returns to the select-cheques button when the search screen closes.
            AddHandler Tela_Pesquisar_Cheques.Fechou_Tela, Sub()
                                                               '-----> Devolve o Foco Ao Controle
                                                               B_Seleciona_Cheques.Focus()
                                                           End Sub

        End If
        '-----> Exibe a Tela
        Exibir_Tela(Tela_Pesquisar_Cheques, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 300, 0, True,
                    Sub()
                        '-----> Foca o Cursor no Botão de Nova Busca
                        Tela_Pesquisar_Cheques.B_Nova_Busca.Focus()
                    End Sub,
                    Margem, False, Nothing)

    End Sub

#End Region

#End Region

    Private Sub UC_Rec_Credito_v2_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Tells bindings to read Tela_Pai again. By Loaded the control is in the visual tree, so
        ' the parent search can now succeed.
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Tela_Pai"))
    End Sub

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler _
        Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Opens the customer information screen for a grid row's button. The row item is converted to
    ''' Financeiro_Contas to read its Ordem_Cli_For.
    ''' </summary>
    Private Sub JaltaRioDataGridColuna_Botao_Botao_Clicado(sender As Object, e As JaltaRioControls.Botao_Clicado_EventArgs)
        '-----> Exibe a Tela de Informações do Cliente
        Dim Parcela As S9_Classe_Dados.Financeiro_Contas = e.Item
        ' The clicked element is passed along with the customer key, and the screen is shown with
        ' the finance module's border style.
        Dim Tela = New Tela_Informacoes(Parcela.Ordem_Cli_For, sender, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro)
        Exibir_Tela(Tela, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 200, 0, True, Nothing, Nothing, True, Nothing)
    End Sub


End Class
