Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the sales by form of receipt: what the sales of a branch (and of the cash register
''' chosen in Detalhe_Caixa, of all when none) received in a period, in money (less change), on
''' account book, credit, vouchers and bank account (the settlement's own columns), and in the
''' accounts the settlements made (cheques, cards, slips ... by kind), with the share of each.
''' </summary>
Public Class Classe_Vendas_Tipo_Recebimento_Relatorio
    Inherits Classe_Relatorio_Periodo

    Public Sub New()
        MyBase.New(Date.Today, Date.Today)
    End Sub


    Public Event Pesquisa_Concluida As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventHandler

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Caixa As New Detalhes_Sub_Tabela(Of Caixas)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    ''' <summary>The forms of receipt read by the last search.</summary>
    Public Property Linhas As New List(Of Linha_Tipo_Recebimento)

    Private Shared Function Ordem(Detalhe As Detalhes_Sub_Tabela) As Integer
        Return If(Detalhe.Valor_Salvar Is Nothing OrElse Not IsNumeric(Detalhe.Valor_Salvar), 0, CInt(Detalhe.Valor_Salvar))
    End Function

    ''' <summary>Branch and dates required; the final date not before the first ("Data Fim").</summary>
    Public Sub Validar()
        If Ordem(Detalhe_Filial) = 0 Then Throw New Campo_Obrigatorio_Branco("Filial", "O campo 'Filial' deve ser preenchido.")
        If Not Data_Inicial.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Inicial", "O campo 'Data Inicial' deve ser preenchido.")
        If Not Data_Final.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Final", "O campo 'Data Final' deve ser preenchido.")
        If Data_Final.Value.Date < Data_Inicial.Value.Date Then Throw New Campo_Incorreto("Data Fim", "A data final não pode ser anterior à data inicial.")
    End Sub

    ''' <summary>
    ''' The forms of receipt of the settlements and of the accounts they made (by kind, Tipo), those
    ''' with nothing received left out, the largest first.
    ''' </summary>
    Public Shared Function Totalizar(Recebimentos As IEnumerable(Of Financeiro_Formas_Recebimento_Pagamento_v2), Contas As IEnumerable(Of Financeiro_Contas)) As List(Of Linha_Tipo_Recebimento)
        Dim Valores As New Dictionary(Of String, Decimal) From {
            {"Dinheiro", Recebimentos.Sum(Function(R) R.Dinheiro_Valor - R.Troco)},
            {"Conta Caderno", Recebimentos.Sum(Function(R) R.Conta_Caderno_Valor)},
            {"Crédito", Recebimentos.Sum(Function(R) R.Credito_Valor)},
            {"Vale", Recebimentos.Sum(Function(R) R.Vale_Valor)},
            {"Conta Bancária", Recebimentos.Sum(Function(R) R.Conta_Bancaria_Valor)}}
        Dim Nomes = [Enum].GetValues(GetType(Tipos_Conta)).Cast(Of Tipos_Conta)().
            GroupBy(Function(T) CStr(Ex_Enumeradores.Ler_Codigo(T))).ToDictionary(Function(G) G.Key, Function(G) Ex_Enumeradores.Ler_Nome(G.First()))
        For Each Tipo In Contas.GroupBy(Function(C) If(C.Tipo, ""))
            Dim Nome = If(Nomes.ContainsKey(Tipo.Key), Nomes(Tipo.Key), Tipo.Key)
            Valores(Nome) = If(Valores.ContainsKey(Nome), Valores(Nome), 0D) + Tipo.Sum(Function(C) C.Valor_Total)
        Next
        Dim Total = Valores.Values.Sum()
        Return Valores.Where(Function(V) V.Value <> 0).OrderByDescending(Function(V) V.Value).
            Select(Function(V) New Linha_Tipo_Recebimento With {.Tipo = V.Key, .Valor = V.Value,
                                                                .Percentual = If(Total = 0, 0, Math.Round(V.Value * 100 / Total, 2))}).ToList()
    End Function

    ''' <summary>The settlements of the sales of the branch Filial (and of the cash register Caixa; 0: all) of the days from Inicio to Fim.</summary>
    Public Shared Function Recebimentos_Vendas(Contexto As S9DbContext, Filial As Integer, Caixa As Integer, Inicio As Date, Fim As Date) As List(Of Financeiro_Formas_Recebimento_Pagamento_v2)
        Dim Primeiro = Inicio.Date, Seguinte = Fim.Date.AddDays(1)
        Dim Saida = CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Saida))
        Dim Receber = Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Receber)
        Return (From R In Contexto.Set(Of Financeiro_Formas_Recebimento_Pagamento_v2)().AsNoTracking()
                Join M In Contexto.Set(Of Movimento)() On R.Ordem_Movimento Equals M.Ordem
                Where M.Entrada_Saida = Saida AndAlso Not M.Apagado AndAlso
                      R.Pagar_Receber = Receber AndAlso M.Ordem_Filial = Filial AndAlso (Caixa = 0 OrElse R.Ordem_Caixa = Caixa) AndAlso
                      R.Data >= Primeiro AndAlso R.Data < Seguinte
                Select R).ToList()
    End Function

    ''' <summary>
    ''' The accounts the settlements Ordens made (cheques, card slips, installments: tied to the settlement as their origin,
    ''' and still so once received later), not the credit a settlement leaves the customer (a payable).
    ''' </summary>
    Public Shared Function Contas_Recebimentos(Contexto As S9DbContext, Ordens As List(Of Integer)) As List(Of Financeiro_Contas)
        Dim Receber = Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Receber)
        Return Contexto.Set(Of Financeiro_Contas)().AsNoTracking().Where(Function(C) Ordens.Contains(C.Ordem_Formas_Recebimento_Pagamento_Origem) AndAlso C.Pagar_Receber = Receber).ToList()
    End Function

    ''' <summary>Validates the filters and reads what the sales received; Pesquisa_Concluida follows (with the error, if any).</summary>
    Public Sub Pesquisar_Vendas_Tipo()
        Validar()
        Dim Erro As Exception = Nothing
        Try
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Recebimentos = Recebimentos_Vendas(Contexto, Ordem(Detalhe_Filial), Ordem(Detalhe_Caixa), Data_Inicial.Value, Data_Final.Value)
                Dim Ordens = Recebimentos.Select(Function(R) R.Ordem).ToList()
                Dim Contas = Contas_Recebimentos(Contexto, Ordens)
                Linhas = Totalizar(Recebimentos, Contas)
            End Using
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs(Linhas.Count, Linhas, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>Opens the report of the forms of receipt read by Pesquisar_Vendas_Tipo.</summary>
    Public Sub Imprimir_Relatorio()
        Dim Layout As New Modelo_Relatorio("Vendas por Tipo de Recebimento")
        Layout.Coluna("Tipo", "Tipo de Recebimento").Coluna("Valor", "Valor", "N2", True).Coluna("Percentual", "%", "N2")
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Filtro("Caixa", Detalhe_Caixa.Valor_Detalhe)
        Layout.Cabecalho.Add(New Campo_Relatorio("Período") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class
