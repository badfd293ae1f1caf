' A cheque-search list screen built on the generic list screen. The constructor passes the base a
' title chosen by screen type, a sum function and a cheque filter control bound to the same
' controller. Inicializacao then fixes the shared Pesquisa_Filtro flags and hooks grid button
' clicks and search completion. Pesquisar either reads a typed barcode or checks the date ranges,
' fills default branch and cash-register filters, and starts the controller's search; a failed
' check shows a dialog instead. Confirming raises Entidades_Selecionadas with the selected
' accounts and then closes the screen, which raises Fechou_Tela.
Imports S9_Classe_Dados
Imports S9_Excecao
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes
Imports S9_Funcoes.Dialogo
Imports S9_Classes
Imports JaltaRioControls
Imports System.ComponentModel
Imports S9_Ambiente
Imports JaltaRio_Funcoes
Imports System.Linq.Expressions
Imports JaltaRio_Classe_Dados
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Collections.ObjectModel

Public Class Tela_Financeiro_Minha_Lista_Busca_Cheques
    Inherits Tela_Minha_Lista(Of Financeiro_Contas, IFinanceiro_Contas, Classe_Financeiro_Contas_v2)

#Region "Eventos"

#Region "Eventos Telas"

    ''' <summary>
    ''' Raised by Clicou_Executar_Acao with a separate collection of the controller's selected
    ''' accounts, just before the screen starts closing.
    ''' </summary>
    Public Event Entidades_Selecionadas(ByVal Parcelas As IEnumerable(Of IFinanceiro_Contas))
    ''' <summary>
    ''' Raised from the completion callback of Ocultar_Tela in Clicou_Cancelar, so it comes after
    ''' the hide animation on both the cancel and the confirm paths.
    ''' </summary>
    Public Event Fechou_Tela()
#End Region

#End Region

#Region "Enumeradores Internos"

    ''' <summary>
    ''' The value picks the constructor's title, the cheque-kind flags set in Inicializacao and the
    ''' suffix of both grids' Tag.
    ''' </summary>
    Public Enum Tipo_Tela_Busca_Cheque
        Cheque_A_Vista
        Cheque_Pre
        Cheque_De_Clientes
    End Enum
#End Region


#Region "Variaveis"
    ''' <summary>
    ''' Assigned in the constructor after the base constructor returns and before Inicializacao,
    ''' which branches on it.
    ''' </summary>
    Protected _Tipo_Tela As Tipo_Tela_Busca_Cheque

#End Region

#Region "Propriedades"

#Region "Tela"

    ''' <summary>
    ''' Fixed wording pieces the base list screen reads for its removal texts, worded for cheques.
    ''' </summary>
    Public Overrides ReadOnly Property Parte_Frase_Remover As String
        Get
            Return "o(s) cheque(s) selecionado(s)"
        End Get
    End Property

    Public Overrides ReadOnly Property Parte_Frase_Remover_Todos As String
        Get
            Return "de cheques"
        End Get
    End Property

    Public Overrides ReadOnly Property Parte_Frase_Remover_Sem_Itens As String
        Get
            Return "um cheque"
        End Get
    End Property

#End Region


#Region "Objeto"



    ''' <summary>
    ''' The setter raises a change notification by property name so bindings refresh.
    ''' </summary>
    Public Property Mostrar_Todas_Filiais_Caixas As Boolean
        Get
            Return _Mostrar_Todas_Filiais_Caixas
        End Get
        Set(ByVal value As Boolean)
            _Mostrar_Todas_Filiais_Caixas = value

            Envia_Propriedade_Alterada("Mostrar_Todas_Filiais_Caixas")
        End Set
    End Property
    Private _Mostrar_Todas_Filiais_Caixas As Boolean

    ''' <summary>
    ''' Pesquisar writes this into the cash-register filter when no cash register is chosen and
    ''' Buscar_Todas_Filiais_Caixas is False.
    ''' </summary>
    Public Property Ordem_Caixa As Integer
        Get
            Return _Ordem_Caixa
        End Get
        Set(ByVal value As Integer)
            _Ordem_Caixa = value

            Envia_Propriedade_Alterada("Ordem_Caixa")
        End Set
    End Property
    Private _Ordem_Caixa As Integer

    ''' <summary>
    ''' When True, Pesquisar resets the branch and cash-register filters instead of filling them
    ''' with the current branch and Ordem_Caixa.
    ''' </summary>
    Public Property Buscar_Todas_Filiais_Caixas As Boolean
        Get
            Return _Buscar_Todas_Filiais_Caixas
        End Get
        Set(ByVal value As Boolean)
            _Buscar_Todas_Filiais_Caixas = value

            Envia_Propriedade_Alterada("Buscar_Todas_Filiais_Caixas")
        End Set
    End Property
    Private _Buscar_Todas_Filiais_Caixas As Boolean

