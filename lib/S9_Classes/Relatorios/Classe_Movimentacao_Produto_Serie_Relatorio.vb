Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the movements of the serial numbers of a product (the one serial number typed in
''' Serie, or all) in a period and branch (all when none): each entry and exit with its customer or
''' supplier, by serial number and date.
''' </summary>
Public Class Classe_Movimentacao_Produto_Serie_Relatorio
    Inherits Classe_Relatorio_Periodo

    Private _Serie As String = ""

    Public Event Terminou_Pesquisa()

    Public ReadOnly Property Detalhe_Produto As New Detalhes_Sub_Tabela(Of Prod_Serv)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    Public Property Serie As String
        Get
            Return _Serie
        End Get
        Set(value As String)
            SetProperty(_Serie, value)
        End Set
    End Property

    ''' <summary>The movements read by the last search.</summary>
    Public Property Linhas As New List(Of Linha_Movimentacao_Serie)

    Private Shared Function Ordem(Detalhe As Detalhes_Sub_Tabela) As Integer
        Return If(Detalhe.Valor_Salvar Is Nothing OrElse Not IsNumeric(Detalhe.Valor_Salvar), 0, CInt(Detalhe.Valor_Salvar))
    End Function

    ''' <summary>Product and dates required, the final date not before the first.</summary>
    Public Sub Validar()
        If Ordem(Detalhe_Produto) = 0 Then Throw New Campo_Obrigatorio_Branco("Produto", "O campo 'Produto' deve ser preenchido.")
        Validar_Periodo()
    End Sub

    ''' <summary>Validates the filters and reads the movements of the serial numbers; Terminou_Pesquisa follows.</summary>
    Public Sub Pesquisar_Vendas()
        Validar()
        Dim Produto = Ordem(Detalhe_Produto), Filial = Ordem(Detalhe_Filial)
        Dim Da_Serie = If(Serie, "").Trim()
        Dim Inicio = Data_Inicial.Value.Date, Fim = Data_Final.Value.Date.AddDays(1)
        Dim Entrada = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Entrada))
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Lidas = (From S In Contexto.Set(Of View_Movimento_Prod_Serv_Serie)().AsNoTracking()
                         Join M In Contexto.Set(Of Movimento)() On S.Ordem_Movimento Equals M.Ordem
                         Group Join C In Contexto.Set(Of Cli_For)() On M.Ordem_Cli_For Equals C.Ordem Into Pessoas = Group
                         From C In Pessoas.DefaultIfEmpty()
                         Where S.Ordem_Prod_Serv = Produto AndAlso (Da_Serie = "" OrElse S.Serie = Da_Serie) AndAlso (Filial = 0 OrElse M.Ordem_Filial = Filial) AndAlso
                               Not M.Apagado AndAlso M.Data >= Inicio AndAlso M.Data < Fim
                         Select New With {S.Serie, M.Data, M.Entrada_Saida, M.Sequencia, .Nome = If(C Is Nothing, "", C.Nome)}).ToList()
            Linhas = Lidas.Select(Function(L) New Linha_Movimentacao_Serie With {.Serie = L.Serie, .Data = L.Data, .Sequencia = L.Sequencia, .Cli_For = L.Nome,
                                                                                .Tipo = If(L.Entrada_Saida = Entrada, "Entrada", "Saída")}).
                OrderBy(Function(L) L.Serie).ThenBy(Function(L) L.Data).ToList()
        End Using
        RaiseEvent Terminou_Pesquisa()
    End Sub

    ''' <summary>Opens the report of the movements read, a group per serial number.</summary>
    Public Sub Abrir_Relatorio()
        Dim Layout As New Modelo_Relatorio("Movimentação de Produto por Série") With {.Campo_Grupo = "Serie", .Titulo_Grupo = "Série: "}
        Layout.Coluna("Data", "Data", "dd/MM/yyyy").Coluna("Tipo", "Tipo").Coluna("Sequencia", "Movimento").Coluna("Cli_For", "Cliente/Fornecedor")
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Filtro("Produto", Detalhe_Produto.Valor_Detalhe)
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Cabecalho.Add(New Campo_Relatorio("Período") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class
