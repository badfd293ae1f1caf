Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the sales of a period given with discount (on the items or on the whole sale), of the
''' branch and the seller chosen (all when not chosen): the value before the discounts, the
''' discount with its share and the final value, listed or grouped by seller.
''' </summary>
Public Class Classe_Vendas_Desconto_Relatorio
    Inherits Classe_Relatorio_Periodo


    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Vendedor As New Detalhes_Sub_Tabela(Of Funcionarios)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Apelido", "Ordem")

    ''' <summary>The sales read by Pesquisar_Vendas_Desconto.</summary>
    Public Property Linhas As New List(Of Linha_Venda_Desconto)

    ''' <summary>The sales with some discount, in date order; Vendedores names the sellers by key.</summary>
    Public Shared Function Com_Desconto(Vendas As IEnumerable(Of Movimento), Vendedores As IDictionary(Of Integer, String)) As List(Of Linha_Venda_Desconto)
        Return (From Venda In Vendas
                Let Desconto = Venda.Desconto_Valor_Somado + Venda.Desconto_Total_Prod + Venda.Desconto_Total_Serv + Venda.Desconto_Total_Geral
                Where Desconto > 0
                Order By Venda.Data, Venda.Sequencia
                Select New Linha_Venda_Desconto With {
                    .Data = Venda.Data, .Sequencia = Venda.Sequencia,
                    .Vendedor = If(Vendedores.ContainsKey(Venda.Ordem_Vendedor1), Vendedores(Venda.Ordem_Vendedor1), ""),
                    .Valor_Bruto = Venda.Preco_Total_Sem_Desconto_Somado, .Desconto = Desconto,
                    .Percentual = If(Venda.Preco_Total_Sem_Desconto_Somado = 0, 0, Math.Round(Desconto * 100 / Venda.Preco_Total_Sem_Desconto_Somado, 2)),
                    .Total = Venda.Preco_Final_Somado}).ToList()
    End Function

    ''' <summary>Reads the sales with discount of the filters (Linhas).</summary>
    Public Sub Pesquisar_Vendas_Desconto()
        If Not Data_Inicial.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Inicial")
        If Not Data_Final.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Final")
        If Data_Final.Value.Date < Data_Inicial.Value.Date Then Throw New Campo_Incorreto("Data Final", "A data final não pode ser anterior à data inicial.")
        Dim Saida = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Saida))
        Dim Inicio = Data_Inicial.Value.Date
        Dim Fim = Data_Final.Value.Date.AddDays(1)
        Dim Filial = CInt(If(Detalhe_Filial.Valor_Salvar, 0)), Vendedor = CInt(If(Detalhe_Vendedor.Valor_Salvar, 0))
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Vendas = Sem_Orcamentos(Contexto.Set(Of Movimento)().AsNoTracking()).
                Where(Function(M) M.Entrada_Saida = Saida AndAlso Not M.Apagado AndAlso M.Data >= Inicio AndAlso M.Data < Fim AndAlso
                                  (Filial = 0 OrElse M.Ordem_Filial = Filial) AndAlso (Vendedor = 0 OrElse M.Ordem_Vendedor1 = Vendedor)).ToList()
            Dim Ordens = Vendas.Select(Function(V) V.Ordem_Vendedor1).Distinct().ToList()
            Dim Vendedores = Contexto.Set(Of Funcionarios)().AsNoTracking().Where(Function(F) Ordens.Contains(F.Ordem)).
                ToDictionary(Function(F) F.Ordem, Function(F) F.Codigo & " - " & F.Apelido)
            Linhas = Com_Desconto(Vendas, Vendedores)
        End Using
    End Sub

    Private Function Modelo(Por_Vendedor As Boolean) As Modelo_Relatorio
        Dim Layout As New Modelo_Relatorio("Vendas com Desconto" & If(Por_Vendedor, " por Vendedor", ""))
        If Por_Vendedor Then
            Layout.Campo_Grupo = "Vendedor"
            Layout.Titulo_Grupo = "Vendedor: "
        End If
        Layout.Coluna("Data", "Data", "dd/MM/yyyy").Coluna("Sequencia", "Venda")
        If Not Por_Vendedor Then Layout.Coluna("Vendedor", "Vendedor")
        Layout.Coluna("Valor_Bruto", "Valor Bruto", "N2", True).Coluna("Desconto", "Desconto", "N2", True).
            Coluna("Percentual", "% Desc.", "N2").Coluna("Total", "Total", "N2", True)
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Cabecalho.Add(New Campo_Relatorio("Período") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Filtro("Vendedor", Detalhe_Vendedor.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Return Layout
    End Function

    ''' <summary>Opens the list of the sales read by Pesquisar_Vendas_Desconto.</summary>
    Public Sub Abrir_Relatorio()
        Relatorio.Abrir(Linhas, Modelo(False))
    End Sub

    ''' <summary>
    ''' Reads and delivers the list of the sales with discount: printed straight to the printer
    ''' (Impresso) or shown in the preview, from which it is printed or saved by a printer of files.
    ''' </summary>
    Public Sub Imprimir_Relatorio(Tipo As Relatorios.Enum_Tipo_Impressao)
        Pesquisar_Vendas_Desconto()
        Relatorio.Abrir(Linhas, Modelo(False), Tipo = Relatorios.Enum_Tipo_Impressao.Impresso)
    End Sub

    ''' <summary>Reads the sales with discount and opens them grouped by seller, with a subtotal each.</summary>
    Public Sub Imprimir_Relatorio_Vendedor()
        Pesquisar_Vendas_Desconto()
        Relatorio.Abrir(Linhas.OrderBy(Function(L) L.Vendedor).ToList(), Modelo(True))
    End Sub

End Class
