Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' Moves the whole credit open of a customer (or supplier, by the screen's kind) in one branch to another customer in
''' a branch (screen Tela_Transferir_Credito_Cli_For). The credit open is what Classe_Financeiro_Credito_Lancamento
''' counts: the open part of the credit accounts of the customer's credit entries. The transfer settles those accounts
''' by the whole value, as a credit given back, and makes an open credit account of the value for the other customer,
''' as a credit left by him, each with its credit entry naming the other side. Transferir answers whether it was done;
''' when not, Mensagem says why.
''' </summary>
Public Class Classe_Financeiro_Credito_Transferencia
    Inherits BindableBase

    Public ReadOnly Property Tipo As Tipo_Tela_Lancamento_Credito

    Public ReadOnly Property Detalhe_Filiais_Transferir_De As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Filiais_Transferir_Para As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Cli_For_Transferir_De As New Detalhes_Sub_Tabela(Of Cli_For)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Cli_For_Transferir_Para As New Detalhes_Sub_Tabela(Of Cli_For)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    Private _Mensagem As String = ""
    ''' <summary>Why the last transfer was not done ("" when it was).</summary>
    Public Property Mensagem As String
        Get
            Return _Mensagem
        End Get
        Set(value As String)
            SetProperty(_Mensagem, value)
        End Set
    End Property

    Public Sub New(Tipo As Tipo_Tela_Lancamento_Credito)
        Me.Tipo = Tipo
    End Sub

    Private ReadOnly Property Nome_Tipo As String
        Get
            Return If(Tipo = Tipo_Tela_Lancamento_Credito.Fornecedor, "fornecedor", "cliente")
        End Get
    End Property

    Private Shared Function Ordem_De(Detalhe As Detalhes_Sub_Tabela) As Integer
        Return If(Detalhe.Valor_Salvar Is Nothing OrElse Not IsNumeric(Detalhe.Valor_Salvar), 0, CInt(Detalhe.Valor_Salvar))
    End Function

    ''' <summary>Clears the branches and customers chosen and the message.</summary>
    Public Sub Limpar()
        Detalhe_Filiais_Transferir_De.Inicializar()
        Detalhe_Filiais_Transferir_Para.Inicializar()
        Detalhe_Cli_For_Transferir_De.Inicializar()
        Detalhe_Cli_For_Transferir_Para.Inicializar()
        Mensagem = ""
    End Sub

    ''' <summary>
    ''' Transfers the credit open of the customer "de" in its branch to the customer "para" in his. Both branches and
    ''' customers are required and the customers must differ; a customer without credit open has nothing to transfer.
    ''' </summary>
    Public Function Transferir() As Boolean
        Dim Filial_De = Ordem_De(Detalhe_Filiais_Transferir_De)
        Dim Filial_Para = Ordem_De(Detalhe_Filiais_Transferir_Para)
        Dim Cli_For_De = Ordem_De(Detalhe_Cli_For_Transferir_De)
        Dim Cli_For_Para = Ordem_De(Detalhe_Cli_For_Transferir_Para)

        If Filial_De = 0 Then Return Recusar("Informe a filial de origem do crédito.")
        If Cli_For_De = 0 Then Return Recusar("Informe o " & Nome_Tipo & " de origem do crédito.")
        If Filial_Para = 0 Then Return Recusar("Informe a filial de destino do crédito.")
        If Cli_For_Para = 0 Then Return Recusar("Informe o " & Nome_Tipo & " de destino do crédito.")
        If Cli_For_De = Cli_For_Para Then Return Recusar("O " & Nome_Tipo & " de destino deve ser outro que o de origem.")

        Try
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Using Transacao = Contexto.Database.BeginTransaction()
                    Dim Entradas = Contexto.Set(Of View_Financeiro_Credito)()
                    Dim Abertas = Classe_Financeiro_Credito_Lancamento.Contas_Credito_Abertas(Contexto.Set(Of Financeiro_Contas)(), Entradas, Cli_For_De).
                        Where(Function(C) C.Ordem_Filial = Filial_De).ToList()
                    Dim Valor = Abertas.Sum(Function(C) C.Valor_Total - C.Valor_Pago)
                    If Valor <= 0 Then Return Recusar("O " & Nome_Tipo & " de origem não tem crédito em aberto nesta filial.")

                    Dim Data = Date.Today
                    Dim Nome_De = CStr(Detalhe_Cli_For_Transferir_De.Valor_Detalhe)
                    Dim Nome_Para = CStr(Detalhe_Cli_For_Transferir_Para.Valor_Detalhe)
                    Dim Plano = Abertas.First().Ordem_Plano_Contas3
                    Dim Primeira = Classe_Financeiro_Credito_Lancamento.Retirar_Credito(Abertas, Valor, Data)

                    Dim Conta = Classe_Financeiro_Credito_Lancamento.Conta_Credito(Pagar_Receber.Pagar, Valor, Plano, Cli_For_Para, Filial_Para, Data, "Crédito transferido de " & Nome_De)
                    Contexto.Set(Of Financeiro_Contas)().Add(Conta)
                    Contexto.SaveChanges()

                    Entradas.Add(New View_Financeiro_Credito With {
                        .Ordem_Filial = Filial_De, .Ordem_Cli_For = Cli_For_De, .Ordem_Financeiro_Contas = Primeira.Ordem,
                        .Data = Data, .Valor = Valor, .Acao = CInt(Credito_Fornecedor_Acao_Valor_Movimentado.Retirada_Empresa_Para_Cliente).ToString(),
                        .Descricao = "Transferência de crédito para " & Nome_Para, .Descricao_Destino = Nome_Para})
                    Entradas.Add(New View_Financeiro_Credito With {
                        .Ordem_Filial = Filial_Para, .Ordem_Cli_For = Cli_For_Para, .Ordem_Financeiro_Contas = Conta.Ordem,
                        .Data = Data, .Valor = Valor, .Acao = CInt(Credito_Fornecedor_Acao_Valor_Movimentado.Pagamento_Cliente_Para_Empresa).ToString(),
                        .Descricao = "Transferência de crédito de " & Nome_De, .Descricao_Destino = Nome_De})
                    Contexto.SaveChanges()
                    Transacao.Commit()
                End Using
            End Using
        Catch ex As Exception
            Return Recusar(ex.Message)
        End Try

        Mensagem = ""
        Return True
    End Function

    Private Function Recusar(Motivo As String) As Boolean
        Mensagem = Motivo
        Return False
    End Function

End Class
