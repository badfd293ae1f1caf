Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the products reserved: the items of the reservations of goods (exit movements of the kind Reserva whose
''' stock was neither effected nor undone) made between two dates in the branch chosen (all when none), of the products of
''' the maker and supplier chosen (all when none; a supplier code printed for the product's with Utilizar_Outro_Tipo_Codigo_Produto). Analitico lists
''' each item under its product; Sintetico gives one line per product with the quantity and value reserved.
''' Pesquisar_Produtos reads them and raises Pesquisa_Concluida; Monta_Query_Sub gives the lines Abrir_Relatorios prints.
''' </summary>
Public Class Classe_Produtos_Reservados_Relatorio
    Inherits Classe_Relatorio_Periodo

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fabricante As New Detalhes_Sub_Tabela(Of Fabricantes)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fornecedor As New Detalhes_Sub_Tabela(Of Cli_For)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    ''' <summary>Trocar: the supplier code Tipo_Codigo_Trocar (1 to 6) is printed for the product's own.</summary>
    Public Property Utilizar_Outro_Tipo_Codigo_Produto As Boolean
    Public Property Tipo_Codigo_Trocar As Integer = 1

    Public ReadOnly Property Lista_Tipos As Tipo_Relatorios_Contas() = {Tipo_Relatorios_Contas.Analitico, Tipo_Relatorios_Contas.Sintetico}
    Public Property Tipo_Relatorio As Tipo_Relatorios_Contas = Tipo_Relatorios_Contas.Analitico

    ''' <summary>The items reserved read by the last search.</summary>
    Public Property Itens As New List(Of Linha_Produto_Reservado)

    Public Sub Validar()
        Validar_Periodo()
    End Sub

    ''' <summary>Validates the period and reads the items reserved; Pesquisa_Concluida tells the end (or the error of the reading).</summary>
    Public Sub Pesquisar_Produtos()
        Validar()
        Dim Erro As Exception = Nothing
        Try
            Dim Reserva = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.Reserva))
            Dim Inicio = Data_Inicial.Value.Date, Fim = Data_Final.Value.Date.AddDays(1)
            Dim Filial = CInt(If(Detalhe_Filial.Valor_Salvar, 0))
            Dim Fabricante = CInt(If(Detalhe_Fabricante.Valor_Salvar, 0)), Fornecedor = CInt(If(Detalhe_Fornecedor.Valor_Salvar, 0))
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Produtos = Contexto.Set(Of Prod_Serv)(), Fornecedores = Contexto.Set(Of Prod_Serv_Fornecedores)()
                Itens = (From M In Contexto.Set(Of View_Movimento_Pesquisa)().AsNoTracking()
                         Join I In Contexto.Set(Of View_Movimento_Prod_Serv)().AsNoTracking() On I.Ordem_Movimento Equals M.Ordem_Movimento
                         Where M.Tipo = Reserva AndAlso Not M.Estoque_Efetivado AndAlso Not M.Desefetivado AndAlso Not I.Linha_Excluida AndAlso
                               M.Data >= Inicio AndAlso M.Data < Fim AndAlso (Filial = 0 OrElse M.Ordem_Filial = Filial) AndAlso
                               (Fabricante = 0 OrElse Produtos.Any(Function(P) P.Ordem = I.Ordem_Prod_Serv.Value AndAlso P.Ordem_Fabricante = Fabricante)) AndAlso
                               (Fornecedor = 0 OrElse Fornecedores.Any(Function(F) F.Ordem_Prod_Serv = I.Ordem_Prod_Serv.Value AndAlso F.Ordem_Cli_For = Fornecedor))
                         Order By I.Nome, M.Data, M.Sequencia
                         Select New Linha_Produto_Reservado With {.Data = M.Data, .Sequencia = M.Sequencia, .Cliente = M.Nome, .Codigo = I.Codigo,
                                                                  .Produto = I.Nome, .Quantidade = I.Quantidade, .Valor = I.Preco_Total_Com_Desconto}).ToList()
                Dim Codigo = Classe_Inventario_Relatorio.Trocador(Contexto.Set(Of Prod_Serv)().AsNoTracking(), Itens.Select(Function(L) L.Codigo), Utilizar_Outro_Tipo_Codigo_Produto, Tipo_Codigo_Trocar)
                For Each Linha In Itens
                    Linha.Codigo = Codigo(Linha.Codigo)
                Next
            End Using
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New Pesquisa_ConcluidaEventArgs(Itens.Count, Itens, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>The lines printed: the items read (Analitico) or one line per product adding them up (Sintetico).</summary>
    Public Function Monta_Query_Sub() As List(Of Linha_Produto_Reservado)
        If Tipo_Relatorio <> Tipo_Relatorios_Contas.Sintetico Then Return Itens
        Return (From I In Itens Group I By I.Codigo, I.Produto Into Grupo = Group
                Order By Produto
                Select New Linha_Produto_Reservado With {.Codigo = Codigo, .Produto = Produto, .Quantidade = Grupo.Sum(Function(X) X.Quantidade),
                                                         .Valor = Grupo.Sum(Function(X) X.Valor)}).ToList()
    End Function

    ''' <summary>Prints the lines of Monta_Query_Sub.</summary>
    Public Sub Abrir_Relatorios(Linhas As IEnumerable)
        Dim Sintetico = Tipo_Relatorio = Tipo_Relatorios_Contas.Sintetico
        Dim Layout As New Modelo_Relatorio("Produtos Reservados" & If(Sintetico, " (Sintético)", ""))
        If Sintetico Then
            Layout.Coluna("Codigo", "Código").Coluna("Produto", "Produto")
        Else
            Layout.Campo_Grupo = "Codigo+Produto"
            Layout.Titulo_Grupo = "Produto: "
            Layout.Coluna("Data", "Data", "dd/MM/yyyy").Coluna("Sequencia", "Reserva").Coluna("Cliente", "Cliente")
        End If
        Layout.Coluna("Quantidade", "Quantidade", "N3", True).Coluna("Valor", "Valor", "N2", True)
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Cabecalho.Add(New Campo_Relatorio("Período") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class
