Imports System.Collections.ObjectModel
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The vouchers (advances) given to employees (View_Funcionarios_Vales): those of an employee (Detalhe_Funcionario),
''' open or settled, a new one checked before it is paid (it is paid to the employee as a supplier, so he must be
''' one), and the settlement of the vouchers chosen (Lista_Selecionados) with how they were settled. The settings of
''' the screen (the default level 3 account ...) are Controlador_Configuracao.
''' </summary>
Public Class Classe_Financeiro_Vale_Funcionario
    Inherits S9Classe_Dados(Of View_Funcionarios_Vales)

    ''' <summary>Raised when another employee is chosen.</summary>
    Public Event Alterou_Funcionario()

    Private _Lista_Selecionados As New ObservableCollection(Of View_Funcionarios_Vales)
    Private _Descricao_Baixa As String
    Private _Codigo_Funcionario_Pesquisa As Integer
    Private _Baixados_Pesquisa As Boolean?

    Public ReadOnly Property Detalhe_Funcionario As New Detalhes_Sub_Tabela(Of Funcionarios, View_Funcionarios_Vales)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Apelido", "Ordem")
    Public ReadOnly Property Controlador_Configuracao As New Classe_Financeiro_Contas_Configuracoes_v2(Pagar_Receber.Pagar, Tela_De_Origem.Lancamento_Baixa_Vales_Funcionario)

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
        AddHandler Detalhe_Funcionario.Valor_SalvarChanged, Sub() RaiseEvent Alterou_Funcionario()
        If Not String.IsNullOrWhiteSpace(Ambiente.Banco_Dados.Conexao_Shop9) Then Controlador_Configuracao.Carregar_Configuracoes_Anteriores()
    End Sub

    ''' <summary>The vouchers chosen in the list (to settle).</summary>
    Public Property Lista_Selecionados As ObservableCollection(Of View_Funcionarios_Vales)
        Get
            Return _Lista_Selecionados
        End Get
        Set(value As ObservableCollection(Of View_Funcionarios_Vales))
            SetProperty(_Lista_Selecionados, If(value, New ObservableCollection(Of View_Funcionarios_Vales)))
        End Set
    End Property

    ''' <summary>How the vouchers chosen are settled.</summary>
    Public Property Descricao_Baixa As String
        Get
            Return _Descricao_Baixa
        End Get
        Set(value As String)
            SetProperty(_Descricao_Baixa, value)
        End Set
    End Property

    Private ReadOnly Property Ordem_Funcionario As Integer
        Get
            Return If(Detalhe_Funcionario.Valor_Salvar Is Nothing OrElse Not IsNumeric(Detalhe_Funcionario.Valor_Salvar), 0, CInt(Detalhe_Funcionario.Valor_Salvar))
        End Get
    End Property

    ''' <summary>
    ''' Raises Campo_Obrigatorio_Branco (field Funcionário) when no employee is chosen or when he is not registered as
    ''' a supplier, to whom the voucher is paid.
    ''' </summary>
    Public Sub Validar_Fornecedor_Funcionario()
        Dim Ordem = Ordem_Funcionario
        If Ordem = 0 Then Throw New Campo_Obrigatorio_Branco("Funcionário", "Escolha o funcionário.")
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            If Contexto.Set(Of Funcionarios)().Where(Function(F) F.Ordem = Ordem).Select(Function(F) F.Ordem_Cli_For).FirstOrDefault() = 0 Then
                Throw New Campo_Obrigatorio_Branco("Funcionário", "O funcionário não está cadastrado como fornecedor; cadastre-o para lançar vales.")
            End If
        End Using
    End Sub

    ''' <summary>Starts a voucher of the employee chosen, given and due today.</summary>
    Public Sub Nova_Linha_Vale()
        Nova_Linha()
        Linha.Ordem_Funcionario = Ordem_Funcionario
        Linha.Data_Lancamento = Date.Today
        Linha.Data_Vencimento = Date.Today
    End Sub

    ''' <summary>Raises Campo_Obrigatorio_Branco for what the voucher lacks: Valor, Vencimento, Descrição.</summary>
    Public Sub Validar_Linha()
        If Linha Is Nothing OrElse Linha.Valor <= 0 Then Throw New Campo_Obrigatorio_Branco("Valor")
        If Not Linha.Data_Vencimento.HasValue Then Throw New Campo_Obrigatorio_Branco("Vencimento")
        If String.IsNullOrWhiteSpace(Linha.Descricao) Then Throw New Campo_Obrigatorio_Branco("Descrição")
    End Sub

    ''' <summary>
    ''' Writes the voucher being given with its payment to the employee confirmed on the payment screen, checked first
    ''' (Validar_Linha, and the bank account of what is paid from one, Lancamento_Bancario) and then written in one save:
    ''' the payment (to the employee's supplier record) with its cheques, card slips and instalments,
    ''' each becoming an open payable (Adicionar_Formas_Contas), the payable of the voucher paid by it (Conta_Do_Vale), to
    ''' which the voucher is linked, what the payment takes and gives besides its forms (Formas.Gravar_Lancamentos: the
    ''' bank entry of what is paid from a bank account, credit used) and the voucher. A refusal writes nothing.
    ''' </summary>
    Public Sub Gravar_Vale(Formas As Classe_Formas_Recebimento_Pagamento_v2)
        Validar_Linha()
        Formas.Confirmar_Recebimento(False)
        Dim Ordem = Linha.Ordem_Funcionario
        Dim Filial As Integer = If(Ambiente.Filial_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Filial_Atual.Instancia.Ordem))
        Dim Plano = CInt(Val(If(Formas.Detalhe_Plano_Contas3.Valor_Salvar, 0)))
        If Plano = 0 Then Plano = Controlador_Configuracao.ORDEM_PLANO_CONTAS3_PADRAO_RECDESP
        If Plano = 0 Then Plano = CInt(Val(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Controlador_Configuracao.Plano_Contas_Receita_Despesa_Padrao)))
        Dim Data = If(Formas.Linha.Data, Date.Today)
        Classe_Financeiro_Contas_Manutencao_v2.Lancamento_Bancario(Formas, 0, Filial, Data, Linha.Descricao, Tela_De_Origem.Lancamento_Baixa_Vales_Funcionario)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID), Transacao = Contexto.Database.BeginTransaction()
            Dim Cli_For = Contexto.Set(Of Funcionarios)().Where(Function(F) F.Ordem = Ordem).Select(Function(F) F.Ordem_Cli_For).FirstOrDefault()
            Formas.Linha.Ordem_Cli_For = Cli_For
            Contexto.Set(Of Financeiro_Formas_Recebimento_Pagamento_v2)().Add(Formas.Linha)
            Contexto.SaveChanges()
            Dim Conta = Conta_Do_Vale(Linha, Formas.Linha, Cli_For, Filial, Plano)
            Contexto.Set(Of Financeiro_Contas)().Add(Conta)
            Formas.Adicionar_Formas_Contas(Contexto, Linha.Descricao, Filial, Plano, 0, 0, Data, Tela_De_Origem.Lancamento_Baixa_Vales_Funcionario)
            Contexto.SaveChanges()
            Formas.Gravar_Lancamentos(Contexto, Cli_For, Filial, Data, Linha.Descricao)
            Linha.Ordem_Financeiro_Contas = Conta.Ordem
            Contexto.Set(Of View_Funcionarios_Vales)().Add(Linha)
            Contexto.SaveChanges()
            Transacao.Commit()
        End Using
        ' Written: the row's own context no longer holds it as one to insert.
        Contexto_Linha.Entry(Linha).State = System.Data.Entity.EntityState.Detached
        Linha_Nova = False
        Formas.Ocorreu_Alteracao = False
    End Sub

    ''' <summary>
    ''' The payable of a voucher paid at once by the payment Registro: to the employee's supplier record Ordem_Cli_For,
    ''' of the voucher's value, description and dates, settled on the payment's date with its cash register.
    ''' </summary>
    Public Shared Function Conta_Do_Vale(Vale As View_Funcionarios_Vales, Registro As Financeiro_Formas_Recebimento_Pagamento_v2, Ordem_Cli_For As Integer,
                                         Ordem_Filial As Integer, Ordem_Plano_Contas3 As Integer) As Financeiro_Contas
        Return New Financeiro_Contas With {
            .Pagar_Receber = Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Pagar), .Situacao = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Efetivada),
            .Tela_Origem = Classe_Financeiro_Contas_Filtros_v2.Codigo(Tela_De_Origem.Lancamento_Baixa_Vales_Funcionario),
            .Ordem_Cli_For = Ordem_Cli_For, .Ordem_Filial = Ordem_Filial, .Ordem_Plano_Contas3 = Ordem_Plano_Contas3, .Ordem_Caixa = Registro.Ordem_Caixa,
            .Descricao = Vale.Descricao, .Data_Emissao = If(Vale.Data_Lancamento, Date.Today), .Data_Vencimento = Vale.Data_Vencimento,
            .Data_Pagamento = If(Registro.Data, Date.Today), .Valor_Base = Vale.Valor, .Valor_Total = Vale.Valor, .Valor_Total_Cobrado = Vale.Valor,
            .Valor_Pago = Vale.Valor, .Ordem_Formas_Recebimento_Pagamento = Registro.Ordem}
    End Function

    ''' <summary>
    ''' Searches the vouchers of the employee whose code is Codigo_Funcionario (all employees with 0), settled or open
    ''' (both when Baixados is not given), by due date.
    ''' </summary>
    Public Overloads Sub Pesquisar(Optional Ordem_Filial As Integer = 0, Optional Codigo_Funcionario As Integer = 0, Optional Baixados As Boolean? = Nothing)
        _Codigo_Funcionario_Pesquisa = Codigo_Funcionario
        _Baixados_Pesquisa = Baixados
        MyBase.Pesquisar()
    End Sub

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Consulta As IQueryable(Of View_Funcionarios_Vales) = Contexto_Pesquisa.Set(Of View_Funcionarios_Vales)()
        If _Codigo_Funcionario_Pesquisa <> 0 Then
            ' The codes are kept as text with the zeros of their width ("050"): the employee is the one whose code holds the number.
            Dim Codigo = _Codigo_Funcionario_Pesquisa
            Dim Ordens = Contexto_Pesquisa.Set(Of Funcionarios)().Select(Function(F) New With {F.Ordem, F.Codigo}).ToList().Where(Function(F) Val(F.Codigo) = Codigo).Select(Function(F) F.Ordem).ToList()
            Consulta = Consulta.Where(Function(V) Ordens.Contains(V.Ordem_Funcionario))
        End If
        If _Baixados_Pesquisa.HasValue Then
            Dim Baixados = _Baixados_Pesquisa.Value
            Consulta = Consulta.Where(Function(V) V.Baixado = Baixados)
        End If
        Return Consulta.OrderBy(Function(V) V.Data_Vencimento).ThenBy(Function(V) V.Ordem)
    End Function

    ''' <summary>Raises Campo_Incorreto when no voucher is chosen or one of them is already settled (field Baixado).</summary>
    Public Sub Pode_Dar_Baixa()
        If Lista_Selecionados.Count = 0 Then Throw New Campo_Incorreto("Vales", "Escolha os vales a baixar.")
        If Lista_Selecionados.Any(Function(V) V.Baixado) Then Throw New Campo_Incorreto("Baixado", "Há vales já baixados entre os escolhidos.")
    End Sub

    ''' <summary>Raises Campo_Obrigatorio_Branco (field Descrição) without the description of the settlement.</summary>
    Public Sub Validar_Baixa()
        If String.IsNullOrWhiteSpace(Descricao_Baixa) Then Throw New Campo_Obrigatorio_Branco("Descrição", "Informe a descrição da baixa.")
    End Sub

    ''' <summary>Settles the vouchers chosen today with the description typed (Pode_Dar_Baixa and Validar_Baixa first).</summary>
    Public Sub Efetuar_Baixa()
        Pode_Dar_Baixa()
        Validar_Baixa()
        Dim Ordens = Lista_Selecionados.Select(Function(V) V.Ordem).ToList()
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            For Each Vale In Contexto.Set(Of View_Funcionarios_Vales)().Where(Function(V) Ordens.Contains(V.Ordem)).ToList()
                Vale.Baixado = True
                Vale.Data_Baixa = Date.Today
                Vale.Descricao_Baixa = Descricao_Baixa
            Next
            Contexto.SaveChanges()
        End Using
        For Each Vale In Lista_Selecionados
            Vale.Baixado = True
            Vale.Data_Baixa = Date.Today
            Vale.Descricao_Baixa = Descricao_Baixa
        Next
    End Sub

    ''' <summary>Empties what was typed: the voucher, the choice and the settlement's description.</summary>
    Public Sub Limpar_Campos()
        Linha = Nothing
        Lista_Selecionados = New ObservableCollection(Of View_Funcionarios_Vales)
        Descricao_Baixa = ""
    End Sub

End Class