#End Region

#End Region


#Region "Construtores e Destruidores"

    ''' <summary>
    ''' The cheques search of the cash register (cheques on sight or pre-dated) and of a receipt (the customers'
    ''' cheques): the list of the accounts controller given, with the cheque filters; Funcao_Valor_Somatoria sums the
    ''' list (the accounts' total when not given).
    ''' </summary>
    Public Sub New(ByVal Controlador_Externo As Classe_Financeiro_Contas_v2, ByVal Tipo_Tela As Tipo_Tela_Busca_Cheque,
                   Optional ByVal Funcao_Valor_Somatoria As Func(Of IFinanceiro_Contas, Decimal) = Nothing)
        ' Title by type: Cheque_A_Vista gives "Retirar Cheques à Vista", Cheque_Pre gives "Retirar
        ' Cheques Pré-Datados", and Cheque_De_Clientes falls through to "Cheques de Clientes". The
        ' filter control gets the same controller as DataContext, so its bindings edit the
        ' Pesquisa_Filtro that this screen also sets.
        MyBase.New(Enumerador.Tela_Origem_Logs.Caixa_Movimento_v2,
                   Controlador_Externo,
                   If(Tipo_Tela = Tipo_Tela_Busca_Cheque.Cheque_A_Vista, "Retirar Cheques à Vista",
                      If(Tipo_Tela = Tipo_Tela_Busca_Cheque.Cheque_Pre, "Retirar Cheques Pré-Datados", "Cheques de Clientes")),
                   "Confirmar",
                   "Minha_Lista_Busca_Cheques",
                   If(Funcao_Valor_Somatoria, Function(F As IFinanceiro_Contas) F.Valor_Total),
                   Function(F As IFinanceiro_Contas) F.Ordem,
                   New ChequeFiltersControl With {.DataContext = Controlador_Externo})
        ' Must come before Inicializacao, which reads _Tipo_Tela for the filter flags and the grid
        ' tags.
        _Tipo_Tela = Tipo_Tela
        Inicializacao()
    End Sub

#End Region

#Region "Metodos Privados"

    Private Sub Inicializacao()

        ' Both grids route their button-column clicks to one handler, which tells columns apart by
        ' header text.
        Me.DataGrid_Minha_Lista.AddHandler(JaltaRioControls.JaltaRioDataGridCell.Coluna_Botao_ClickEvent, New RoutedEventHandler(AddressOf Coluna_Botao_Clicado))


        Me.DataGrid_Lista_Filtrada.AddHandler(JaltaRioControls.JaltaRioDataGridCell.Coluna_Botao_ClickEvent, New RoutedEventHandler(AddressOf Coluna_Botao_Clicado))

        ' These filter flags are set on every screen type; the cheque-number, emission and
        ' due-date criteria are switched on.
        Controlador.Controlador_Dados.Pesquisa_Filtro.Check_Numero_Cheque = True
        Controlador.Controlador_Dados.Pesquisa_Filtro.Check_Emissao = True
        Controlador.Controlador_Dados.Pesquisa_Filtro.Check_Vencimento = True

        ' Cheque_A_Vista and Cheque_Pre each set only their own flag to True; the customers'
        ' screen sets both to False, so no cheque-kind restriction applies.
        If _Tipo_Tela = Tipo_Tela_Busca_Cheque.Cheque_A_Vista Then
            Controlador.Controlador_Dados.Pesquisa_Filtro.Somente_Cheque_A_Vista = True
        ElseIf _Tipo_Tela = Tipo_Tela_Busca_Cheque.Cheque_Pre Then
            Controlador.Controlador_Dados.Pesquisa_Filtro.Somente_Cheque_Pre = True
        Else
            Controlador.Controlador_Dados.Pesquisa_Filtro.Somente_Cheque_A_Vista = False
            Controlador.Controlador_Dados.Pesquisa_Filtro.Somente_Cheque_Pre = False
        End If

        Mostrar_Minha_Lista = True
        MyBase.Margin = New Thickness(5)

        ' Every search this controller finishes lands in Controlador_Dados_Pesquisa_Concluida,
        ' which hides the spinner that Pesquisar shows.
        AddHandler Controlador.Controlador_Dados.Pesquisa_Concluida, AddressOf Controlador_Dados_Pesquisa_Concluida

        MyBase.MinHeight = New GridLength(1, GridUnitType.Auto).Value
        MyBase.MinWidth = New GridLength(1, GridUnitType.Auto).Value

        ' Open and returned situations are both switched on for every type.
        Controlador.Controlador_Dados.Pesquisa_Filtro.Situacao_Em_Aberto = True
        Controlador.Controlador_Dados.Pesquisa_Filtro.Situacao_Devolvido = True

        ' The window-control buttons are all hidden, so the screen closes only through Cancelar,
        ' Escape or the confirm action.
        Botoes_Controle_Tela.Mostrar_Chanfro = False
        Botoes_Controle_Tela.Mostra_Fechar = False
        Botoes_Controle_Tela.Mostra_Maximizar_Restaurar = False
        Botoes_Controle_Tela.Mostra_Minimizar = False
        Botoes_Controle_Tela.Mostra_Acoplar_Desacoplar = False

        ' Limits the search to cheque-type accounts.
        Controlador.Controlador_Dados.Pesquisa_Filtro.Tipo_Conta_Cheque = True

        Me.Disponibilidade_Help_Tela = False
        Me.Disponibilidade_Menu_Opcoes = False
        ' The base search button is off and Clicou_Buscar is empty; searches run through
        ' Pesquisar, reached by F11 here.
        Me.Disponibilidade_Botao_Buscar = False

        Me.Disponibilidade_Botao_Acao_Principal = True
        Me.Disponibilidade_Botao_Acao_Minha_Lista = True
        Me.Disponibilidade_Botao_Cancelar = True

        Me.Titulo_Grid.Text = "Resultado da Busca"

        ' Each screen type gets its own Tag, the grid name plus "_" plus the name
        ' Ex_Enumeradores.Ler_Nome returns for the type.
        Me.DataGrid_Lista_Filtrada.Tag = Me.DataGrid_Lista_Filtrada.Name & "_" & Ex_Enumeradores.Ler_Nome(Me._Tipo_Tela)
        Me.DataGrid_Minha_Lista.Tag = Me.DataGrid_Minha_Lista.Name & "_" & Ex_Enumeradores.Ler_Nome(Me._Tipo_Tela)

    End Sub

    ''' <summary>
    ''' Builds the query in one of two modes, then either calls the controller's Pesquisar or shows
    ''' one error message. The spinner shown at the start is hidden on both paths: through
    ''' Ocultar_Espera_Circular before the dialog on error, and in
    ''' Controlador_Dados_Pesquisa_Concluida on success.
    ''' </summary>
    Public Sub Pesquisar()

        ' Stays empty while input is valid; any text set below skips the search and becomes the
        ' dialog message.
        Dim _Msg_Erro As String = ""

        Me.Exibir_Espera_Circular(Nothing)

        ' Focus target after the error dialog; replaced by the filter control's B_Busca when the
        ' filter host has a child.
        Dim _Controle_Foco As Control = Me.B_Nova_Busca

        ' Barcode mode: a missing code, a code of the wrong length and a code Ler_Codigo_Barras
        ' rejects all give the same message.
        If Controlador.Controlador_Dados.Leitura_Cheque Then

            Dim _Cheques As New S9_Utilitarios_Dados.Classe_Cheques

            'Primeiro verifica se foi digitado um codigo de barras
            If Not Controlador.Controlador_Dados.Codigo_Digitavel Is Nothing Then

                Dim _Codigo_Digitavel As String = Controlador.Controlador_Dados.Codigo_Digitavel.Trim

                ' Only trimmed lengths of 30 or 34 are parsed; a 33-character code goes straight
                ' to the error.
                If _Codigo_Digitavel.Length = 30 Or _Codigo_Digitavel.Length = 34 Then

                    If _Cheques.Ler_Codigo_Barras(_Codigo_Digitavel) Then

                        ' The list is replaced by the single unique key read from the code, so the
                        ' search targets only that cheque and only while it is open.
                        Controlador.Controlador_Dados.Pesquisa_Filtro.Lista_Cheques_Carnes.Clear()
                        Controlador.Controlador_Dados.Pesquisa_Filtro.Lista_Cheques_Carnes.Add(_Cheques.Chave_Unica)

                        Controlador.Controlador_Dados.Tipo_Pesquisa = Tipos_Pesquisa_Financeiro.Pesquisa_Por_Codigo_Interno_De_Barras
                        Controlador.Controlador_Dados.Pesquisa_Filtro.Somente_Cheques_Em_Aberto = True

                        ' Cleared only after a successful read, so a rejected code stays for
                        ' correction.
                        Controlador.Controlador_Dados.Codigo_Digitavel = ""

                    Else

                        _Msg_Erro = "Código inválido para cheque."

                    End If
                Else

                    _Msg_Erro = "Código inválido para cheque."

                End If
            Else

                _Msg_Erro = "Código inválido para cheque."

            End If
        Else
            ' Filter mode: each date pair must be empty on both sides, or filled on both sides
            ' with start not after end. The first failing check wins; for example, an emission end
            ' date with no start gives the 'Data de Emissão Inicial' message and the due dates are
            ' not checked.
            Controlador.Controlador_Dados.Tipo_Pesquisa = Tipos_Pesquisa_Financeiro.Pesquisa_Por_Filtro

            With Controlador.Controlador_Dados.Pesquisa_Filtro
                'Datas De E Ate
                If .Data_Emissao_De Is Nothing AndAlso Not .Data_Emissao_Ate Is Nothing Then
                    _Msg_Erro = "O campo 'Data de Emissão Inicial' deve ser preenchido."

                ElseIf .Data_Emissao_Ate Is Nothing AndAlso Not .Data_Emissao_De Is Nothing Then
                    _Msg_Erro = "O campo 'Data de Emissão Final' deve ser preenchido."

                ElseIf Not .Data_Emissao_De Is Nothing AndAlso Not .Data_Emissao_Ate Is Nothing AndAlso .Data_Emissao_De > .Data_Emissao_Ate Then
                    _Msg_Erro = "O campo 'Data de Emissão Inicial' não pode ser superior ao campo 'Data de Emissão Final'. Favor corrigir."

                ElseIf .Data_Vencimento_De Is Nothing AndAlso Not .Data_Vencimento_Ate Is Nothing Then
                    _Msg_Erro = "O campo 'Data de Vencimento Inicial' deve ser preenchido."

                ElseIf .Data_Vencimento_Ate Is Nothing AndAlso Not .Data_Vencimento_De Is Nothing Then
                    _Msg_Erro = "O campo 'Data de Vencimento Final' deve ser preenchido."

                ElseIf Not .Data_Vencimento_De Is Nothing AndAlso Not .Data_Vencimento_Ate Is Nothing AndAlso .Data_Vencimento_De > .Data_Vencimento_Ate Then
                    _Msg_Erro = "O campo 'Data de Vencimento Inicial' não pode ser superior ao campo 'Data de Vencimento Final'. Favor corrigir."
                End If

            End With
        End If

        '----CHEQUES
        If String.IsNullOrWhiteSpace(_Msg_Erro) Then

            ' Branch and cash register are filled only when left empty, using the current branch's
            ' Ordem and Ordem_Caixa; Desabilita_Buscas is True during each assignment and False
            ' again afterwards.
            If Not Me.Buscar_Todas_Filiais_Caixas Then

                If Controlador.Controlador_Dados.Pesquisa_Filtro.Detalhe_Filial.Valor_Salvar Is Nothing Then
                    Controlador.Controlador_Dados.Pesquisa_Filtro.Detalhe_Filial.Desabilita_Buscas = True
                    Controlador.Controlador_Dados.Pesquisa_Filtro.Detalhe_Filial.Valor_Salvar = Ambiente.Filial_Atual.Instancia.Ordem
                    Controlador.Controlador_Dados.Pesquisa_Filtro.Detalhe_Filial.Desabilita_Buscas = False
                End If
                If Controlador.Controlador_Dados.Pesquisa_Filtro.Detalhe_Caixa.Valor_Salvar Is Nothing Then
                    Controlador.Controlador_Dados.Pesquisa_Filtro.Check_Caixa = True
                    Controlador.Controlador_Dados.Pesquisa_Filtro.Detalhe_Caixa.Desabilita_Buscas = True
                    Controlador.Controlador_Dados.Pesquisa_Filtro.Detalhe_Caixa.Valor_Salvar = Me.Ordem_Caixa
                    Controlador.Controlador_Dados.Pesquisa_Filtro.Detalhe_Caixa.Desabilita_Buscas = False
                End If
            Else
                ' For all branches, both details are reset and the cash-register check is turned
                ' off, so neither limits the search.
                Controlador.Controlador_Dados.Pesquisa_Filtro.Detalhe_Filial.Inicializar()
                Controlador.Controlador_Dados.Pesquisa_Filtro.Check_Caixa = False
                Controlador.Controlador_Dados.Pesquisa_Filtro.Detalhe_Caixa.Inicializar()

            End If

            ' Results and errors come back through the Pesquisa_Concluida event handled below.
            Controlador.Controlador_Dados.Pesquisar(False, False)
        Else

            ' The first child of the filter host is cast to ChequeFiltersControl, the control type
            ' the constructor hands to the base.
            If Me.Grid_Host_Filtro_Busca.Children.Count > 0 Then

                Dim _Cont_Filtro As ChequeFiltersControl = Me.Grid_Host_Filtro_Busca.Children(0)

                _Controle_Foco = _Cont_Filtro.B_Busca

            End If

            ' The dialog is shown only after the spinner is hidden, and focus goes to
            ' _Controle_Foco.
            Me.Ocultar_Espera_Circular(Sub()
                                           Dialogo.Exibir(Me.Tela_Raiz,
                                                          Me.Tela_Em_Si,
                                                          "Atenção",
                                                          _Msg_Erro,
                                                          Nothing,
                                                          Nothing,
                                                          False,
                                                          "",
                                                          Tamanhos_Dialogo_Modal.Normal,
                                                          Nothing,
                                                          _Controle_Foco,
                                                          Nothing,
                                                          "",
                                                          TextAlignment.Center,
                                                          False,
                                                          True,
                                                          False)
                                       End Sub)
        End If

    End Sub

#End Region

#Region "Metodos Publicos"

#Region "Metodos Publicos Substituiveis"

    ''' <summary>
    ''' Left empty because the base search button is disabled in Inicializacao.
    ''' </summary>
    Public Overrides Sub Clicou_Buscar()
    End Sub

    ''' <summary>
    ''' Hides this screen over 300 and raises Fechou_Tela in the completion callback, so listeners
    ''' hear of the close only after the animation.
    ''' </summary>
    Public Overrides Sub Clicou_Cancelar()

        Ocultar_Tela(Me,
                     300,
                     0,
                     True,
                     Sub()
                         RaiseEvent Fechou_Tela()
                     End Sub,
                     False,
                     Nothing)
    End Sub

    Public Overrides Sub Clicou_Executar_Acao()

        ' A new collection holds the selection, so later changes to the controller's
        ' Lista_Selecionados do not change which items the subscribers received.
        Dim _Lista_Parcelas As New ObservableCollection(Of IFinanceiro_Contas)

        JaltaRio_Funcoes.Observable.AddRange(_Lista_Parcelas, Me.Controlador.Lista_Selecionados)

        RaiseEvent Entidades_Selecionadas(_Lista_Parcelas)

        ' Closing after the event means subscribers get Entidades_Selecionadas before Fechou_Tela.
        Me.Clicou_Cancelar()

    End Sub

    Public Overrides Sub Clicou_Help_Tela()

    End Sub

    Public Overrides Sub Clicou_Menu_Configurar()
    End Sub

#End Region

#Region "Métodos Publicos Complementares"


#End Region

#End Region

#Region "Funcoes Gerais (Friends, Publics...)"


#End Region

#Region "Eventos Privados"

    ''' <summary>
    ''' Dispatches on the clicked column's header text, which must match the grid's headers exactly:
    ''' "Cli / For" opens the client or supplier information, "Origem" opens a link screen picked by
    ''' the row's Tela_Origem, and any other header throws.
    ''' </summary>
    Private Sub Coluna_Botao_Clicado(sender As Object, e As Botao_Clicado_EventArgs)

        Dim _Parcela As IFinanceiro_Contas = e.Item

        Select Case CType(e.Coluna, DataGridColumn).Header

            Case "Cli / For"
                Dim _Tela_Informacoes As New Tela_Informacoes(_Parcela.Ordem_Cli_For, sender, Ambiente.Estilo_Borda_Fundo_Modulos.Azul_Claro)

                Dim _Grid_Raiz As Grid = Me.Tela_Raiz
                Dim _Em_Si As Grid = Me.Tela_Em_Si

                ' When this list sits inside a MovementScreenBase, the information panel is placed
                ' over that screen's root grids instead of this list's own.
                Dim _Tela_Movimento As MovementScreenBase = Arvore_Visual.Localiza_Visual_Parent(Of MovementScreenBase)(Me, Nothing)

                If _Tela_Movimento IsNot Nothing Then
                    _Grid_Raiz = _Tela_Movimento.Tela_Raiz
                    _Em_Si = _Tela_Movimento.Tela_Em_Si
                End If

                Exibir_Tela(CType(_Tela_Informacoes, FrameworkElement),
                            _Grid_Raiz,
                            _Em_Si,
                            True, 200, 0, True, Nothing, Nothing, True, Nothing)

            Case "Origem"


                ' Origin codes are compared to Ex_Enumeradores.Ler_Codigo values; a code matching
                ' none of these cases opens nothing.
                Select Case _Parcela.Tela_Origem


                    Case Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Conta_A_Pagar),
                         Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Conta_A_Receber),
                         Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Conta_Recorrente),
                         Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.SubConta_Nota_Entrada),
                         Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Cheque),
                         Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Emprestimo)

                        Dim _Tela_Link_Financeiro As New Tela_Link_Financeiro_Contas(_Parcela.Ordem, True, False, False, False)

                        Exibir_Tela(CType(_Tela_Link_Financeiro, FrameworkElement),
                                    Me.Tela_Raiz,
                                    Me.Tela_Em_Si,
                                    True, 300, 0, True, Nothing, Nothing, True, Nothing)

                    Case Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Caixa)

                        Dim _Tela_Link_Caixa As New Tela_Link_Caixa(_Parcela.Ordem, False)

                        Exibir_Tela(CType(_Tela_Link_Caixa, FrameworkElement),
                                    Me.Tela_Raiz,
                                    Me.Tela_Em_Si,
                                    True, 300, 0, True, Nothing, Nothing, True, Nothing)

                    Case Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Movimento_Estoque)

                        Dim _Tela_Link_Movimento As New Tela_Link_Movimento(_Parcela.Ordem, True, True)

                        Exibir_Tela(CType(_Tela_Link_Movimento, FrameworkElement),
                                    Me.Tela_Raiz,
                                    Me.Tela_Em_Si,
                                    True, 300, 0, True, Nothing, Nothing, True, Nothing)

                    Case Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Recebimento_A_Vista),
                         Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.OS)

                        Dim _Tela_Link_Credito As New Tela_Link_Credito_Cliente(_Parcela.Ordem, True, True)

                        Exibir_Tela(CType(_Tela_Link_Credito, FrameworkElement),
                                    Me.Tela_Raiz,
                                    Me.Tela_Em_Si,
                                    True, 300, 0, True, Nothing, Nothing, True, Nothing)

                    Case Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Conta_Caderno),
                         Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Financeiro.Tela_De_Origem.Conta_A_Receber_Parcela)

                        Dim _Tela_Link_Caderno As New Tela_Link_Conta_Caderno(_Parcela.Ordem, True)

                        Exibir_Tela(CType(_Tela_Link_Caderno, FrameworkElement),
                                    Me.Tela_Raiz,
                                    Me.Tela_Em_Si,
                                    True, 300, 0, True, Nothing, Nothing, True, Nothing)

                End Select

            Case Else

                ' A new button column with a different header reaches this throw until it gets its
                ' own Case.
                Throw New InvalidOperationException("Coluna não tratada.")

        End Select


    End Sub

    ''' <summary>
    ''' On error, shows the exception message; only after that dialog closes are the spinner hidden
    ''' and B_Receber focused. Without an error it hides the spinner and focuses B_Receber at once.
    ''' </summary>
    Private Sub Controlador_Dados_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs)

        If Not e.Exception Is Nothing Then

            Dialogo.Exibir(Tela_Raiz,
                           Tela_Em_Si,
                           "Atenção",
                           e.Exception.Message,
                           Nothing,
                           Nothing,
                           False,
                           "",
                           Tamanhos_Dialogo_Modal.Normal,
                           Nothing,
                           Me.B_Receber,
                           Sub()

                               Me.Ocultar_Espera_Circular(Sub()

                                                              Me.B_Receber.Focus()

                                                          End Sub)

                           End Sub,
                           "",
                           TextAlignment.Center,
                           False,
                           True,
                           False)
            ' Leaves early so the success branch's hide is not run as well.
            Exit Sub

        Else

            Me.Ocultar_Espera_Circular(Sub()

                                           Me.B_Receber.Focus()

                                       End Sub)
        End If

    End Sub


    ''' <summary>
    ''' The Static flag persists per instance across calls, so focus moves only on the first Loaded
    ''' even if the screen is loaded again.
    ''' </summary>
    Private Sub Tela_Financeiro_Minha_Lista_Busca_Cheques_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles Me.Loaded

        Static Me_Loaded_Control As Boolean = False

        If Me_Loaded_Control Then Exit Sub

        Me_Loaded_Control = True

        ' Moves keyboard focus to the next focusable element inside this screen.
        Me.MoveFocus(New Input.TraversalRequest(Windows.Input.FocusNavigationDirection.Next))

    End Sub

    ''' <summary>
    ''' Escape closes only while B_Cancelar is enabled. F11 first moves focus to the filter's
    ''' B_Busca and returns without searching when that button is disabled; with no filter child it
    ''' still calls Pesquisar.
    ''' </summary>
    Private Sub Tela_Financeiro_Minha_Lista_Busca_Cartoes_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown

        Select Case e.Key
            Case Input.Key.Escape

                e.Handled = True

                If Me.B_Cancelar.IsEnabled Then Me.Clicou_Cancelar()

            Case Input.Key.F11

                e.Handled = True

                If Me.Grid_Host_Filtro_Busca.Children.Count > 0 Then
                    Dim _Cont_Filtro As ChequeFiltersControl = Me.Grid_Host_Filtro_Busca.Children(0)
                    If Not _Cont_Filtro.B_Busca.IsEnabled Then Exit Sub
                    _Cont_Filtro.B_Busca.Focus()
                End If

                Me.Pesquisar()

        End Select

    End Sub

#End Region

End Class
