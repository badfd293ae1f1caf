Imports System.Collections.ObjectModel
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes.Funcoes.Financeiras_Matematicas
Imports JaltaRio_Funcoes

''' <summary>
''' The collection of overdue accounts, as the account and customer screens read it: the collection steps
''' taken on an account (View_Financeiro_Cobranca_Passos, by Ordem_Conta_Pagar, its branch and kind), its history,
''' and the summary of the accounts chosen (Resumo).
''' The collection screen works on the same rows: each account in collection has one open step (not Concluido),
''' made from the step group of its branch and kind (Grupos_Passos_Cobranca_Itens). Taking a step (Concluir_Passos)
''' closes it with its history and opens the next step of the group, due Dias_Atraso days after the account's due date.
''' </summary>
Public Class Classe_Cobranca_Manutencao
    Inherits BindableBase

    ''' <summary>What the accounts chosen add up to.</summary>
    Public Class Resumo_Contas
        Public Property Quantidade As Integer
        Public Property Clientes As Integer
        Public Property Valor_Total As Decimal
        Public Property Vencimento_Mais_Antigo As Date?
    End Class

    Private _Lista_Passos_Conta As New ObservableCollection(Of View_Financeiro_Cobranca_Passos)
    Private _Lista_Historico_Cobranca As New ObservableCollection(Of View_Financeiro_Cobranca_Passos)
    Private _Resumo As New Resumo_Contas

    ''' <summary>The collection steps of the account read by Ler_Itens_Passos_Cobranca_Conta.</summary>
    Public Property Lista_Passos_Conta As ObservableCollection(Of View_Financeiro_Cobranca_Passos)
        Get
            Return _Lista_Passos_Conta
        End Get
        Set(value As ObservableCollection(Of View_Financeiro_Cobranca_Passos))
            SetProperty(_Lista_Passos_Conta, value)
        End Set
    End Property

    ''' <summary>The history read by Ler_Historico_Cobranca or Carrega_Historicos_Conta.</summary>
    Public Property Lista_Historico_Cobranca As ObservableCollection(Of View_Financeiro_Cobranca_Passos)
        Get
            Return _Lista_Historico_Cobranca
        End Get
        Set(value As ObservableCollection(Of View_Financeiro_Cobranca_Passos))
            SetProperty(_Lista_Historico_Cobranca, value)
        End Set
    End Property

    Public Property Resumo As Resumo_Contas
        Get
            Return _Resumo
        End Get
        Set(value As Resumo_Contas)
            SetProperty(_Resumo, value)
        End Set
    End Property

#Region "Collection screen"

    Private _Lista_Contas_Passo As New ObservableCollection(Of View_Financeiro_Cobranca_Passos)
    Private _Passo_Selecionado As View_Financeiro_Cobranca_Passos
    Private _Ordem_Cli_For As Integer
    Private _Contas_Selecionadas As New List(Of View_Financeiro_Cobranca_Passos)
    Private _Filtro As Classe_Financeiro_Cobranca_Manutencao_Filtro
    Private _Lista_Resultados As New ObservableCollection(Of View_Financeiro_Cobranca_Passos)
    Private _Controlador_Permissoes_Email As Permissoes_Email

    ''' <summary>The open steps of the accounts in collection (of the customer Ordem_Cli_For when set), read by Pesquisar_Contas_Em_Cobranca.</summary>
    Public Property Lista_Contas_Passo As ObservableCollection(Of View_Financeiro_Cobranca_Passos)
        Get
            Return _Lista_Contas_Passo
        End Get
        Set(value As ObservableCollection(Of View_Financeiro_Cobranca_Passos))
            SetProperty(_Lista_Contas_Passo, value)
        End Set
    End Property

    ''' <summary>The account (its open step) chosen in the list.</summary>
    Public Property Passo_Selecionado As View_Financeiro_Cobranca_Passos
        Get
            Return _Passo_Selecionado
        End Get
        Set(value As View_Financeiro_Cobranca_Passos)
            SetProperty(_Passo_Selecionado, value)
        End Set
    End Property

    ''' <summary>The customer whose accounts the collection screen shows (0: all).</summary>
    Public Property Ordem_Cli_For As Integer
        Get
            Return _Ordem_Cli_For
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Cli_For, value)
        End Set
    End Property

    ''' <summary>The accounts last chosen (Gera_Resumo_Contas_Selecionadas); Passo_Selecionado alone when none.</summary>
    Public ReadOnly Property Contas_Selecionadas As List(Of View_Financeiro_Cobranca_Passos)
        Get
            If _Contas_Selecionadas.Count = 0 AndAlso Passo_Selecionado IsNot Nothing Then Return New List(Of View_Financeiro_Cobranca_Passos) From {Passo_Selecionado}
            Return _Contas_Selecionadas
        End Get
    End Property

    Public ReadOnly Property Detalhe_Passo_Imprimir_Carta As New Classe_Cobranca_Manutencao_Passo_Carta(Me)
    Public ReadOnly Property Detalhe_Passo_Enviar_Email As New Classe_Cobranca_Manutencao_Passo_Email(Me)
    Public ReadOnly Property Detalhe_Passo_Ligacao As New Classe_Cobranca_Manutencao_Passo_Ligacao_Visita(Me)
    Public ReadOnly Property Detalhe_Passo_Visita As New Classe_Cobranca_Manutencao_Passo_Ligacao_Visita(Me)
    Public ReadOnly Property Detalhe_Passo_Prorrogar As New Classe_Cobranca_Manutencao_Prorrogar_Passo(Me)
    Public ReadOnly Property Detalhe_Passo_Pular_Passo As New Classe_Cobranca_Manutencao_Pular_Passo(Me)
    Public ReadOnly Property Detalhe_Desconto As New Classe_Cobranca_Manutencao_Desconto(Me)
    Public ReadOnly Property Detalhe_Passo_Protesto As New Classe_Cobranca_Manutencao_Passo_Protesto(Me)

    ''' <summary>What the employee may do with the collection e-mails (screen Tela_Cobranca_Manutencao).</summary>
    Public ReadOnly Property Controlador_Permissoes_Email As Permissoes_Email
        Get
            If _Controlador_Permissoes_Email Is Nothing Then
                _Controlador_Permissoes_Email = New Permissoes_Email("Tela_Cobranca_Manutencao", If(Ambiente.Usuario_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Usuario_Atual.Instancia.Ordem)))
            End If
            Return _Controlador_Permissoes_Email
        End Get
    End Property

    ''' <summary>
    ''' The kinds of step the configuration stores (Grupos_Passos_Cobranca_Itens.Tipo_Passo) and the kinds the collection
    ''' screen opens its panels by: an informal letter is the warning letter, a registered one the statement.
    ''' </summary>
    Private Shared ReadOnly Tipos_Tela As New Dictionary(Of Passos_Cobranca, Passos_Cobranca) From {
        {Passos_Cobranca.Ligacao, Passos_Cobranca.Ligacao_Telefonica}, {Passos_Cobranca.VisitaCobrador, Passos_Cobranca.Visita},
        {Passos_Cobranca.EnviaCartaInformal, Passos_Cobranca.Impressao_Carta_Aviso}, {Passos_Cobranca.EnviaCartaRegistrada, Passos_Cobranca.Impressao_Extrato},
        {Passos_Cobranca.EnviaE_Mail, Passos_Cobranca.Email}, {Passos_Cobranca.EnviaProtesto, Passos_Cobranca.Protesto}}

    ''' <summary>The code of the kind the screen opens for the kind of step configured (the code itself when it has none).</summary>
    Public Shared Function Codigo_Tipo_Tela(Tipo_Passo As String) As String
        Dim Configurado = Ex_Enumeradores.Listar(Of Passos_Cobranca)(Nothing).FirstOrDefault(Function(E) TypeOf E.Codigo Is String AndAlso CStr(E.Codigo) = Tipo_Passo)
        If Configurado Is Nothing OrElse Not Tipos_Tela.ContainsKey(CType(Configurado.Valor, Passos_Cobranca)) Then Return Tipo_Passo
        Return CStr(Ex_Enumeradores.Ler_Codigo(Tipos_Tela(CType(Configurado.Valor, Passos_Cobranca))))
    End Function

    ''' <summary>The name of the kind of the step chosen (as the step configuration shows it).</summary>
    Public ReadOnly Property Nome_Tipo_Passo As String
        Get
            If Passo_Selecionado Is Nothing OrElse String.IsNullOrEmpty(Passo_Selecionado.Tipo_Passo_Cobranca) Then Return ""
            Dim Codigo = Passo_Selecionado.Tipo_Passo_Cobranca
            Dim Configurado = Tipos_Tela.Where(Function(P) CStr(Ex_Enumeradores.Ler_Codigo(P.Value)) = Codigo).Select(Function(P) P.Key).ToList()
            Return If(Configurado.Count = 0, Codigo, Ex_Enumeradores.Ler_Nome(Configurado(0)))
        End Get
    End Property

    Friend Shared Function Conectar() As S9DbContext
        Return S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
    End Function

    Friend Shared Function Ordem_Usuario() As Integer
        Return If(Ambiente.Usuario_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Usuario_Atual.Instancia.Ordem))
    End Function

    ''' <summary>
    ''' Puts into collection the overdue accounts to receive, still open, that have no step yet and whose branch has
    ''' a step group for their kind: each gets the first step of the group (of the branch Ordem_Filial when given).
    ''' </summary>
    Public Shared Sub Iniciar_Cobranca(Contexto As S9DbContext, Optional Ordem_Filial As Integer = 0)
        Dim Receber = Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Receber)
        Dim Aberta = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
        Dim Hoje = Date.Today
        Dim Em_Cobranca = Contexto.Set(Of View_Financeiro_Cobranca_Passos)().Select(Function(P) P.Ordem_Conta)
        Dim Novas = Contexto.Set(Of Financeiro_Contas)().Where(Function(C) C.Pagar_Receber = Receber AndAlso C.Situacao = Aberta AndAlso
                                                                   C.Data_Vencimento < Hoje AndAlso Not Em_Cobranca.Contains(C.Ordem) AndAlso
                                                                   (Ordem_Filial = 0 OrElse C.Ordem_Filial = Ordem_Filial)).ToList()
        If Novas.Count = 0 Then Exit Sub
        Dim Grupos = Contexto.Set(Of Grupos_Passos_Cobranca)().AsNoTracking().ToList()
        Dim Itens = Contexto.Set(Of Grupos_Passos_Cobranca_Itens)().AsNoTracking().ToList()
        Dim Clientes = Novas.Select(Function(C) C.Ordem_Cli_For).Distinct().ToList()
        Dim Nomes = Contexto.Set(Of Cli_For)().Where(Function(F) Clientes.Contains(F.Ordem)).Select(Function(F) New With {F.Ordem, F.Nome}).ToList().
            ToDictionary(Function(F) F.Ordem, Function(F) F.Nome)
        For Each Conta In Novas
            Dim Grupo = Grupos.FirstOrDefault(Function(G) G.Ordem_Filial = Conta.Ordem_Filial AndAlso G.Tipo = Conta.Tipo)
            If Grupo Is Nothing Then Continue For
            Dim Primeiro = Itens.Where(Function(I) I.Ordem_Grupo = Grupo.Ordem).OrderBy(Function(I) I.Sequencia).FirstOrDefault()
            If Primeiro Is Nothing Then Continue For
            Dim Passo As New View_Financeiro_Cobranca_Passos With {
                .Ordem_Conta = Conta.Ordem, .Ordem_Conta_Pagar = Conta.Ordem, .Ordem_Filial_Conta_Pagar = Conta.Ordem_Filial, .Tipo_Conta_Pagar = Conta.Tipo,
                .Ordem_Cli_For = Conta.Ordem_Cli_For, .Nome_Cliente = If(Nomes.ContainsKey(Conta.Ordem_Cli_For), Nomes(Conta.Ordem_Cli_For), ""),
                .Descricao = Conta.Descricao, .Data_Vencimento = Conta.Data_Vencimento, .Valor_Base = Conta.Valor_Base, .Tela_Origem = Conta.Tela_Origem}
            Atribuir_Passo(Passo, Primeiro)
            Contexto.Set(Of View_Financeiro_Cobranca_Passos)().Add(Passo)
        Next
        Gravar_Novos(Contexto)
    End Sub

    ''' <summary>Writes the changes; the steps added take their key as their ID.</summary>
    Private Shared Sub Gravar_Novos(Contexto As S9DbContext)
        Dim Novos = Contexto.ChangeTracker.Entries(Of View_Financeiro_Cobranca_Passos)().Where(Function(E) E.State = Entity.EntityState.Added).Select(Function(E) E.Entity).ToList()
        Contexto.SaveChanges()
        If Novos.Count = 0 Then Exit Sub
        For Each Novo In Novos
            Novo.ID = Novo.Ordem
        Next
        Contexto.SaveChanges()
    End Sub

    ''' <summary>Makes the row the step Item of the group: its kind, name and due date (the account's due date plus its days late).</summary>
    Private Shared Sub Atribuir_Passo(Passo As View_Financeiro_Cobranca_Passos, Item As Grupos_Passos_Cobranca_Itens)
        Passo.Ordem_Grupo_Item = Item.Ordem
        Passo.Tipo_Passo_Cobranca = Codigo_Tipo_Tela(Item.Tipo_Passo)
        Passo.Passo_Passos_Cobranca = If(String.IsNullOrEmpty(Item.Descricao), Item.Sequencia.ToString(), Item.Descricao)
        Passo.Data_Prevista = If(Passo.Data_Vencimento.HasValue, Passo.Data_Vencimento.Value.Date.AddDays(Item.Dias_Atraso), Date.Today)
        Passo.Concluido = False
        Passo.Data_Conclusao = Nothing
        Passo.Historico = ""
    End Sub

    ''' <summary>The step of the group that follows the step of the row (Nothing after the last).</summary>
    Private Shared Function Item_Seguinte(Contexto As S9DbContext, Passo As View_Financeiro_Cobranca_Passos) As Grupos_Passos_Cobranca_Itens
        Dim Ordem_Item = Passo.Ordem_Grupo_Item
        Dim Atual = Contexto.Set(Of Grupos_Passos_Cobranca_Itens)().AsNoTracking().FirstOrDefault(Function(I) I.Ordem = Ordem_Item)
        If Atual Is Nothing Then Return Nothing
        Dim Grupo = Atual.Ordem_Grupo, Sequencia = Atual.Sequencia
        Return Contexto.Set(Of Grupos_Passos_Cobranca_Itens)().AsNoTracking().Where(Function(I) I.Ordem_Grupo = Grupo AndAlso I.Sequencia > Sequencia).
            OrderBy(Function(I) I.Sequencia).FirstOrDefault()
    End Function

    ''' <summary>
    ''' Closes the open step of each account with the history given (by the current user when nobody is in charge of
    ''' it) and, unless Encerrar, opens the next step of its group. Pular passes the history of a skipped step.
    ''' </summary>
    Public Shared Sub Concluir_Passos(Contas As IEnumerable(Of View_Financeiro_Cobranca_Passos), Historico As String, Optional Encerrar As Boolean = False)
        Dim Ordens = If(Contas, Enumerable.Empty(Of View_Financeiro_Cobranca_Passos)()).Where(Function(C) C IsNot Nothing).Select(Function(C) C.Ordem).Distinct().ToList()
        If Ordens.Count = 0 Then Throw New Campo_Obrigatorio_Branco("Contas", "Selecione ao menos uma conta.")
        Using Contexto = Conectar()
            For Each Passo In Contexto.Set(Of View_Financeiro_Cobranca_Passos)().Where(Function(P) Ordens.Contains(P.Ordem) AndAlso Not P.Concluido).ToList()
                Passo.Concluido = True
                Passo.Data_Conclusao = Date.Today
                Passo.Historico = If(Historico, "")
                If Passo.Ordem_Responsavel = 0 Then Passo.Ordem_Responsavel = Ordem_Usuario()
                If Encerrar Then Continue For
                Dim Seguinte = Item_Seguinte(Contexto, Passo)
                If Seguinte Is Nothing Then Continue For
                Dim Novo As New View_Financeiro_Cobranca_Passos With {
                    .Ordem_Conta = Passo.Ordem_Conta, .Ordem_Conta_Pagar = Passo.Ordem_Conta_Pagar, .Ordem_Filial_Conta_Pagar = Passo.Ordem_Filial_Conta_Pagar,
                    .Tipo_Conta_Pagar = Passo.Tipo_Conta_Pagar, .Ordem_Cli_For = Passo.Ordem_Cli_For, .Nome_Cliente = Passo.Nome_Cliente, .Descricao = Passo.Descricao,
                    .Data_Vencimento = Passo.Data_Vencimento, .Valor_Base = Passo.Valor_Base, .Tela_Origem = Passo.Tela_Origem, .Ordem_Responsavel = Passo.Ordem_Responsavel}
                Atribuir_Passo(Novo, Seguinte)
                Contexto.Set(Of View_Financeiro_Cobranca_Passos)().Add(Novo)
            Next
            Gravar_Novos(Contexto)
        End Using
    End Sub

    ''' <summary>
    ''' Reads into Lista_Contas_Passo the open steps due up to today (of the customer Ordem_Cli_For when set), after
    ''' putting the overdue accounts not yet in collection into it.
    ''' </summary>
    Public Function Pesquisar_Contas_Em_Cobranca() As Task
        Dim Cliente = Ordem_Cli_For
        Return Task.Run(Sub()
                            Using Contexto = Conectar()
                                Iniciar_Cobranca(Contexto)
                                Dim Ate = Date.Today.AddDays(1)
                                Lista_Contas_Passo = New ObservableCollection(Of View_Financeiro_Cobranca_Passos)(
                                    Contexto.Set(Of View_Financeiro_Cobranca_Passos)().AsNoTracking().
                                    Where(Function(P) Not P.Concluido AndAlso (Not P.Data_Prevista.HasValue OrElse P.Data_Prevista < Ate) AndAlso (Cliente = 0 OrElse P.Ordem_Cli_For = Cliente)).
                                    OrderBy(Function(P) P.Data_Vencimento).ThenBy(Function(P) P.Ordem).ToList())
                            End Using
                        End Sub)
    End Function

    ''' <summary>Reads the settings of the step chosen (its letter, e-mail layout) into the step details.</summary>
    Public Sub Atribui_Detalhes_Passo_Selecionado()
        If Passo_Selecionado Is Nothing Then Throw New Campo_Obrigatorio_Branco("Contas", "Selecione ao menos uma conta para avançar o passo.")
        Dim Ordem_Item = Passo_Selecionado.Ordem_Grupo_Item
        Dim Item As Grupos_Passos_Cobranca_Itens
        Using Contexto = Conectar()
            Item = Contexto.Set(Of Grupos_Passos_Cobranca_Itens)().AsNoTracking().FirstOrDefault(Function(I) I.Ordem = Ordem_Item)
        End Using
        If Item Is Nothing Then Exit Sub
        Detalhe_Passo_Imprimir_Carta.Titulo = Item.Titulo
        Detalhe_Passo_Imprimir_Carta.Mensagem_Carta = Item.Mensagem_Carta
        Detalhe_Passo_Imprimir_Carta.Margem_Superior = Item.Margem_Superior
        Detalhe_Passo_Imprimir_Carta.Margem_Inferior = Item.Margem_Inferior
        Detalhe_Passo_Enviar_Email.Ordem_Layout_Email = Item.Ordem_Layout_Email
    End Sub

    ''' <summary>The employee Ordem_Funcionario takes charge of the collection of the accounts given.</summary>
    Public Function Atribui_Responsavel_Contas_Cobranca(Contas As IEnumerable(Of View_Financeiro_Cobranca_Passos), Ordem_Funcionario As Integer) As Task
        Dim Ordens = If(Contas, Enumerable.Empty(Of View_Financeiro_Cobranca_Passos)()).Select(Function(C) C.Ordem_Conta).Distinct().ToList()
        Return Task.Run(Sub() Atribuir_Responsavel(Ordens, Ordem_Funcionario))
    End Function

    ''' <summary>Puts the employee in charge of every step, open or taken, of the accounts Ordens_Contas.</summary>
    Friend Shared Sub Atribuir_Responsavel(Ordens_Contas As List(Of Integer), Ordem_Funcionario As Integer)
        Using Contexto = Conectar()
            For Each Passo In Contexto.Set(Of View_Financeiro_Cobranca_Passos)().Where(Function(P) Ordens_Contas.Contains(P.Ordem_Conta)).ToList()
                Passo.Ordem_Responsavel = Ordem_Funcionario
            Next
            Contexto.SaveChanges()
        End Using
    End Sub

    ''' <summary>
    ''' Starts the collection of the accounts chosen again: their steps (and history) are deleted and the next search
    ''' puts them back on the first step of their group.
    ''' </summary>
    Public Sub Reinicia_Passos_Selecionados()
        Dim Ordens = Contas_Selecionadas.Select(Function(C) C.Ordem_Conta).Distinct().ToList()
        If Ordens.Count = 0 Then Throw New Campo_Obrigatorio_Branco("Contas", "Selecione ao menos uma conta para atualizar.")
        Using Contexto = Conectar()
            Contexto.Set(Of View_Financeiro_Cobranca_Passos)().RemoveRange(Contexto.Set(Of View_Financeiro_Cobranca_Passos)().Where(Function(P) Ordens.Contains(P.Ordem_Conta)).ToList())
            Contexto.SaveChanges()
        End Using
    End Sub

    ''' <summary>Takes the step of the accounts given with the history of the step detail (then e.g. logs and refreshes).</summary>
    Public Function Confirmar(Of T As Classe_Cobranca_Manutencao_Passo_Basico)(Detalhe As T, Contas As IEnumerable(Of View_Financeiro_Cobranca_Passos)) As Task
        Dim Lista = If(Contas, Enumerable.Empty(Of View_Financeiro_Cobranca_Passos)()).ToList()
        Detalhe.Validar_Historico()
        Dim Historico = Detalhe.Historico
        Return Task.Run(Sub() Concluir_Passos(Lista, Historico))
    End Function

    ''' <summary>
    ''' Suspends the collection of the accounts given: their open steps are closed with the suspension as history and no
    ''' next step is opened, so the accounts leave the collection (they are not put into it again).
    ''' </summary>
    Public Function Suspender_Cobranca(Contas As IEnumerable(Of View_Financeiro_Cobranca_Passos)) As Task
        Dim Lista = If(Contas, Enumerable.Empty(Of View_Financeiro_Cobranca_Passos)()).ToList()
        Return Task.Run(Sub() Concluir_Passos(Lista, "Cobrança suspensa.", True))
    End Function

#End Region

#Region "Pending collections search"

    ''' <summary>The filters of the search of pending collections (Tela_Busca_Cobranca_Pendencias).</summary>
    Public ReadOnly Property Filtro As Classe_Financeiro_Cobranca_Manutencao_Filtro
        Get
            If _Filtro Is Nothing Then _Filtro = New Classe_Financeiro_Cobranca_Manutencao_Filtro
            Return _Filtro
        End Get
    End Property

    ''' <summary>The steps found by Pesquisar.</summary>
    Public Property Lista_Resultados As ObservableCollection(Of View_Financeiro_Cobranca_Passos)
        Get
            Return _Lista_Resultados
        End Get
        Set(value As ObservableCollection(Of View_Financeiro_Cobranca_Passos))
            SetProperty(_Lista_Resultados, value)
            Envia_Propriedade_Alterada("Lista_Resultados_Agrupados")
        End Set
    End Property

    ''' <summary>The steps found, one group per customer.</summary>
    Public ReadOnly Property Lista_Resultados_Agrupados As List(Of IGrouping(Of String, View_Financeiro_Cobranca_Passos))
        Get
            Return Lista_Resultados.GroupBy(Function(P) P.Nome_Cliente).ToList()
        End Get
    End Property

    ''' <summary>Sets the filter for the kind of search the screen opens with.</summary>
    Public Sub Configurar_Filtro_Padrao(Tipo_Busca As Classe_Financeiro_Cobranca_Manutencao_Filtro.Enum_Tipo_Busca_Cobranca)
        Filtro.Limpar_Propriedades()
        Filtro.Tipo_Busca = Tipo_Busca
    End Sub

    ''' <summary>Clears the filter (the kind of search stays).</summary>
    Public Sub Limpar_Filtro()
        Dim Tipo = Filtro.Tipo_Busca
        Filtro.Limpar_Propriedades()
        Filtro.Tipo_Busca = Tipo
        Lista_Resultados = New ObservableCollection(Of View_Financeiro_Cobranca_Passos)
    End Sub

    ''' <summary>Fills the steps combo with the steps of the kind of account chosen (Tipos_Conta, by its position).</summary>
    Public Async Function Carregar_Combo_Passos(Tipo_Cobranca As Integer, Combo As Object) As Task
        Filtro.Tipo = Classe_Financeiro_Contas_Filtros_v2.Codigo(CType(Tipo_Cobranca, Tipos_Conta))
        Await Filtro.Carregar_Passos()
        If Combo IsNot Nothing Then Combo.ItemsSource = Filtro.Lista_Passos
    End Function

    ''' <summary>Reads into Lista_Resultados the steps the filter selects (the step chosen in the combo, when given), with their accounts' values.</summary>
    Public Function Pesquisar(Optional ComboBox_Opcao_Combo_OK As Object = Nothing) As Task
        If ComboBox_Opcao_Combo_OK IsNot Nothing AndAlso TypeOf ComboBox_Opcao_Combo_OK.SelectedItem Is Grupos_Passos_Cobranca_Itens Then
            Filtro.Passo = CType(ComboBox_Opcao_Combo_OK.SelectedItem, Grupos_Passos_Cobranca_Itens).Ordem
        End If
        Return Task.Run(Sub()
                            Using Contexto = Conectar()
                                Dim Passos = Filtro.Aplicar(Contexto).ToList()
                                Ler_Valores_Contas(Contexto, Passos)
                                Lista_Resultados = New ObservableCollection(Of View_Financeiro_Cobranca_Passos)(Passos)
                            End Using
                        End Sub)
    End Function

    ''' <summary>
    ''' Gives each step what its account received and the days since (Valor_Recebido, Dias_Recebido), and its value
    ''' updated to today with the current branch's interest and fine, as a receipt today would work them out.
    ''' </summary>
    Private Shared Sub Ler_Valores_Contas(Contexto As S9DbContext, Passos As List(Of View_Financeiro_Cobranca_Passos))
        Dim Ordens = Passos.Select(Function(P) P.Ordem_Conta).Distinct().ToList()
        Dim Contas = Contexto.Set(Of Financeiro_Contas)().AsNoTracking().Where(Function(C) Ordens.Contains(C.Ordem)).ToDictionary(Function(C) C.Ordem)
        Dim Carencia = CInt(Classe_Formas_Recebimento_Pagamento_v2.Parametro_Filial("Financeiro_Carencia"))
        Dim Taxa_Multa = Classe_Formas_Recebimento_Pagamento_v2.Parametro_Filial("Financeiro_Multa"), Taxa_Juros = Classe_Formas_Recebimento_Pagamento_v2.Parametro_Filial("Financeiro_Juros")
        For Each Passo In Passos
            Dim Desconto, Juros, Multa As Decimal
            Calcular_Valores_Juros_Multa_Desconto_Novo(Passo.Valor_Base, Passo.Data_Vencimento, Date.Today, Desconto, Juros, Multa, Carencia, Taxa_Multa, Taxa_Juros, 0D, 0, False, True, True)
            Passo.Valor_Atualizado = Passo.Valor_Base + Juros + Multa
            Dim Conta As Financeiro_Contas = Nothing
            If Not Contas.TryGetValue(Passo.Ordem_Conta, Conta) Then Continue For
            Passo.Valor_Recebido = Conta.Valor_Pago
            If Conta.Data_Pagamento.HasValue Then Passo.Dias_Recebido = CInt((Date.Today - Conta.Data_Pagamento.Value.Date).TotalDays)
        Next
    End Sub

