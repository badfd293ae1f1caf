Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The return of titles and cheques discounted or in custody at a bank: the bank is paid back for them (the
''' payment screen is opened with the bank as the supplier), so the bank (Fornecedor) is asked when the accounts
''' returned are more than one (one account brings its own custody/discount supplier). Receber writes the payment
''' and returns the titles (Devolver_Titulos).
''' </summary>
Public Class Classe_Financeiro_Contas_Manutencao_Devolucoes_Descontados_v2
    Inherits Classe_Financeiro_Contas_Manutencao_Devolucoes_v2

    Public Sub New(Tipo_RecPag As Pagar_Receber, Tela_Origem As Tela_De_Origem)
        MyBase.New(Tipo_RecPag, Tela_Origem)
    End Sub

    ''' <summary>The checks of every return, then the bank when more than one account is returned.</summary>
    Public Overrides Sub Valida_Dados_Devolucao()
        MyBase.Valida_Dados_Devolucao()
        If Lista_Cheques.Count > 1 AndAlso Ordem(Detalhe_Cli_For) = 0 Then Throw New Campo_Obrigatorio_Branco("Fornecedor")
    End Sub

    ''' <summary>
    ''' The payment to the bank of the titles returned is written as the maintenance writes a settlement (the forms
    ''' chosen, the bank account debited when paid from it); then the titles are returned (Devolver_Titulos), with the
    ''' interest and charges of the return shared among them. True when the payment was written. A title already written
    ''' off (its debtor paid the bank: DESCONTADO with its payment date) is not returned: nothing is written.
    ''' </summary>
    Public Overrides Async Function Receber(clientes_Select As IEnumerable, Optional Abrir_Modal_Senha As Boolean = False) As Task(Of Boolean)
        Dim Ordens = clientes_Select.Cast(Of IFinanceiro_Contas)().Select(Function(C) C.Ordem).ToList()
        Dim Descontado = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.DESCONTADO)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            If Contexto.Set(Of Financeiro_Contas)().Any(Function(C) Ordens.Contains(C.Ordem) AndAlso C.Situacao = Descontado AndAlso C.Data_Pagamento.HasValue) Then
                Throw New Campo_Incorreto("Situação", "Títulos descontados já baixados não podem ser devolvidos.")
            End If
        End Using
        Dim Juros = Valor_Juros_Reais, Taxas = Valor_Taxa_Reais, Descricao = Descricao_Historico
        Dim Data = If(Formas_Recebimento_Pagamento.Data_Recebimento_Pagamento, Date.Today)
        If Not Await MyBase.Receber(clientes_Select, Abrir_Modal_Senha) Then Return False
        Dim Registro = Formas_Recebimento_Pagamento.Linha.Ordem
        Await Task.Run(
            Sub()
                Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                    Dim Titulos = Contexto.Set(Of Financeiro_Contas)().Where(Function(C) Ordens.Contains(C.Ordem)).ToList().
                        OrderBy(Function(C) Ordens.IndexOf(C.Ordem)).ToList()
                    Contexto.Set(Of Financeiro_Contas)().AddRange(Devolver_Titulos(Titulos, Juros, Taxas, Data, Descricao, Tela_Origem, Registro))
                    Contexto.SaveChanges()
                End Using
            End Sub)
        Return True
    End Function

    ''' <summary>
    ''' The titles given become returned (Devolvido) and each is charged again to its debtor: an open receivable of its
    ''' value with its share of Juros and Taxas, due on Data, on the title's account and related to it, made by the
    ''' return's payment Ordem_Registro (undoing that payment takes them away).
    ''' </summary>
    Public Shared Function Devolver_Titulos(Titulos As IList(Of Financeiro_Contas), Juros As Decimal, Taxas As Decimal, Data As Date,
                                            Descricao As String, Origem As Tela_De_Origem, Ordem_Registro As Integer) As List(Of Financeiro_Contas)
        Dim Valores = Titulos.Select(Function(T) T.Valor_Total).ToList()
        Dim Partes_Juros = Classe_Financeiro_Contas_Manutencao_Devolucoes_Depositados_v2.Ratear(Juros, Valores)
        Dim Partes_Taxas = Classe_Financeiro_Contas_Manutencao_Devolucoes_Depositados_v2.Ratear(Taxas, Valores)
        Dim Codigo = Function(Valor As System.Enum) Classe_Financeiro_Contas_Filtros_v2.Codigo(Valor)
        Dim Reabertas As New List(Of Financeiro_Contas)
        For I = 0 To Titulos.Count - 1
            Dim Titulo = Titulos(I)
            Titulo.Situacao = Codigo(Situacao_Conta.Devolvido)
            Reabertas.Add(New Financeiro_Contas With {
                .Pagar_Receber = Codigo(Pagar_Receber.Receber), .Tipo = Codigo(Tipos_Conta.Carteira), .Situacao = Codigo(Situacao_Conta.Em_Aberto),
                .Descricao = If(String.IsNullOrWhiteSpace(Descricao), Titulo.Descricao, Descricao), .Ordem_Cli_For = Titulo.Ordem_Cli_For,
                .Ordem_Filial = Titulo.Ordem_Filial, .Ordem_Plano_Contas3 = Titulo.Ordem_Plano_Contas3, .Ordem_Financeiro_Relacao = Titulo.Ordem,
                .Cheque_Numero = Titulo.Cheque_Numero, .Data_Emissao = Data, .Data_Vencimento = Data, .Valor_Base = Titulo.Valor_Total,
                .Valor_Juros = Partes_Juros(I), .Valor_Taxa = Partes_Taxas(I), .Valor_Total = Titulo.Valor_Total + Partes_Juros(I) + Partes_Taxas(I),
                .Tela_Origem = Codigo(Origem), .Ordem_Formas_Recebimento_Pagamento_Origem = Ordem_Registro})
        Next
        Return Reabertas
    End Function

End Class
