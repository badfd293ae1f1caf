Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The credits of a customer / supplier (the accounts its credit entries made, View_Financeiro_Credito) issued in a
''' period, in the branch chosen (none: every branch), and the balance it still has to use.
''' </summary>
Public Class Classe_Credito_Lancamento
    Inherits S9Classe_Dados(Of Financeiro_Contas)

    Private ReadOnly _Ordem_Cli_For As Integer

    Public Sub New(Ordem_Cli_For As Integer)
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        _Ordem_Cli_For = Ordem_Cli_For
    End Sub

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public Property Data_Inicial As Date?
    Public Property Data_Final As Date?
    ''' <summary>List the entries that add to the credit (the customer leaves it) / that take from it (it is given back).</summary>
    Public Property Mostrar_Lanc_Adicoes As Boolean = True
    Public Property Mostrar_Lanc_Retiradas As Boolean

    Private _Saldo_Disponivel As Decimal
    ''' <summary>What is left of the credits (Retorna_Saldo_Disponivel).</summary>
    Public Property Saldo_Disponivel As Decimal
        Get
            Return _Saldo_Disponivel
        End Get
        Set(value As Decimal)
            SetProperty(_Saldo_Disponivel, value)
        End Set
    End Property

    Private ReadOnly Property Ordem_Filial As Integer
        Get
            Return If(Detalhe_Filial.Valor_Salvar Is Nothing OrElse Not IsNumeric(Detalhe_Filial.Valor_Salvar), 0, CInt(Detalhe_Filial.Valor_Salvar))
        End Get
    End Property

    ''' <summary>The accounts of the credits of the customer / supplier, of the branch, issued in the period, of the kinds of entry shown (additions, withdrawals), by date.</summary>
    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Cli_For = _Ordem_Cli_For
        Dim Filial = Ordem_Filial
        Dim Inicio = If(Data_Inicial, Date.MinValue).Date
        Dim Fim = If(Data_Final, Date.MaxValue.Date).Date.AddDays(If(Data_Final.HasValue, 1, 0))
        Dim Adicoes = Mostrar_Lanc_Adicoes, Retiradas = Mostrar_Lanc_Retiradas
        Dim Adicao = CInt(Credito_Fornecedor_Acao_Valor_Movimentado.Pagamento_Cliente_Para_Empresa).ToString()
        Dim Retirada = CInt(Credito_Fornecedor_Acao_Valor_Movimentado.Retirada_Empresa_Para_Cliente).ToString()
        Return From C In Contexto_Pesquisa.Set(Of Financeiro_Contas)()
               Join V In Contexto_Pesquisa.Set(Of View_Financeiro_Credito)() On V.Ordem_Financeiro_Contas Equals C.Ordem
               Where V.Ordem_Cli_For = Cli_For AndAlso (Filial = 0 OrElse V.Ordem_Filial = Filial) AndAlso
                     C.Data_Emissao >= Inicio AndAlso C.Data_Emissao < Fim AndAlso
                     ((Adicoes AndAlso Retiradas) OrElse (Adicoes AndAlso V.Acao = Adicao) OrElse (Retiradas AndAlso V.Acao = Retirada))
               Order By C.Data_Emissao, C.Ordem
               Select C
    End Function

    ''' <summary>Reads the credits of the period (Acrescentar: after those already read).</summary>
    Public Overloads Sub Pesquisar(Acrescentar As Boolean)
        Executa_Pesquisa(Monta_Query_Pro(Contexto_Lista), 1, Acrescentar:=Acrescentar)
    End Sub

    ''' <summary>The open balance of the customer's credits in the branch (0: every branch): their value less what was used.</summary>
    Public Function Retorna_Saldo_Disponivel(Ordem_Cli_For As Integer, Ordem_Filial As Integer) As Decimal
        Dim Aberto = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Saldo_Disponivel = If((From C In Contexto.Set(Of Financeiro_Contas)()
                                   Join V In Contexto.Set(Of View_Financeiro_Credito)() On V.Ordem_Financeiro_Contas Equals C.Ordem
                                   Where V.Ordem_Cli_For = Ordem_Cli_For AndAlso (Ordem_Filial = 0 OrElse V.Ordem_Filial = Ordem_Filial) AndAlso C.Situacao = Aberto
                                   Select CType(C.Valor_Total - C.Valor_Pago, Decimal?)).Sum(), 0D)
        End Using
        Return Saldo_Disponivel
    End Function

End Class
