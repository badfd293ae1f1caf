Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The filters of the search of credit entries (panel CreditEntrySearchScreen, over Classe_Financeiro_Credito_Lancamento):
''' branch, customer/supplier, period of the entry, the employee who took it (its Responsavel), and whether the
''' additions (the customer leaves credit) and the withdrawals (the company gives it back) are listed.
''' </summary>
Public Class Classe_Financeiro_Credito_Lancamento_Filtro
    Inherits JaltaRio_Classe_Dados.BindableBase

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Cli_For As New Detalhes_Sub_Tabela(Of Cli_For)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Funcionario As New Detalhes_Sub_Tabela(Of Funcionarios)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Apelido", "Ordem")

    Private _Data_Inicial As Date?
    Public Property Data_Inicial As Date?
        Get
            Return _Data_Inicial
        End Get
        Set(value As Date?)
            SetProperty(_Data_Inicial, value)
        End Set
    End Property

    Private _Data_Final As Date?
    Public Property Data_Final As Date?
        Get
            Return _Data_Final
        End Get
        Set(value As Date?)
            SetProperty(_Data_Final, value)
        End Set
    End Property

    Private _Mostrar_Adicoes As Boolean = True
    Public Property Mostrar_Adicoes As Boolean
        Get
            Return _Mostrar_Adicoes
        End Get
        Set(value As Boolean)
            SetProperty(_Mostrar_Adicoes, value)
        End Set
    End Property

    Private _Mostrar_Retiradas As Boolean = True
    Public Property Mostrar_Retiradas As Boolean
        Get
            Return _Mostrar_Retiradas
        End Get
        Set(value As Boolean)
            SetProperty(_Mostrar_Retiradas, value)
        End Set
    End Property

    Friend Shared Function Ordem_De(Detalhe As Detalhes_Sub_Tabela) As Integer
        Return If(Detalhe.Valor_Salvar Is Nothing OrElse Not IsNumeric(Detalhe.Valor_Salvar), 0, CInt(Detalhe.Valor_Salvar))
    End Function

    ''' <summary>A period is given whole: a start date asks for the end date and the other way round.</summary>
    Public Sub Validar()
        If Data_Inicial.HasValue AndAlso Not Data_Final.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Final")
        If Data_Final.HasValue AndAlso Not Data_Inicial.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Inicial")
        If Data_Inicial.HasValue AndAlso Data_Final.Value < Data_Inicial.Value Then Throw New Campo_Incorreto("Data Final", "A data final é anterior à data inicial.")
    End Sub

    ''' <summary>The entries that pass the filters.</summary>
    Public Function Filtrar(Entradas As IQueryable(Of View_Financeiro_Credito)) As IQueryable(Of View_Financeiro_Credito)
        Dim Filial = Ordem_De(Detalhe_Filial)
        Dim Cli_For = Ordem_De(Detalhe_Cli_For)
        Dim Responsavel = If(Ordem_De(Detalhe_Funcionario) = 0, "", CStr(Detalhe_Funcionario.Valor_Detalhe))
        Dim De = If(Data_Inicial, Date.MinValue).Date
        Dim Ate = If(Data_Final, Date.MaxValue.Date.AddDays(-1)).Date.AddDays(1)
        Dim Adicao = CInt(Credito_Fornecedor_Acao_Valor_Movimentado.Pagamento_Cliente_Para_Empresa).ToString()
        Dim Retirada = CInt(Credito_Fornecedor_Acao_Valor_Movimentado.Retirada_Empresa_Para_Cliente).ToString()
        Dim Adicoes = Mostrar_Adicoes, Retiradas = Mostrar_Retiradas, Com_Periodo = Data_Inicial.HasValue
        Return Entradas.Where(Function(V) (Filial = 0 OrElse V.Ordem_Filial = Filial) AndAlso (Cli_For = 0 OrElse V.Ordem_Cli_For = Cli_For) AndAlso
                                          (Responsavel = "" OrElse V.Responsavel = Responsavel) AndAlso
                                          (Not Com_Periodo OrElse (V.Data >= De AndAlso V.Data < Ate)) AndAlso
                                          ((Adicoes AndAlso Retiradas) OrElse (Adicoes AndAlso V.Acao = Adicao) OrElse (Retiradas AndAlso V.Acao = Retirada)))
    End Function

    ''' <summary>Back to no filter: every branch, customer, date and employee, additions and withdrawals.</summary>
    Public Sub Limpar()
        For Each Detalhe As Detalhes_Sub_Tabela In {Detalhe_Filial, Detalhe_Cli_For, Detalhe_Funcionario}
            Detalhe.Valor_Salvar = Nothing
            Detalhe.Valor_Chave = Nothing
            Detalhe.Valor_Detalhe = Nothing
        Next
        Data_Inicial = Nothing
        Data_Final = Nothing
        Mostrar_Adicoes = True
        Mostrar_Retiradas = True
    End Sub

End Class
