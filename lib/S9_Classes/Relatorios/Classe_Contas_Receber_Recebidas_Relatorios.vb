Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the accounts to receive (open, Tipo_Relatorio Contas_A_Receber) or received (any other Tipo_Relatorio, as
''' the screen logs it) of the branch, customer, customer class, sellers, account plan (level 2 or 3), bank account and
''' customer city chosen (all when none), of the kinds ticked (Filtro_Tipos), of individual or company customers, with or
''' without a slip issued: the open ones due in the period, the received ones paid in it (or those issued or due in it,
''' Filtro_Data); each account under its customer (or not grouped, Agrupamento_Cliente) in the order chosen
''' (Ordem_Clientes, Ordenacao), with the customer's phone when asked, or one line per customer (Sintetico, Tipo). The branch is required where the screen
''' marks it. Pesquisar_Contas reads them off the screen's thread; Abrir_Relatorio opens them. Move_Foco is raised when a
''' filter is chosen.
''' </summary>
Public Class Classe_Contas_Receber_Recebidas_Relatorios
    Inherits Classe_Relatorio_Periodo

    Public Event Move_Foco()

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fornecedor As New Detalhes_Sub_Tabela(Of Cli_For)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Classe_Cliente As New Detalhes_Sub_Tabela(Of Cli_For_Classes)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Vendedor As New Detalhes_Sub_Tabela(Of Funcionarios)(Conexao, "Codigo", "Apelido", "Ordem")
    Public ReadOnly Property Detalhe_Vendedor2 As New Detalhes_Sub_Tabela(Of Funcionarios)(Conexao, "Codigo", "Apelido", "Ordem")
    Public ReadOnly Property Detalhe_Plano_2 As New Detalhes_Sub_Tabela(Of Plano_Contas2)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Plano_3 As New Detalhes_Sub_Tabela(Of Plano_Contas3)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Contas_Bancarias As New Detalhes_Sub_Tabela(Of Contas_Bancarias)(Conexao, "Codigo", "Nome", "Ordem")

    Private _Cidade As String = ""
    ''' <summary>The customers' city (empty for all).</summary>
    Public Property Cidade As String
        Get
            Return _Cidade
        End Get
        Set(value As String)
            SetProperty(_Cidade, value)
        End Set
    End Property

    ''' <summary>The kinds of account the report is of (the Tipo_Conta_* ticked; every kind when none).</summary>
    Public ReadOnly Property Filtro_Tipos As New Classe_Financeiro_Contas_Filtros_v2

    ''' <summary>The date the period is of: due (the open accounts' default), payment (the received ones') or issue.</summary>
    Public ReadOnly Property Lista_Filtro_Data As String() = {"Vencimento", "Pagamento", "Emissão"}
    Public Property Filtro_Data As String = ""
    Public ReadOnly Property Lista_Tipos_Clientes As String() = {"Todos", "Física", "Jurídica"}
    Public Property Tipo_Cliente As String = "Todos"
    Public ReadOnly Property Lista_Ordem_Clientes As String() = {"Código", "Nome"}
    Public Property Ordem_Clientes As String = "Código"
    Public ReadOnly Property Lista_Agrupamento_Cliente As String() = {"Cliente", "Nenhum"}
    Public Property Agrupamento_Cliente As String = "Cliente"
    ''' <summary>The order of each customer's accounts: by the period's date (Data), issue, due, payment, value or description.</summary>
    Public ReadOnly Property Lista_Ordenacao As String() = {"Data", "Emissão", "Vencimento", "Pagamento", "Valor", "Descrição"}
    Public Property Ordenacao As String = "Data"
    ''' <summary>The customer's phone (Fone_1) is printed beside him.</summary>
    Public Property Telefone_Cliente As Boolean
    ''' <summary>Accounts whose slip was issued (they have our number), those without, or all.</summary>
    Public ReadOnly Property Lista_Boleto As String() = {"Todas", "Com boleto emitido", "Sem boleto emitido"}
    Public Property Boleto As String = "Todas"

    ''' <summary>Contas_A_Receber (open accounts) or another kind (received accounts), as the screen was opened.</summary>
    Public Property Tipo_Relatorio As Tipo_Relatorios_Contas

    Public ReadOnly Property Lista_Tipos As Tipo_Relatorios_Contas_A_Pagar() = {Tipo_Relatorios_Contas_A_Pagar.Analitico, Tipo_Relatorios_Contas_A_Pagar.Sintetico}
    Private _Tipo As Tipo_Relatorios_Contas_A_Pagar = Tipo_Relatorios_Contas_A_Pagar.Analitico
    ''' <summary>Each account under its customer (Analitico) or one line per customer (Sintetico).</summary>
    Public Property Tipo As Tipo_Relatorios_Contas_A_Pagar
        Get
            Return _Tipo
        End Get
        Set(value As Tipo_Relatorios_Contas_A_Pagar)
            SetProperty(_Tipo, value)
        End Set
    End Property

    ''' <summary>The accounts read by the last Pesquisar_Contas.</summary>
    Public Property Lista As New List(Of Linha_Conta_Receber_Recebida)

    Public Sub New(Tipo_Relatorio As Tipo_Relatorios_Contas)
        Me.Tipo_Relatorio = Tipo_Relatorio
        For Each Detalhe As Detalhes_Sub_Tabela In {Detalhe_Filial, Detalhe_Fornecedor, Detalhe_Classe_Cliente, Detalhe_Vendedor, Detalhe_Vendedor2, Detalhe_Plano_2, Detalhe_Plano_3, Detalhe_Contas_Bancarias}
            AddHandler Detalhe.Valor_SalvarChanged, Sub() RaiseEvent Move_Foco()
        Next
    End Sub

    Private ReadOnly Property Recebidas As Boolean
        Get
            Return Tipo_Relatorio <> Tipo_Relatorios_Contas.Contas_A_Receber
        End Get
    End Property

    ''' <summary>Starts the screen's filters: the period of the current month, of the due date (open accounts) or payment (received).</summary>
    Public Sub Inicializar()
        Data_Inicial = New Date(Date.Today.Year, Date.Today.Month, 1)
        Data_Final = Data_Inicial.Value.AddMonths(1).AddDays(-1)
        Filtro_Data = If(Recebidas, "Pagamento", "Vencimento")
        Envia_Propriedade_Alterada(NameOf(Filtro_Data))
    End Sub

    ''' <summary>
    ''' The accounts in the order chosen: the customers by code or name (Ordem_Clientes; not grouped, all in one list), and
    ''' each one's accounts by the period's date (Datas: the date the period is of) or the issue, due or payment date, the
    ''' larger value first or the description (Ordenacao).
    ''' </summary>
    Public Function Ordenar(Linhas As IEnumerable(Of Linha_Conta_Receber_Recebida), Data As Func(Of Linha_Conta_Receber_Recebida, Date?)) As List(Of Linha_Conta_Receber_Recebida)
        Dim Por_Cliente As IOrderedEnumerable(Of Linha_Conta_Receber_Recebida)
        If Agrupamento_Cliente = "Nenhum" Then
            Por_Cliente = Linhas.OrderBy(Function(L) 0)
        ElseIf Ordem_Clientes = "Nome" Then
            Por_Cliente = Linhas.OrderBy(Function(L) L.Nome_Cliente).ThenBy(Function(L) L.Cliente)
        Else
            Por_Cliente = Linhas.OrderBy(Function(L) L.Cliente)
        End If
        Select Case Ordenacao
            Case "Emissão" : Return Por_Cliente.ThenBy(Function(L) L.Emissao).ToList()
            Case "Vencimento" : Return Por_Cliente.ThenBy(Function(L) L.Vencimento).ToList()
            Case "Pagamento" : Return Por_Cliente.ThenBy(Function(L) L.Pagamento).ToList()
            Case "Valor" : Return Por_Cliente.ThenByDescending(Function(L) L.Valor).ToList()
            Case "Descrição" : Return Por_Cliente.ThenBy(Function(L) L.Descricao).ToList()
        End Select
        Return Por_Cliente.ThenBy(Data).ToList()
    End Function

    ''' <summary>Whether the branch must be given, as the screen marks the field: the detailed report of each account.</summary>
    Public Function Filial_Requerida() As Boolean
        Return Tipo_Relatorio = Tipo_Relatorios_Contas.Detalhado AndAlso Tipo = Tipo_Relatorios_Contas_A_Pagar.Analitico
    End Function

    ''' <summary>The accounts one per customer (Sintetico): how many, their value and what was received.</summary>
    Public Shared Function Por_Cliente(Contas As IEnumerable(Of Linha_Conta_Receber_Recebida)) As List(Of Linha_Conta_Receber_Recebida)
        Return (From C In Contas
                Group C By C.Cliente Into Do_Cliente = Group
                Order By Cliente
                Select New Linha_Conta_Receber_Recebida With {.Cliente = Cliente, .Contas = Do_Cliente.Count(),
                                                              .Valor = Do_Cliente.Sum(Function(X) X.Valor), .Valor_Recebido = Do_Cliente.Sum(Function(X) X.Valor_Recebido)}).ToList()
    End Function

    Private Sub Validar()
        If Filial_Requerida() AndAlso Chave_Filtro(Detalhe_Filial) = 0 Then Throw New Campo_Obrigatorio_Branco("Filial")
        Validar_Periodo()
    End Sub

    Private Function Ler() As List(Of Linha_Conta_Receber_Recebida)
        Dim Inicio = Data_Inicial.Value.Date, Fim = Data_Final.Value.Date.AddDays(1)
        Dim Receber = Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Receber)
        Dim Aberto = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
        Dim Pagas = Recebidas
        Dim Filial = Chave_Filtro(Detalhe_Filial), Cliente = Chave_Filtro(Detalhe_Fornecedor), Classe = Chave_Filtro(Detalhe_Classe_Cliente)
        Dim Vendedor1 = Chave_Filtro(Detalhe_Vendedor), Vendedor2 = Chave_Filtro(Detalhe_Vendedor2)
        Dim Plano2 = Chave_Filtro(Detalhe_Plano_2), Plano3 = Chave_Filtro(Detalhe_Plano_3), Conta = Chave_Filtro(Detalhe_Contas_Bancarias)
        Dim Cidade_Cliente = If(Cidade, "").Trim()
        Dim Tipos = Filtro_Tipos.Tipos_Marcados(), Todos_Tipos = Tipos.Count = 0
        Dim Pela = If(String.IsNullOrEmpty(Filtro_Data), If(Pagas, "Pagamento", "Vencimento"), Filtro_Data)
        Dim Fisica = If(Tipo_Cliente = "Física", "F", If(Tipo_Cliente = "Jurídica", "J", ""))
        Dim Com_Boleto = Boleto = "Com boleto emitido", Sem_Boleto = Boleto = "Sem boleto emitido"
        Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Do_Plano2 = Contexto.Set(Of Plano_Contas3)().Where(Function(P) P.Ordem_Plano_Contas2 = Plano2).Select(Function(P) P.Ordem)
            Dim Contas = From C In Contexto.Set(Of Financeiro_Contas)().AsNoTracking()
                         Group Join F In Contexto.Set(Of Cli_For)() On C.Ordem_Cli_For Equals F.Ordem Into Clientes = Group
                         From F In Clientes.DefaultIfEmpty()
                         Let Data = If(Pela = "Emissão", C.Data_Emissao, If(Pela = "Pagamento", C.Data_Pagamento, C.Data_Vencimento))
                         Where C.Pagar_Receber = Receber AndAlso ((Pagas AndAlso C.Data_Pagamento IsNot Nothing) OrElse (Not Pagas AndAlso C.Situacao = Aberto)) AndAlso
                               Data >= Inicio AndAlso Data < Fim AndAlso (Todos_Tipos OrElse Tipos.Contains(C.Tipo)) AndAlso (Fisica = "" OrElse F.Fisica_Juridica = Fisica) AndAlso
                               (Not Com_Boleto OrElse (C.Nosso_Numero IsNot Nothing AndAlso C.Nosso_Numero <> "")) AndAlso (Not Sem_Boleto OrElse C.Nosso_Numero Is Nothing OrElse C.Nosso_Numero = "") AndAlso
                               (Filial = 0 OrElse C.Ordem_Filial = Filial) AndAlso (Cliente = 0 OrElse C.Ordem_Cli_For = Cliente) AndAlso
                               (Classe = 0 OrElse F.Ordem_Classe = Classe) AndAlso (Vendedor1 = 0 OrElse C.Ordem_Vendedor1 = Vendedor1) AndAlso
                               (Vendedor2 = 0 OrElse C.Ordem_Vendedor2 = Vendedor2) AndAlso (Conta = 0 OrElse C.Ordem_Conta_Bancaria = Conta) AndAlso
                               (Plano3 = 0 OrElse C.Ordem_Plano_Contas3 = Plano3) AndAlso (Plano2 = 0 OrElse Do_Plano2.Contains(C.Ordem_Plano_Contas3)) AndAlso
                               (Cidade_Cliente = "" OrElse F.Cidade = Cidade_Cliente)
                         Select C, Nome_Cliente = F.Nome, Codigo_Cliente = F.Codigo, Fone = F.Fone_1
            Dim Telefone = Telefone_Cliente
            Return Ordenar(Contas.ToList().Select(Function(X) New Linha_Conta_Receber_Recebida With {
                .Cliente = If(X.Codigo_Cliente Is Nothing, "", X.Codigo_Cliente & " - " & X.Nome_Cliente & If(Telefone AndAlso Not String.IsNullOrWhiteSpace(X.Fone), " - Fone: " & X.Fone, "")),
                .Codigo_Cliente = X.Codigo_Cliente, .Nome_Cliente = X.Nome_Cliente, .Descricao = X.C.Descricao,
                .Emissao = X.C.Data_Emissao, .Vencimento = X.C.Data_Vencimento, .Pagamento = X.C.Data_Pagamento,
                .Valor = X.C.Valor_Total, .Valor_Recebido = X.C.Valor_Pago, .Contas = 1}),
                Function(L) If(Pela = "Emissão", L.Emissao, If(Pela = "Pagamento", L.Pagamento, L.Vencimento)))
        End Using
    End Function

    ''' <summary>Validates the filters and reads the accounts off the screen's thread (Lista).</summary>
    Public Async Function Pesquisar_Contas() As Task
        Validar()
        Lista = Await Task.Run(Function() Ler())
    End Function

    ''' <summary>Opens the accounts read by Pesquisar_Contas, or says none was found.</summary>
    Public Sub Abrir_Relatorio()
        Dim Titulo = If(Recebidas, "Contas Recebidas", "Contas a Receber")
        If Lista.Count = 0 Then
            S9_Funcoes.Dialogo_Modal.Mostrar(Titulo, "Nenhuma conta encontrada com os filtros informados.")
            Exit Sub
        End If
        Dim Sintetico = Tipo = Tipo_Relatorios_Contas_A_Pagar.Sintetico
        Dim Layout As New Modelo_Relatorio(Titulo & If(Sintetico, " por Cliente", ""))
        If Sintetico Then
            Layout.Coluna("Cliente", "Cliente").Coluna("Contas", "Contas", "N0", True).Coluna("Valor", "Valor", "N2", True)
            If Recebidas Then Layout.Coluna("Valor_Recebido", "Recebido", "N2", True)
        Else
            Layout.Paisagem = True
            If Agrupamento_Cliente = "Nenhum" Then
                Layout.Coluna("Cliente", "Cliente")
            Else
                Layout.Campo_Grupo = "Cliente"
                Layout.Titulo_Grupo = "Cliente: "
            End If
            Layout.Coluna("Descricao", "Descrição").Coluna("Emissao", "Emissão", "dd/MM/yyyy").Coluna("Vencimento", "Vencimento", "dd/MM/yyyy")
            If Recebidas Then Layout.Coluna("Pagamento", "Recebimento", "dd/MM/yyyy")
            Layout.Coluna("Valor", "Valor", "N2", True)
            If Recebidas Then Layout.Coluna("Valor_Recebido", "Recebido", "N2", True)
        End If
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Cabecalho.Add(New Campo_Relatorio(If(String.IsNullOrEmpty(Filtro_Data), If(Recebidas, "Recebimento", "Vencimento"), Filtro_Data)) With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Filtro("Cliente", Detalhe_Fornecedor.Valor_Detalhe)
        Layout.Filtro("Classe de Cliente", Detalhe_Classe_Cliente.Valor_Detalhe)
        Layout.Filtro("Vendedor 1", Detalhe_Vendedor.Valor_Detalhe)
        Layout.Filtro("Vendedor 2", Detalhe_Vendedor2.Valor_Detalhe)
        Layout.Filtro("Plano de Contas Nível 2", Detalhe_Plano_2.Valor_Detalhe)
        Layout.Filtro("Plano de Contas Nível 3", Detalhe_Plano_3.Valor_Detalhe)
        Layout.Filtro("Conta Bancária", Detalhe_Contas_Bancarias.Valor_Detalhe)
        Layout.Filtro("Cidade", Cidade)
        Layout.Filtro("Clientes", If(Tipo_Cliente = "Todos", "", Tipo_Cliente))
        Layout.Filtro("Boletos", If(Boleto = "Todas", "", Boleto))
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(If(Sintetico, Por_Cliente(Lista), Lista), Layout)
    End Sub

End Class
