' Lets the user pick open card entries of one kind (debit, credit or convênio card) and hands them
' back to whoever opened the screen. The constructor turns the chosen kind into a log origin and a
' title for the base list screen. It also presets the controller's shared filter to that card kind
' and open status, and wires up grid button clicks and search completion. Pesquisar validates the
' filters and starts the search, and Pesquisa_Concluida ends the wait state. Confirming raises
' Entidades_Selecionadas and then Fechou_Tela; cancelling or pressing Escape raises only
' Fechou_Tela.
Imports System.Data.Entity
Imports System.Windows
Imports JaltaRio_Classe_Dados
Imports System.Windows.Input
Imports S9_Ambiente
Imports S9_Ambiente.Ambiente
Imports JaltaRio_Funcoes
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Excecao.Excecoes

Public Class Tela_Financeiro_Minha_Lista_Busca_Cartoes
    Inherits Tela_Minha_Lista(Of Financeiro_Contas, IFinanceiro_Contas, Classe_Financeiro_Contas_Cartoes)

#Region "Enumeradores"
    ''' <summary>
    ''' Selects which card kind the screen searches; the value decides the log origin, the title,
    ''' the filter flags and the grid Tag suffix.
    ''' </summary>
    Public Enum Tipo_Tela_Busca_Cartao As Integer
        Cartao_Debito = 0
        Cartao_Credito = 1
        Cartao_Convenio = 2
    End Enum
#End Region

#Region "Eventos"
    ''' <summary>
    ''' Raised by Clicou_Executar_Acao with the controller's selected entries, before the screen
    ''' hides and Fechou_Tela follows.
    ''' </summary>
    Public Event Entidades_Selecionadas(ByVal Parcelas As IEnumerable(Of IFinanceiro_Contas))
    ''' <summary>
    ''' Raised only after the 300 hide animation ends, on both the confirm path and the cancel path.
    ''' </summary>
    Public Event Fechou_Tela()
#End Region

#Region "Propriedades Partes Frase"
    ''' <summary>
    ''' Card-specific wording supplied to the base list screen through these overrides.
    ''' </summary>
    Public Overrides ReadOnly Property Parte_Frase_Remover As String
        Get
            Return "o(s) cartão(ões) selecionado(s)"
        End Get
    End Property

    Public Overrides ReadOnly Property Parte_Frase_Remover_Todos As String
        Get
            Return "de cartões"
        End Get
    End Property

    Public Overrides ReadOnly Property Parte_Frase_Remover_Sem_Itens As String
        Get
            Return "um cartão"
        End Get
    End Property
#End Region

