Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The paid account the settlement of a card operation generates (screen Tela_Dados_Gerar_Conta_Paga_Cartao): to
''' whom (Detalhe_Cli_For), under which level 3 account, its description (with the document number) and value. Validar_Dados checks
''' it and marks it to be written with the settlement (Validou_Dados, Gerar_Conta).
''' </summary>
Public Class Classe_Formas_Recebimento_Pagamento_Conta_Paga_Cartao
    Inherits BindableBase

    Private _Descricao As String
    Private _Numero_Documento As String
    Private _Valor As Decimal
    Private _Validou_Dados As Boolean

    Public ReadOnly Property Detalhe_Cli_For As New Detalhes_Sub_Tabela(Of Cli_For, Financeiro_Contas)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Plano_Contas3 As New Detalhes_Sub_Tabela(Of Plano_Contas3, Financeiro_Contas)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    Public Property Descricao As String
        Get
            Return _Descricao
        End Get
        Set(value As String)
            SetProperty(_Descricao, value)
        End Set
    End Property

    Public Property Numero_Documento As String
        Get
            Return _Numero_Documento
        End Get
        Set(value As String)
            SetProperty(_Numero_Documento, value)
        End Set
    End Property

    Public Property Valor As Decimal
        Get
            Return _Valor
        End Get
        Set(value As Decimal)
            SetProperty(_Valor, value)
        End Set
    End Property

    ''' <summary>The data was checked: the account is written with the settlement.</summary>
    Public Property Validou_Dados As Boolean
        Get
            Return _Validou_Dados
        End Get
        Set(value As Boolean)
            SetProperty(_Validou_Dados, value)
        End Set
    End Property

    Private Shared Function Ordem_De(Detalhe As Detalhes_Sub_Tabela) As Integer
        Return If(Detalhe.Valor_Salvar Is Nothing OrElse Not IsNumeric(Detalhe.Valor_Salvar), 0, CInt(Detalhe.Valor_Salvar))
    End Function

    ''' <summary>
    ''' Raises Campo_Obrigatorio_Branco for what the account lacks (Valor, Fornecedor, Plano de Contas 3,
    ''' Descrição); then it is marked valid (Validou_Dados).
    ''' </summary>
    Public Sub Validar_Dados()
        Validou_Dados = False
        If Valor <= 0 Then Throw New Campo_Obrigatorio_Branco("Valor")
        If Ordem_De(Detalhe_Cli_For) = 0 Then Throw New Campo_Obrigatorio_Branco("Fornecedor")
        If Ordem_De(Detalhe_Plano_Contas3) = 0 Then Throw New Campo_Obrigatorio_Branco("Plano de Contas 3")
        If String.IsNullOrWhiteSpace(Descricao) Then Throw New Campo_Obrigatorio_Branco("Descrição")
        Validou_Dados = True
    End Sub

    ''' <summary>Empties it: no account is generated.</summary>
    Public Sub Limpar_Dados()
        Detalhe_Cli_For.Valor_Salvar = Nothing
        Detalhe_Cli_For.Valor_Detalhe = Nothing
        Detalhe_Plano_Contas3.Valor_Salvar = Nothing
        Detalhe_Plano_Contas3.Valor_Detalhe = Nothing
        Descricao = Nothing
        Numero_Documento = Nothing
        Valor = 0
        Validou_Dados = False
    End Sub

    ''' <summary>The paid payable to write with a settlement of the branch Ordem_Filial on Data (Nothing when none was validated).</summary>
    Public Function Gerar_Conta(Ordem_Filial As Integer, Ordem_Caixa As Integer, Data As Date, Tela_Origem As Tela_De_Origem) As Financeiro_Contas
        If Not Validou_Dados Then Return Nothing
        Return New Financeiro_Contas With {
            .Pagar_Receber = Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Pagar), .Tipo = Classe_Financeiro_Contas_Filtros_v2.Codigo(Tipos_Conta.Cartoes),
            .Situacao = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Efetivada), .Descricao = If(String.IsNullOrWhiteSpace(Numero_Documento), Descricao, Descricao & " - Doc. " & Numero_Documento),
            .Ordem_Cli_For = Ordem_De(Detalhe_Cli_For), .Ordem_Plano_Contas3 = Ordem_De(Detalhe_Plano_Contas3), .Ordem_Filial = Ordem_Filial,
            .Ordem_Caixa = Ordem_Caixa, .Data_Emissao = Data, .Data_Vencimento = Data, .Data_Pagamento = Data, .Valor_Base = Valor, .Valor_Total = Valor,
            .Valor_Total_Cobrado = Valor, .Valor_Pago = Valor, .Tela_Origem = Classe_Financeiro_Contas_Filtros_v2.Codigo(Tela_Origem)}
    End Function

End Class