#End Region

    Private Shared Function Ler_Passos(Filtro As Linq.Expressions.Expression(Of Func(Of View_Financeiro_Cobranca_Passos, Boolean))) As ObservableCollection(Of View_Financeiro_Cobranca_Passos)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Return New ObservableCollection(Of View_Financeiro_Cobranca_Passos)(
                Contexto.Set(Of View_Financeiro_Cobranca_Passos)().AsNoTracking().Where(Filtro).OrderBy(Function(P) P.ID).ThenBy(Function(P) P.Ordem).ToList())
        End Using
    End Function

    ''' <summary>The steps of the account Ordem_Conta (of that branch and kind when given).</summary>
    Private Shared Function Passos_Da_Conta(Ordem_Conta As Integer, Ordem_Filial As Integer, Tipo_Conta As String) As ObservableCollection(Of View_Financeiro_Cobranca_Passos)
        Dim Tipo = If(Tipo_Conta, "")
        Return Ler_Passos(Function(P) P.Ordem_Conta_Pagar = Ordem_Conta AndAlso (Ordem_Filial = 0 OrElse P.Ordem_Filial_Conta_Pagar = Ordem_Filial) AndAlso
                                     (Tipo = "" OrElse P.Tipo_Conta_Pagar = Tipo))
    End Function

    ''' <summary>Reads into Lista_Passos_Conta the collection steps of the account Ordem_Conta.</summary>
    Public Function Ler_Itens_Passos_Cobranca_Conta(Ordem_Conta As Integer, Ordem_Filial As Integer, Tipo_Conta As String) As Task
        Return Task.Run(Sub() Lista_Passos_Conta = Passos_Da_Conta(Ordem_Conta, Ordem_Filial, Tipo_Conta))
    End Function

    ''' <summary>Reads into Lista_Historico_Cobranca the collection history of the account Ordem_Conta.</summary>
    Public Function Ler_Historico_Cobranca(Ordem_Conta As Integer, Ordem_Filial As Integer, Tipo_Conta As String) As Task
        Return Task.Run(Sub() Lista_Historico_Cobranca = Passos_Da_Conta(Ordem_Conta, Ordem_Filial, Tipo_Conta))
    End Function

    ''' <summary>Reads into Lista_Historico_Cobranca the history recorded under the collection account Ordem_Conta.</summary>
    Public Function Carrega_Historicos_Conta(Ordem_Conta As Integer) As Task
        Return Task.Run(Sub() Lista_Historico_Cobranca = Ler_Passos(Function(P) P.Ordem_Conta = Ordem_Conta))
    End Function

    ''' <summary>The summary (Resumo) of the accounts chosen: how many, of how many customers, their total and the oldest due date.</summary>
    Public Function Gera_Resumo_Contas_Selecionadas(Contas As IEnumerable(Of View_Financeiro_Cobranca_Passos)) As Task
        Dim Lista = If(Contas, Enumerable.Empty(Of View_Financeiro_Cobranca_Passos)()).Where(Function(C) C IsNot Nothing).ToList()
        _Contas_Selecionadas = Lista
        Return Task.Run(Sub() Resumo = Resumir(Lista))
    End Function

    Private Shared Function Resumir(Contas As IList(Of View_Financeiro_Cobranca_Passos)) As Resumo_Contas
        Dim Distintas = Contas.GroupBy(Function(C) New With {Key C.Ordem_Conta_Pagar, Key C.Ordem_Filial_Conta_Pagar, Key C.Tipo_Conta_Pagar}).Select(Function(G) G.First()).ToList()
        Return New Resumo_Contas With {
            .Quantidade = Distintas.Count,
            .Clientes = Distintas.Select(Function(C) C.Ordem_Cli_For).Distinct().Count(),
            .Valor_Total = Distintas.Sum(Function(C) C.Valor_Base),
            .Vencimento_Mais_Antigo = Distintas.Where(Function(C) C.Data_Vencimento.HasValue).Select(Function(C) C.Data_Vencimento).Min()}
    End Function

End Class