#Region "Metodos"
    Public Sub New(ByVal Controlador_Externo As Classe_Financeiro_Contas_Cartoes, ByVal Tipo_Tela As Tipo_Tela_Busca_Cartao)
        ' The nested If falls through to convênio for any value that is neither credit nor debit:
        ' Cartao_Credito gives _6 with the credit title, Cartao_Debito gives _7, and everything
        ' else gives _8 with "Retirar Cartões de Convênio". The filter control gets
        ' Controlador_Externo as DataContext, so its bindings edit the same filter object that is
        ' preset below.
        MyBase.New(If(Tipo_Tela = Tipo_Tela_Busca_Cartao.Cartao_Credito,
                                            Enumerador.Tela_Origem_Logs._6_Retirar_Cartoes_Credito,
                                            If(Tipo_Tela = Tipo_Tela_Busca_Cartao.Cartao_Debito,
                                               Enumerador.Tela_Origem_Logs._7_Retirar_Cartoes_Debito,
                                              Enumerador.Tela_Origem_Logs._8_Retirar_Cartoes_Convenio)),
                                            Controlador_Externo,
                                            If(Tipo_Tela = Tipo_Tela_Busca_Cartao.Cartao_Credito,
                                               "Retirar Cartões de Crédito",
                                               If(Tipo_Tela = Tipo_Tela_Busca_Cartao.Cartao_Debito,
                                                  "Retirar Cartões de Débito",
                                                  "Retirar Cartões de Convênio")),
                                            "Confirmar",
                                            "Minha_Lista_Busca_Cartoes",
                                            Function(F As IFinanceiro_Contas) F.Valor_Base,
                                            Function(F As IFinanceiro_Contas) F.Ordem,
                                            New UC_Financeiro_Minha_Lista_Busca_Cartoes_Filtros With {.DataContext = Controlador_Externo},
                                            Nothing,
                                            Nothing,
                                            Nothing,
                                            "Cancelar",
                                            Nothing)

        'Eventos
        DataGrid_Minha_Lista.AddHandler(JaltaRioControls.JaltaRioDataGridCell.Coluna_Botao_ClickEvent, New RoutedEventHandler(AddressOf Coluna_Botao_Clicado))
        ' Both grids send column button clicks to Coluna_Botao_Clicado, so the links work in the
        ' search results and in the user's own list alike.
        DataGrid_Lista_Filtrada.AddHandler(JaltaRioControls.JaltaRioDataGridCell.Coluna_Botao_ClickEvent, New RoutedEventHandler(AddressOf Coluna_Botao_Clicado))

        ' Only card account kinds stay searchable: cheque, boleto, carnê and carteira are switched
        ' off here.
        Controlador.Controlador_Dados.Pesquisa_Filtro.Check_Numero_Cartao = True
        Controlador.Controlador_Dados.Pesquisa_Filtro.Check_Emissao = True
        Controlador.Controlador_Dados.Pesquisa_Filtro.Tipo_Conta_Cheque = False
        Controlador.Controlador_Dados.Pesquisa_Filtro.Tipo_Conta_Boleto = False
        Controlador.Controlador_Dados.Pesquisa_Filtro.Tipo_Conta_Carne = False
        Controlador.Controlador_Dados.Pesquisa_Filtro.Tipo_Conta_Carteira = False
        Controlador.Controlador_Dados.Pesquisa_Filtro.Exclui_Cartao_Baixa_Automatica = False

        ' Exactly one card kind flag ends up True. Debit also turns Exclui_Cartao_Baixa_Automatica
        ' back to True after it was set False above. For Cartao_Debito the result is Debito True,
        ' Credito False, Convenio False and Exclui True; credit and convênio keep Exclui False.
        Select Case Tipo_Tela
            Case Tipo_Tela_Busca_Cartao.Cartao_Convenio
                Controlador.Controlador_Dados.Pesquisa_Filtro.Tipo_Conta_Cartao_Convenio = True
                Controlador.Controlador_Dados.Pesquisa_Filtro.Tipo_Conta_Cartao_Credito = False
                Controlador.Controlador_Dados.Pesquisa_Filtro.Tipo_Conta_Cartao_Debito = False
            Case Tipo_Tela_Busca_Cartao.Cartao_Credito
                Controlador.Controlador_Dados.Pesquisa_Filtro.Tipo_Conta_Cartao_Credito = True
                Controlador.Controlador_Dados.Pesquisa_Filtro.Tipo_Conta_Cartao_Convenio = False
                Controlador.Controlador_Dados.Pesquisa_Filtro.Tipo_Conta_Cartao_Debito = False
            Case Tipo_Tela_Busca_Cartao.Cartao_Debito
                Controlador.Controlador_Dados.Pesquisa_Filtro.Tipo_Conta_Cartao_Debito = True
                Controlador.Controlador_Dados.Pesquisa_Filtro.Tipo_Conta_Cartao_Credito = False
                Controlador.Controlador_Dados.Pesquisa_Filtro.Tipo_Conta_Cartao_Convenio = False
                Controlador.Controlador_Dados.Pesquisa_Filtro.Exclui_Cartao_Baixa_Automatica = True
        End Select

        Mostrar_Minha_Lista = True

        Margin = New Thickness(5)

        ' Ends the wait indicator that Pesquisar shows, once a successful search finishes.
        AddHandler Controlador.Controlador_Dados.Pesquisa_Concluida, AddressOf Controlador_Dados_Pesquisa_Concluida

        MinHeight = New GridLength(1, GridUnitType.Auto).Value
        MinWidth = New GridLength(1, GridUnitType.Auto).Value

        ' Only entries in the open situation are listed.
        Controlador.Controlador_Dados.Pesquisa_Filtro.Situacao_Em_Aberto = True

        ' Window chrome, help, menu and the base search button are hidden. Only confirm, the
        ' own-list action and cancel remain, and searching goes through Pesquisar.
        Botoes_Controle_Tela.Mostrar_Chanfro = False
        Botoes_Controle_Tela.Mostra_Fechar = False
        Botoes_Controle_Tela.Mostra_Maximizar_Restaurar = False
        Botoes_Controle_Tela.Mostra_Minimizar = False
        Botoes_Controle_Tela.Mostra_Acoplar_Desacoplar = False

        Disponibilidade_Help_Tela = False
        Disponibilidade_Menu_Opcoes = False
        Disponibilidade_Botao_Buscar = False
        Disponibilidade_Botao_Acao_Principal = True
        Disponibilidade_Botao_Acao_Minha_Lista = True
        Disponibilidade_Botao_Cancelar = True

        ' Appends the enum name to each grid's name, so the same grid carries a different Tag for
        ' each card kind.
        DataGrid_Lista_Filtrada.Tag = DataGrid_Lista_Filtrada.Name & "_" & Ex_Enumeradores.Ler_Nome(Tipo_Tela)
        DataGrid_Minha_Lista.Tag = DataGrid_Minha_Lista.Name & "_" & Ex_Enumeradores.Ler_Nome(Tipo_Tela)

    End Sub

    ''' <summary>
    ''' Assumes the filter control is child 0 of Grid_Host_Filtro_Busca. Focus returns to B_Busca
    ''' unless a date field is the cause of an error. The wait indicator shown here is hidden by
    ''' Pesquisa_Concluida on success, or in each Catch before the dialog opens.
    ''' </summary>
    Public Sub Pesquisar()
        Dim Filtros = CType(Grid_Host_Filtro_Busca.Children(0), UC_Financeiro_Minha_Lista_Busca_Cartoes_Filtros)
        Dim FocusTarget As Object = Filtros.B_Busca
        Exibir_Espera_Circular(Nothing)

        ' Must be set before validating and searching so the controller searches by the filters
        ' rather than some other way.
        Controlador.Controlador_Dados.Tipo_Pesquisa = Tipos_Pesquisa_Financeiro.Por_Filtros
        Try
            Controlador.Controlador_Dados.Valida_Preenchimento_Filtros()
            Controlador.Controlador_Dados.Pesquisar(False, False)
        Catch [Error] As Validacao.Campo_Obrigatorio_Branco
            ' Only the two date fields get an inline error message and focus; any other missing
            ' field shows just the dialog and focuses B_Busca.
            Select Case [Error].Nome_Campo
                Case "Data Inicial"
                    FocusTarget = Filtros.Data_Inicio
                    CType(Filtros.Data_Inicio, JaltaRioControls.JaltaRioTextBox).Mensagem_Erro = [Error].Message
                Case "Data Final"
                    FocusTarget = Filtros.Data_Fim
                    CType(Filtros.Data_Fim, JaltaRioControls.JaltaRioTextBox).Mensagem_Erro = [Error].Message
            End Select
            ' The dialog is shown in the callback, so it appears only after the wait indicator is
            ' gone; Exit Sub skips any further work.
            Ocultar_Espera_Circular(Sub() Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", [Error].Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, FocusTarget, Nothing, "", TextAlignment.Center, False, True, False))
            Exit Sub
        Catch Exception As Exception
            ' Any other failure, from validation or from the search, is shown with the title
            ' "Erro" and its message.
            Ocultar_Espera_Circular(Sub() Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", Exception.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, FocusTarget, Nothing, "", TextAlignment.Center, False, True, False))
            Exit Sub
        End Try
    End Sub

#End Region

#Region "Eventos e CallBacks"

    ''' <summary>
    ''' Quando clicar no botao buscar.
    ''' </summary>
    Public Overrides Sub Clicou_Buscar()

    End Sub

    ''' <summary>
    ''' Quando clicar no cancelar.
    ''' </summary>
    Public Overrides Sub Clicou_Cancelar()
        ' Cancelling never raises Entidades_Selecionadas, so the caller receives no selection.
        Ocultar_Tela(Me, 300, 0, True, Sub() RaiseEvent Fechou_Tela(), False, Nothing)
    End Sub

    ''' <summary>
    ''' Quando clica no botao de executar ação.
    ''' </summary>
    Public Overrides Sub Clicou_Executar_Acao()

        ' DirectCast throws if Lista_Selecionados is not an IEnumerable(Of IFinanceiro_Contas). It
        ' is raised before the hide, so subscribers get the selection before Fechou_Tela.
        RaiseEvent Entidades_Selecionadas(DirectCast(Controlador.Lista_Selecionados, IEnumerable(Of IFinanceiro_Contas)))

        Ocultar_Tela(Me, 300, 0, True, Sub() RaiseEvent Fechou_Tela(), False, Nothing)

    End Sub

    ''' <summary>
    ''' Quando clica no help da tela.
    ''' </summary>
    Public Overrides Sub Clicou_Help_Tela()

    End Sub

    ''' <summary>
    ''' Quando clica no menu de configurar.
    ''' </summary>
    Public Overrides Sub Clicou_Menu_Configurar()

    End Sub

    Private Sub Controlador_Dados_Pesquisa_Concluida(ByVal sender As Object, ByVal e As Pesquisa_ConcluidaEventArgs)
        ' After a search, focus moves to B_Receber once the wait indicator is hidden.
        Ocultar_Espera_Circular(Sub() Call Me.B_Receber.Focus())
    End Sub

    ''' <summary>
    ''' Dispatches on the header text of the clicked column and casts e.Item to IFinanceiro_Contas.
    ''' "Cli / For" opens an information panel anchored at the clicked cell. "Origem" opens the link
    ''' screen that matches Tela_Origem, and origin codes not listed below do nothing.
    ''' </summary>
    Private Sub Coluna_Botao_Clicado(ByVal sender As Object, ByVal e As JaltaRioControls.Botao_Clicado_EventArgs)

        Dim Conta = DirectCast(e.Item, IFinanceiro_Contas)

        Select Case e.Coluna.Header

            Case "Cli / For"
                Exibir_Tela(New Tela_Informacoes(Conta.Ordem_Cli_For, CType(sender, FrameworkElement), 2), Me.Tela_Raiz, Me.Tela_Em_Si, True, 200, 0, True, Nothing, Nothing, True, Nothing)

            Case "Origem"

                Select Case Conta.Tela_Origem

                    ' These six origins all open the financial account link screen for the entry's
                    ' Ordem.
                    Case Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem._13_Contas_Pagar) _
                    , Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem._12_Contas_Receber) _
                    , Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem._9_Cheques) _
                    , Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem._10_Cheques_Proprios) _
                    , Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem._27_Extrato_Cartao_Convenio) _
                    , Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem._20_Adiantamento_Ferias)
                        Exibir_Tela(New Tela_Link_Financeiro_Contas(Conta.Ordem, True, False, False, False), Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
                    Case Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem._15_Caixa)
                        Exibir_Tela(New Tela_Link_Caixa(Conta.Ordem, False), Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
                    Case Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem._1_Movimento)
                        Exibir_Tela(New Tela_Link_Movimento(Conta.Ordem, True, True), Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
                    Case Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem._7_Adiantamento_Dinheiro), Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem._6_Adiantamento_Dinheiro_A_Devolver)
                        Exibir_Tela(New Tela_Link_Credito_Cliente(Conta.Ordem, True, True), Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
                    Case Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem._32_Conta_Caderno), Ex_Enumeradores.Ler_Codigo(Enumerador.Financeiro.Tela_De_Origem._14_Vale)
                        Exibir_Tela(New Tela_Link_Conta_Caderno(Conta.Ordem, True), Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

                End Select

            Case Else
                ' A new button column needs a Case here; without one, every click on it throws.
                Throw New InvalidOperationException("Coluna não tratada.")

        End Select

    End Sub

    ''' <summary>
    ''' A Static local in an instance method lives per instance, so the focus move runs only on the
    ''' first Loaded, even if the screen is loaded again.
    ''' </summary>
    Private Sub Tela_Financeiro_Minha_Lista_Busca_Cheques_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded
        Static Ja_Carregado As Boolean = False
        If Ja_Carregado Then Exit Sub
        Ja_Carregado = True
        MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

    ''' <summary>
    ''' Escape is marked Handled before cancelling, so it goes no further. F11 first moves focus to
    ''' the filter's B_Busca, when the filter control is present, and then runs Pesquisar.
    ''' </summary>
    Private Sub Tela_Financeiro_Minha_Lista_Busca_Cartoes_PreviewKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.PreviewKeyDown
        Select Case e.Key
            Case Key.Escape
                e.Handled = True
                Clicou_Cancelar()
            Case Key.F11
                If Grid_Host_Filtro_Busca.Children.Count > 0 Then
                    CType(Grid_Host_Filtro_Busca.Children(0), UC_Financeiro_Minha_Lista_Busca_Cartoes_Filtros).B_Busca.Focus()
                End If
                Pesquisar()
        End Select
    End Sub

#End Region

End Class
