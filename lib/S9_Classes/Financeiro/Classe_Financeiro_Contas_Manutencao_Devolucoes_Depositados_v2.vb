Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The return of cheques deposited at a bank: the bank account the returned cheque comes back from is asked too
''' (a cheque is returned once its deposit is consolidated: Verifica_Consolidado); Devolver charges them again to the
''' customers.
''' </summary>
Public Class Classe_Financeiro_Contas_Manutencao_Devolucoes_Depositados_v2
    Inherits Classe_Financeiro_Contas_Manutencao_Devolucoes_v2

    Public Sub New(Tipo_RecPag As Pagar_Receber, Tela_Origem As Tela_De_Origem)
        MyBase.New(Tipo_RecPag, Tela_Origem)
    End Sub

    ''' <summary>The checks of every return, then the bank account.</summary>
    Public Overrides Sub Valida_Dados_Devolucao()
        MyBase.Valida_Dados_Devolucao()
        If Ordem(Detalhe_Conta_Bancaria) = 0 Then Throw New Campo_Obrigatorio_Branco("Conta Bancária")
    End Sub

    ''' <summary>Total shared among Valores in proportion to them, in cents; the last one takes what rounding left.</summary>
    Public Shared Function Ratear(Total As Decimal, Valores As IList(Of Decimal)) As List(Of Decimal)
        Dim Soma = Valores.Sum()
        Dim Partes = Valores.Select(Function(V) If(Soma = 0, 0D, Decimal.Round(Total * V / Soma, 2))).ToList()
        If Partes.Count > 0 Then Partes(Partes.Count - 1) += Total - Partes.Sum()
        Return Partes
    End Function

    ''' <summary>
    ''' Returns the deposited cheques of Lista_Cheques (Valida_Dados_Devolucao first): each becomes returned (Devolvido)
    ''' and is charged again to its customer as an open receivable of its value with its share of the interest and
    ''' charges, on the level 3 account chosen and related to the cheque; the bank account takes each cheque's value out
    ''' (a debit entry). One save; true when some cheque was returned.
    ''' </summary>
    Public Function Devolver() As Task(Of Boolean)
        Valida_Dados_Devolucao()
        Dim Cheques = Lista_Cheques.ToList()
        Dim Valores = Cheques.Select(Function(C) C.Valor_Total).ToList()
        Dim Juros = Ratear(Valor_Juros_Reais, Valores), Taxas = Ratear(Valor_Taxa_Reais, Valores)
        Dim Caixa = Ordem(Detalhe_Caixa), Plano = Ordem(Detalhe_Plano_Contas3), Conta_Bancaria = Ordem(Detalhe_Conta_Bancaria)
        Dim Data = Data_Quitacao.Value, Descricao = Descricao_Historico
        Dim Codigo = Function(Valor As System.Enum) Classe_Financeiro_Contas_Filtros_v2.Codigo(Valor)
        Return Task.Run(
            Function()
                Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                    Dim Contas = Contexto.Set(Of Financeiro_Contas)()
                    Dim Devolveu = False
                    For I = 0 To Cheques.Count - 1
                        Dim Ordem_Cheque = Cheques(I).Ordem
                        Dim Cheque = Contas.Where(Function(C) C.Ordem = Ordem_Cheque).FirstOrDefault()
                        If Cheque Is Nothing Then Continue For
                        Cheque.Situacao = Codigo(Situacao_Conta.Devolvido)
                        Contas.Add(New Financeiro_Contas With {
                            .Pagar_Receber = Codigo(Pagar_Receber.Receber), .Tipo = Codigo(Tipos_Conta.Carteira), .Situacao = Codigo(Situacao_Conta.Em_Aberto),
                            .Descricao = Descricao, .Ordem_Cli_For = Cheque.Ordem_Cli_For, .Ordem_Filial = Cheque.Ordem_Filial, .Ordem_Caixa = Caixa,
                            .Ordem_Plano_Contas3 = Plano, .Ordem_Financeiro_Relacao = Cheque.Ordem, .Cheque_Numero = Cheque.Cheque_Numero,
                            .Data_Emissao = Data, .Data_Vencimento = Data, .Valor_Base = Cheque.Valor_Total, .Valor_Juros = Juros(I), .Valor_Taxa = Taxas(I),
                            .Valor_Total = Cheque.Valor_Total + Juros(I) + Taxas(I), .Tela_Origem = Codigo(Tela_Origem)})
                        Contexto.Set(Of Financeiro_Contas_Bancarias_Lancamentos)().Add(New Financeiro_Contas_Bancarias_Lancamentos With {
                            .Ordem_Conta_Bancaria = Conta_Bancaria, .Ordem_Filial = Cheque.Ordem_Filial, .Ordem_Cli_For = Cheque.Ordem_Cli_For,
                            .Data_Emissao = Data, .Data_Gravacao = Date.Now, .Numero_Documento = Cheque.Cheque_Numero, .Cheque_Numero = Cheque.Cheque_Numero, .Descricao = Descricao,
                            .Valor = Cheque.Valor_Total, .Credito_Debito = Codigo(Credito_Debito.Debito), .Tela_Origem = Codigo(Tela_Origem)})
                        Devolveu = True
                    Next
                    If Devolveu Then Contexto.SaveChanges()
                    Return Devolveu
                End Using
            End Function)
    End Function

End Class
