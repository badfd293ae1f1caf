Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Daily summary of the open accounts to receive and to pay falling due between two dates, of the branch chosen (all
''' when none): for each day with some, what is to receive, to pay, the day's balance and the balance so far.
''' Pesquisar_Resumo_Diario_Contas_Pagar_Receber reads them and raises Pesquisa_Concluida; Abrir_Relatorio prints them.
''' </summary>
Public Class Classe_Resumo_Contas_Pagar_Receber_Relatorio
    Inherits Classe_Relatorio_Periodo

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    ''' <summary>The days read by the last search.</summary>
    Public Property Linhas As New List(Of Linha_Resumo_Contas_Pagar_Receber)

    ''' <summary>The days of the accounts (to receive when Pagar_Receber is Codigo_Receber, else to pay), in date order, with the balances.</summary>
    Public Shared Function Resumir(Contas As IEnumerable(Of Financeiro_Contas), Codigo_Receber As String) As List(Of Linha_Resumo_Contas_Pagar_Receber)
        Dim Acumulado As Decimal = 0D
        Dim Dias As New List(Of Linha_Resumo_Contas_Pagar_Receber)
        For Each Dia In Contas.Where(Function(C) C.Data_Vencimento.HasValue).GroupBy(Function(C) C.Data_Vencimento.Value.Date).OrderBy(Function(G) G.Key)
            Dim Linha As New Linha_Resumo_Contas_Pagar_Receber With {
                .Data = Dia.Key,
                .Receber = Dia.Where(Function(C) C.Pagar_Receber = Codigo_Receber).Sum(Function(C) C.Valor_Total - C.Valor_Pago),
                .Pagar = Dia.Where(Function(C) C.Pagar_Receber <> Codigo_Receber).Sum(Function(C) C.Valor_Total - C.Valor_Pago)}
            Linha.Saldo_Dia = Linha.Receber - Linha.Pagar
            Acumulado += Linha.Saldo_Dia
            Linha.Saldo_Acumulado = Acumulado
            Dias.Add(Linha)
        Next
        Return Dias
    End Function

    ''' <summary>Validates the period and reads the days; Pesquisa_Concluida tells the end (or the error of the reading).</summary>
    Public Sub Pesquisar_Resumo_Diario_Contas_Pagar_Receber()
        Validar_Periodo()
        Dim Erro As Exception = Nothing
        Try
            Dim Aberto = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
            Dim Receber = Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Receber)
            Dim Pagar = Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Pagar)
            Dim Filial = CInt(If(Detalhe_Filial.Valor_Salvar, 0))
            Dim De = Data_Inicial.Value.Date, Ate = Data_Final.Value.Date.AddDays(1)
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Linhas = Resumir(Contexto.Set(Of Financeiro_Contas)().AsNoTracking().
                                 Where(Function(C) C.Situacao = Aberto AndAlso (C.Pagar_Receber = Receber OrElse C.Pagar_Receber = Pagar) AndAlso
                                                   C.Data_Vencimento >= De AndAlso C.Data_Vencimento < Ate AndAlso (Filial = 0 OrElse C.Ordem_Filial = Filial)).ToList(),
                                 Receber)
            End Using
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New Pesquisa_ConcluidaEventArgs(Linhas.Count, Linhas, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>Prints the days read.</summary>
    Public Sub Abrir_Relatorio()
        Dim Layout As New Modelo_Relatorio("Resumo Diário de Contas a Pagar e Receber")
        Layout.Coluna("Data", "Vencimento", "dd/MM/yyyy").Coluna("Receber", "A Receber", "N2", True).Coluna("Pagar", "A Pagar", "N2", True).
            Coluna("Saldo_Dia", "Saldo do Dia", "N2", True).Coluna("Saldo_Acumulado", "Saldo Acumulado", "N2")
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Cabecalho.Add(New Campo_Relatorio("Período") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class
