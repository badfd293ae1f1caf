Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' General summary of the sales of a period: for each day, the number of sales (exit movements
''' not deleted) of the branch (all branches when none is chosen) with their products, services,
''' discounts, surcharges and final values, and the totals of the period.
''' </summary>
Public Class Classe_Resumo_Geral_Relatorio
    Inherits Classe_Relatorio_Periodo


    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    ''' <summary>Both dates are required, the final one not before the first.</summary>
    Public Sub Valida_Preenchimento()
        If Not Data_Inicial.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Inicial")
        If Not Data_Final.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Final")
        If Data_Final.Value.Date < Data_Inicial.Value.Date Then
            Throw New Campo_Incorreto("Data Final", "A data final não pode ser anterior à data inicial.")
        End If
    End Sub

    ''' <summary>The sales of the period and branch, one row per day with sales, in date order.</summary>
    Public Shared Function Resumir(Vendas As IEnumerable(Of Movimento)) As List(Of Linha_Resumo_Geral)
        Return (From Venda In Vendas
                Group Venda By Dia = If(Venda.Data, Date.MinValue).Date Into Dia_Vendas = Group
                Order By Dia
                Select New Linha_Resumo_Geral With {
                    .Data = Dia,
                    .Quantidade = Dia_Vendas.Count(),
                    .Produtos = Dia_Vendas.Sum(Function(V) V.Preco_Total_Prod),
                    .Servicos = Dia_Vendas.Sum(Function(V) V.Preco_Total_Serv),
                    .Descontos = Dia_Vendas.Sum(Function(V) V.Desconto_Total_Prod + V.Desconto_Total_Serv + V.Desconto_Total_Geral),
                    .Acrescimos = Dia_Vendas.Sum(Function(V) V.Acrescimo_Total_Prod + V.Acrescimo_Total_Serv + V.Acrescimo_Total_Geral),
                    .Total = Dia_Vendas.Sum(Function(V) V.Preco_Final_Somado)}).ToList()
    End Function

    ''' <summary>Reads the sales of the filters, summed by day.</summary>
    Public Function Pesquisar_Resumo() As List(Of Linha_Resumo_Geral)
        Valida_Preenchimento()
        Dim Saida = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Saida))
        Dim Inicio = Data_Inicial.Value.Date
        Dim Fim = Data_Final.Value.Date.AddDays(1)
        Dim Filial = CInt(If(Detalhe_Filial.Valor_Salvar, 0))
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Vendas = Sem_Orcamentos(Contexto.Set(Of Movimento)().AsNoTracking()).
                Where(Function(M) M.Entrada_Saida = Saida AndAlso Not M.Apagado AndAlso
                                  M.Data >= Inicio AndAlso M.Data < Fim AndAlso (Filial = 0 OrElse M.Ordem_Filial = Filial)).ToList()
            Return Resumir(Vendas)
        End Using
    End Function

    Public Function Modelo() As Modelo_Relatorio
        Dim Layout As New Modelo_Relatorio("Resumo Geral de Vendas")
        Layout.Coluna("Data", "Data", "dd/MM/yyyy").Coluna("Quantidade", "Vendas", "N0", True).Coluna("Produtos", "Produtos", "N2", True).
            Coluna("Servicos", "Serviços", "N2", True).Coluna("Descontos", "Descontos", "N2", True).
            Coluna("Acrescimos", "Acréscimos", "N2", True).Coluna("Total", "Total", "N2", True)
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Filtro("Filial", If(Detalhe_Filial.Valor_Detalhe, "Todas"))
        Layout.Cabecalho.Add(New Campo_Relatorio("Período") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Return Layout
    End Function

    ''' <summary>Opens the summary of the sales of the filters.</summary>
    Public Sub Abrir_Relatorio()
        Relatorio.Abrir(Pesquisar_Resumo(), Modelo())
    End Sub

End Class
