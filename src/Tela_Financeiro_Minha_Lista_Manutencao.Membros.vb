Imports System.Collections.ObjectModel
Imports System.Threading.Tasks
Imports System.Windows
Imports System.Windows.Controls
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes

''' <summary>
''' The "my list" maintenance of accounts: the accounts found by the accounts search (AccountsSearchScreen over the
''' maintenance search, Classe_Financeiro_Contas_Manutencao_Busca, of the kind and origin of the maintenance
''' controller) are gathered in the user's list, and the action settles them through the receipt/payment screen
''' with the maintenance controller the screen keeps (Controlador_Dados). The custody, discount and returns screens
''' derive from it and give their own action, search options and columns.
''' </summary>
Partial Public Class Tela_Financeiro_Minha_Lista_Manutencao

#Region "Objetos"

    Private ReadOnly _Controlador_Dados As Classe_Financeiro_Contas_Manutencao_v2
    Private WithEvents _Tela_Busca As AccountsSearchScreen

    ''' <summary>The receipt/payment screen of the action (built by the action of each screen).</summary>
    Protected _Formas_Recebimento As ReceiptPaymentScreen

    ''' <summary>The wait shown while the accounts are settled.</summary>
    Protected Espera_Recebimento As New Espera_Circular

    Protected WithEvents Botao_Imprimir As Button
    Protected WithEvents Botao_Email As Button

    ''' <summary>The maintenance controller of the screen (the one passed to the constructor).</summary>
    Public ReadOnly Property Controlador_Dados As Classe_Financeiro_Contas_Manutencao_v2
        Get
            Return _Controlador_Dados
        End Get
    End Property

    ''' <summary>The accounts search of the screen.</summary>
    Public ReadOnly Property Filtro_Busca As AccountsSearchScreen
        Get
            Return _Tela_Busca
        End Get
    End Property

    ''' <summary>The columns of the two lists the user can show or hide.</summary>
    Public ReadOnly Property Configuracao_Minha_Lista As Selecao_Colunas.Configuracao
        Get
            Return New Selecao_Colunas.Configuracao(DataGrid_Lista_Filtrada.Columns.Concat(DataGrid_Minha_Lista.Columns))
        End Get
    End Property

    ''' <summary>The accounts chosen, read from the database, as the lines the slips printing takes.</summary>
    Protected ReadOnly Property Linhas_Boletos As List(Of Classe_Linha_Relatorio_Contas_Receber)
        Get
            Dim Ordens = Me.Controlador.Lista_Selecionados.Select(Function(C) C.Ordem).ToList()
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Return Contexto.Set(Of Financeiro_Contas)().Where(Function(C) Ordens.Contains(C.Ordem)).ToList().
                    Select(Function(C) New Classe_Linha_Relatorio_Contas_Receber(C)).ToList()
            End Using
        End Get
    End Property

#End Region

#Region "Construtor"

    ''' <summary>
    ''' Estilo_Grid: the columns (S9_Recursos/Minha_Lista), the maintenance grid when none; Funcao_Valor_Somatoria:
    ''' the value summed of each account, its total when none.
    ''' </summary>
    Public Sub New(Tela_Enum As Enumerador.Tela_Origem_Logs,
                   Controlador As Classe_Financeiro_Contas_Manutencao_v2,
                   Titulo_Acao As String,
                   Estilo_Grid As String,
                   UserControl_Lateral As UserControl,
                   UserControl_Lateral_Minha_Lista As UserControl,
                   Funcao_Valor_Somatoria As Func(Of IFinanceiro_Contas, Decimal))
        MyBase.New(Tela_Enum,
                   New Classe_Financeiro_Contas_Manutencao_Busca(Controlador.Tipo_RecPag, Controlador.Tela_Origem),
                   "",
                   Titulo_Acao,
                   If(String.IsNullOrEmpty(Estilo_Grid), "Minha_Lista_Manutencao_Grid", Estilo_Grid),
                   If(Funcao_Valor_Somatoria, Function(C) C.Valor_Total),
                   Function(C) C.Ordem,
                   Nothing,
                   UserControl_Lateral,
                   UserControl_Lateral_Minha_Lista)

        _Controlador_Dados = Controlador

        Disponibilidade_Help_Tela = True
        Disponibilidade_Menu_Opcoes = True
        Disponibilidade_Botao_Buscar = True
        Disponibilidade_Botao_Cancelar = True
        Mostrar_Minha_Lista = True
        Adicionar_Botoes_Sobre_Lista()
        Ligar_Paineis_Laterais(TryCast(UserControl_Lateral, MaintenanceSidePanel), TryCast(UserControl_Lateral_Minha_Lista, MyListMaintenanceSidePanel))

        _Tela_Busca = Instanciar_Tela_Busca(Me.Controlador.Controlador_Dados, Me.Tela_Raiz, Me.Tela_Em_Si)
        Configurar_Filtro(_Tela_Busca)

        ' The screen opens into the search.
        Clicou_Buscar()
    End Sub

    ''' <summary>
    ''' The prints of the side panels the menu gives the maintenance: slips (laser) and booklets of the accounts chosen,
    ''' and the slips by e-mail; no layout of invoices exists, so their items stay hidden.
    ''' </summary>
    Private Sub Ligar_Paineis_Laterais(Lateral As MaintenanceSidePanel, Lateral_Minha_Lista As MyListMaintenanceSidePanel)
        If Lateral IsNot Nothing Then
            Lateral.Menu_Emite_Faturas.Visibility = Visibility.Collapsed
            AddHandler Lateral.Clicou_Impressao_Boleto_Laser, Sub() Botao_Imprimir_Click(Lateral.B_Impressoes, Nothing)
            AddHandler Lateral.Clicou_Impressao_Carne, AddressOf Imprimir_Carnes
            AddHandler Lateral.Clicou_Email_Boleto_Laser, Sub() Tela_Financeiro_Minha_Lista_Manutencao_Imprimir(Lateral.B_Email, EventArgs.Empty)
        End If
        If Lateral_Minha_Lista IsNot Nothing Then
            CType(Lateral_Minha_Lista.Emite_Faturas_Minha_Lista.Parent, MenuItem).Visibility = Visibility.Collapsed
            AddHandler CType(Lateral_Minha_Lista.Emite_Boletos_Minha_Lista.Parent, MenuItem).Click, Sub() Botao_Imprimir_Click(Lateral_Minha_Lista.B_Impressoes_Minha_Lista, Nothing)
            AddHandler CType(Lateral_Minha_Lista.Emite_Carnes_Minha_Lista.Parent, MenuItem).Click, Sub() Imprimir_Carnes()
        End If
    End Sub

    ''' <summary>The booklets (Carne_Laser) of the accounts chosen, as the booklets screen generates and opens them.</summary>
    Private Async Sub Imprimir_Carnes()
        Dim Contas = Me.Controlador.Lista_Selecionados.Select(Function(C) C.Ordem).ToList()
        If Contas.Count = 0 Then
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "Selecione ao menos uma conta.")
            Exit Sub
        End If
        Dim Erros As New List(Of String)
        Dim Gerador As New Classe_Gera_Boletos(Sub(Recusadas) Erros.AddRange(Recusadas), Nothing, Nothing) With {.Carne = True}
        Await Task.Run(Sub() Gerador.Gerar_Boletos(Contas, Tela_De_Origem.Cadastro_Carnes))
        If Gerador.Processados.Count > 0 Then Gerador.Abrir_Boletos()
        If Erros.Count > 0 Then Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", String.Join(vbCrLf, Erros))
    End Sub

    ''' <summary>The print, e-mail and columns buttons above the footer.</summary>
    Private Sub Adicionar_Botoes_Sobre_Lista()
        Botao_Imprimir = New Button With {.Content = "Imprimir", .Margin = New Thickness(0, 2, 4, 0)}
        Botao_Email = New Button With {.Content = "E-mail", .Margin = New Thickness(0, 2, 4, 0)}
        Dim Botao_Colunas As New Button With {.Content = "Colunas", .Margin = New Thickness(0, 2, 4, 0)}
        AddHandler Botao_Colunas.Click, AddressOf Bt_Colunas_Click
        Dim Painel As New StackPanel With {.Orientation = Orientation.Horizontal}
        Painel.Children.Add(Botao_Imprimir)
        Painel.Children.Add(Botao_Email)
        Painel.Children.Add(Botao_Colunas)
        Me.UserControl_Pequeno_Sobre_Botoes.Children.Add(Painel)
        Me.UserControl_Pequeno_Sobre_Botoes.Visibility = Visibility.Visible
    End Sub

#End Region

#Region "Busca"

    Protected Overridable Function Instanciar_Tela_Busca(Controlador As IControlador_Financeiro_Busca, Tela_Raiz_Pai As Grid, Tela_Em_Si_Pai As Grid) As AccountsSearchScreen
        Return New AccountsSearchScreen(Controlador, Me, True, Tela_Raiz_Pai, Tela_Em_Si_Pai)
    End Function

    ''' <summary>The situations and options of the search the screen allows (every one by default).</summary>
    Protected Overridable Sub Configurar_Filtro(Filtro_Busca As AccountsSearchScreen)
    End Sub

    Private Sub _Tela_Busca_Concluiu_Pesquisa() Handles _Tela_Busca.Cancelou_Pesquisa, _Tela_Busca.Concluiu_Pesquisa
        Me.B_Nova_Busca.Focus()
        Alterar_Visibilidade_Colunas()
    End Sub

    ''' <summary>The columns the screen hides after each search (none by default).</summary>
    Protected Overridable Sub Alterar_Visibilidade_Colunas()
    End Sub

    Public Overridable ReadOnly Property Pode_Acessar_Tela_Configuracao_Busca As Boolean Implements IVerifica_Permissao_Tela_Configuracao_Busca.Pode_Acessar_Tela_Configuracao_Busca
        Get
            Return Classe_Permissoes_Telas_Configuracao.MANUTENCAO_CONTAS_RECEBER
        End Get
    End Property

#End Region

#Region "Botoes"

    Public Overrides Sub Clicou_Buscar()
        Modulo_Animacoes.Exibir_Tela(_Tela_Busca, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub

    Public Overrides Sub Clicou_Cancelar()
        Me.Fechar()
    End Sub

    Public Overrides Sub Clicou_Help_Tela()
        S9_Utilitarios_Dados.Arquivos_Ajuda.Abrir_Ajuda(Me.Tela_Enum)
    End Sub

    ''' <summary>The settings of the maintenance of its kind (receivables or payables), as the fiscal variant opens them.</summary>
    Public Overrides Sub Clicou_Menu_Configurar()
        Dim Tela_Configurar As UserControl
        If Controlador_Dados.Tipo_RecPag = Pagar_Receber.Pagar Then
            Tela_Configurar = New UC_Financeiro_Manutencao_Contas_Pagar_Configuracao(Controlador_Dados.Configuracoes_Manutencao)
        ElseIf Classe_Permissoes_Telas_Configuracao.MANUTENCAO_CONTAS_RECEBER Then
            Tela_Configurar = New UC_Financeiro_Manutencao_Receber_Configuracao(Controlador_Dados.Configuracoes_Manutencao)
        Else
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para abrir a tela de configurações.", Botao_Focado:=Me.MenuItem_Opcoes)
            Exit Sub
        End If
        Modulo_Animacoes.Exibir_Tela(Tela_Configurar, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub

    ''' <summary>Settles the accounts chosen through the receipt/payment screen.</summary>
    Public Overrides Sub Clicou_Executar_Acao()
        If Me.Controlador.Lista_Selecionados.Count = 0 Then
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "Selecione ao menos uma conta.", Botao_Focado:=Me.B_Receber)
            Exit Sub
        End If
        Try
            Me.Controlador_Dados.Formas_Recebimento_Pagamento = Nothing
            Me._Formas_Recebimento = New ReceiptPaymentScreen(Me.Controlador_Dados.Formas_Recebimento_Pagamento, Nothing, Nothing)
            Me._Formas_Recebimento.Controlador.Insere_Conta_Forma_Pagamento(Me.Controlador.Lista_Selecionados)
            Me.Configura_Recebimento_Pagamento(Observable.ToObservableCollection(Of IFinanceiro_Contas)(Me.Controlador.Lista_Selecionados))
            AddHandler Me._Formas_Recebimento.Confirmou, Async Sub() Await Formas_Recebimento_Confirmou()
            AddHandler Me._Formas_Recebimento.PreviewKeyDown, AddressOf Tela_PreviewKeyDown
            AddHandler Me._Formas_Recebimento.Cancelou, Sub() Modulo_Animacoes.Ocultar_Tela(Me._Formas_Recebimento, CallBack:=Sub() Me.B_Receber.Focus())
            Modulo_Animacoes.Exibir_Tela(Me._Formas_Recebimento, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
        Catch ex As Exception
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message)
        End Try
    End Sub

#End Region

#Region "Recebimento / Pagamento"

    ''' <summary>The forms of payment the maintenance settings allow, on the receipt/payment screen of the action.</summary>
    Protected Overridable Overloads Sub Configura_Recebimento_Pagamento(Lista_Selecionada As ObservableCollection(Of IFinanceiro_Contas))
        Dim Manutencao = Me.Controlador_Dados.Configuracoes_Manutencao
        With Me._Formas_Recebimento.Controlador.Configuracoes
            .Permite_Dinheiro = Manutencao.Permite_Dinheiro
            .Permite_Cheque = Manutencao.Permite_Cheque
            .Permite_Cheque_Pre = Manutencao.Permite_Cheque_Pre
            .Permite_Cartao_Credito = Manutencao.Permite_Cartao_Credito
            .Permite_Cartao_Debito = Manutencao.Permite_Cartao_Debito
            .Permite_Parcelamento = Manutencao.Permite_Parcelamento
            .Permite_Conta_Bancaria = Manutencao.Permite_Conta_Bancaria
            .Permite_Credito = Manutencao.Permite_Credito
            .Permite_Vale = Manutencao.Permite_Vale
            .Permite_Conta_Caderno = Manutencao.Permite_Conta_Caderno
            .Permite_Lancamento_Nao_Identificado = Manutencao.Permite_Lancamento_Nao_Identificado
            .Permite_Recebimento_Parcial = Manutencao.Permite_Recebimento_Parcial
        End With
        Me._Formas_Recebimento.Exibe_Grid_Data_Quitacao = True
        Me._Formas_Recebimento.Controlador.Data_Recebimento_Pagamento = Me.Controlador_Dados.Data_Quitacao
    End Sub

    ''' <summary>The forms of payment for the accounts chosen, given as a plain list.</summary>
    Protected Overloads Sub Configura_Recebimento_Pagamento(Lista_Selecionada As IEnumerable(Of IFinanceiro_Contas))
        Me.Configura_Recebimento_Pagamento(New ObservableCollection(Of IFinanceiro_Contas)(Lista_Selecionada))
    End Sub

    ''' <summary>
    ''' Settles the accounts chosen with what the receipt/payment screen holds; when settled, they leave the lists and
    ''' the receipt is printed as the screen says (Sempre_Imprimir, Perguntar_Por_Impressao).
    ''' </summary>
    Protected Overridable Async Function Formas_Recebimento_Confirmou() As Task
        Dim Recebeu As Boolean
        Espera_Recebimento = New Espera_Circular
        Modulo_Animacoes.Exibir_Tela(Espera_Recebimento, Me.Tela_Raiz, Me.Tela_Em_Si, True, 50)
        Try
            Recebeu = Await Me.Controlador_Dados.Receber(Me.Controlador.Lista_Selecionados, Not Ambiente.Toolkit.Senha_Esta_Bloqueada_Tempo_Aba_Financeiro)
        Catch ex As Exception
            Modulo_Animacoes.Ocultar_Tela(Espera_Recebimento, 50, 0, True, Sub() Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message))
            Exit Function
        End Try
        Modulo_Animacoes.Ocultar_Tela(Espera_Recebimento, 50)
        If Not Recebeu Then Exit Function

        Dim Concluir As Action = Sub()
                                     Me.Limpar_Minha_Lista()
                                     Me.Verifica_Configuracao_Apos_Concluir()
                                 End Sub
        If Sempre_Imprimir() Then
            Abrir_Tela_Recibo(Concluir, True)
        ElseIf Perguntar_Por_Impressao() Then
            Dim Pergunta As New Dialogo(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "Deseja imprimir o recibo?", {"Sim", "Não"}, {"Estilo_Botao_Busca", "Estilo_Botao_Apagar"}, False, "Sim")
            AddHandler Pergunta.Dialogo_Concluido, Sub(Dlg, Args)
                                                        If Dlg.Botao_Selecionado = "Sim" Then
                                                            Abrir_Tela_Recibo(Concluir, False)
                                                        Else
                                                            Concluir()
                                                        End If
                                                    End Sub
        Else
            Concluir()
        End If
    End Function

    ''' <summary>Whether the receipt of the accounts settled is asked for.</summary>
    Protected Overridable Function Perguntar_Por_Impressao() As Boolean
        Return True
    End Function

    ''' <summary>Whether the receipt of the accounts settled is always printed.</summary>
    Protected Overridable Function Sempre_Imprimir() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' The receipt of the accounts chosen (with the customer's open balance when the settings say so); Callback runs
    ''' once, when the receipt screen closes or when it fails to open.
    ''' </summary>
    Protected Sub Abrir_Tela_Recibo(Callback As Action, Obriga_Imprimir As Boolean)
        Try
            Dim Configuracoes = Me.Controlador_Dados.Configuracoes_Manutencao
            Dim Lista = Observable.ToObservableCollection(Of IFinanceiro_Contas)(Me.Controlador.Lista_Selecionados)
            Dim Recibo = Me.Controlador_Dados.Gerar_Recibo(Lista, Configuracoes.INCLUIR_SALDO_FUTURO, False, Obriga_Imprimir)
            Dim Tela_Recibo As New Tela_Financeiro_Recibo(Me.Controlador_Dados.Tela_Origem, Me.Controlador_Dados.Tipo_RecPag = Pagar_Receber.Pagar, False, False, False, Recibo, Obriga_Imprimir)
            AddHandler Tela_Recibo.Unloaded, Sub() Callback()
            Modulo_Animacoes.Exibir_Tela(Tela_Recibo, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
        Catch ex As Exception
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, Sub() Callback(), "", TextAlignment.Center, False, True, False)
        End Try
    End Sub

    ''' <summary>The accounts of the action leave the user's list and the found ones; the list panel closes.</summary>
    Protected Sub Limpar_Minha_Lista()
        Dim Concluidas = Me.Controlador.Lista_Selecionados
        Me.Controlador.Minha_Lista.Clear()
        Observable.RemoveRange(Me.Controlador.Lista_Filtrada, Concluidas)
        Me.Controlador.Lista_Filtrada_Selecionados.Clear()
        Me.Mostra_Esconde_Minha_Lista(True)
        Me.Envia_Propriedade_Alterada("Titulo_Acao")
    End Sub

    ''' <summary>After an action: the receipt/payment screen closes and the focus goes back to the found accounts.</summary>
    Protected Sub Verifica_Configuracao_Apos_Concluir()
        Modulo_Animacoes.Ocultar_Tela(Me._Formas_Recebimento, 300, 0, True, Sub() Me.DataGrid_Lista_Filtrada.Focus())
    End Sub

#End Region

#Region "Relatorios"

    ''' <summary>The report of the cheques in custody of the accounts given.</summary>
    Protected Sub Abrir_Relatorio_Cheques_Custodiados(Lista_Relatorio As ObservableCollection(Of IFinanceiro_Contas))
        Abrir_Relatorio_Parcelas(New Classe_Parcelas_Cheques_Descontados_Relatorio(True), Lista_Relatorio)
    End Sub

    ''' <summary>The report of the cheques and instalments discounted of the accounts given.</summary>
    Protected Sub Abrir_Relatorio_Parcelas_Cheques_Descontados(Lista_Relatorio As ObservableCollection(Of IFinanceiro_Contas))
        Abrir_Relatorio_Parcelas(New Classe_Parcelas_Cheques_Descontados_Relatorio(False), Lista_Relatorio)
    End Sub

    Private Sub Abrir_Relatorio_Parcelas(Relatorio As Classe_Parcelas_Cheques_Descontados_Relatorio, Lista_Relatorio As ObservableCollection(Of IFinanceiro_Contas))
        Try
            Dim Vencimentos = Lista_Relatorio.Select(Function(C) If(C.Data_Vencimento, C.Data_Emissao)).Where(Function(D) D.HasValue).Select(Function(D) D.Value).ToList()
            If Vencimentos.Count = 0 Then Exit Sub
            Relatorio.Tipo = If(Me.Controlador_Dados.Tipo_RecPag = Pagar_Receber.Pagar, 0, 1)
            Relatorio.Data_De = 1
            Relatorio.Data_Inicial = Vencimentos.Min()
            Relatorio.Data_Final = Vencimentos.Max()
            Relatorio.Pesquisar_Parcelas_Cheques(Lista_Relatorio.Select(Function(C) C.Ordem))
            Relatorio.Abrir_Relatorio()
        Catch ex As Exception
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message)
        End Try
    End Sub

#End Region

End Class
