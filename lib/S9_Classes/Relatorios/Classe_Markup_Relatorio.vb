Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' Markup report: the products of the filters chosen (Controlador_Classe_Markup_Relatorio_Filtros) with their value in
''' table 1 (the cost price in the current branch or a price table), their price in table 2 and the markup of the price
''' over the base, each in its colour range; the colours of the ranges are kept per branch and user
''' (Controlador_Classe_Markup_Relatorio_Cores_Configuracao). Gera_Lista_Final reads them (Lista), Abrir_Relatorio_Markup
''' prints them.
''' </summary>
Public Class Classe_Markup_Relatorio

    Public ReadOnly Property Controlador_Classe_Markup_Relatorio_Filtros As New Classe_Markup_Relatorio_Filtros

    Private _Cores As Classe_Markup_Relatorio_Cores_Configuracao
    ''' <summary>The colours of the ranges (read on first use).</summary>
    Public ReadOnly Property Controlador_Classe_Markup_Relatorio_Cores_Configuracao As Classe_Markup_Relatorio_Cores_Configuracao
        Get
            If _Cores Is Nothing Then _Cores = New Classe_Markup_Relatorio_Cores_Configuracao
            Return _Cores
        End Get
    End Property

    ''' <summary>The products read by the last search.</summary>
    Public Property Lista As New List(Of Linha_Markup_Relatorio)

    ''' <summary>Checks the choices and reads the products (Lista); some product must be found.</summary>
    Public Sub Gera_Lista_Final()
        Controlador_Classe_Markup_Relatorio_Filtros.Validar()
        Dim Filial = If(Ambiente.Filial_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Filial_Atual.Instancia.Ordem))
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Lista = Consultar(Contexto.Set(Of Prod_Serv)().AsNoTracking(), Contexto.Set(Of Prod_Serv_Filial)().Where(Function(F) F.Ordem_Filial = Filial),
                              Contexto.Set(Of Prod_Serv_Precos)(), Contexto.Set(Of Prod_Serv_Fornecedores)())
            Dim Filtros = Controlador_Classe_Markup_Relatorio_Filtros
            Dim Codigo = Classe_Inventario_Relatorio.Trocador(Contexto.Set(Of Prod_Serv)().AsNoTracking(), Lista.Select(Function(L) L.Codigo), Filtros.Utilizar_Outro_Tipo_Codigo_Produto, Filtros.Tipo_Codigo_Trocar)
            For Each Linha In Lista
                Linha.Codigo = Codigo(Linha.Codigo)
            Next
        End Using
        If Lista.Count = 0 Then Throw New Lista_Esta_Vazia("Markup", "Nenhum produto foi encontrado com os filtros escolhidos.")
    End Sub

    ''' <summary>
    ''' The products of the filters among Produtos with their value in each table (a price they lack counts 0; Custos: the
    ''' costs of the branch), the markup of table 2 over table 1 ((Preco2 - Preco1) / Preco1, in per cent, none when table 1
    ''' is 0) and its range, in the order chosen.
    ''' </summary>
    Public Function Consultar(Produtos As IQueryable(Of Prod_Serv), Custos As IQueryable(Of Prod_Serv_Filial), Precos As IQueryable(Of Prod_Serv_Precos),
                              Fornecedores As IQueryable(Of Prod_Serv_Fornecedores)) As List(Of Linha_Markup_Relatorio)
        Dim F = Controlador_Classe_Markup_Relatorio_Filtros
        Dim Consulta = Classe_Base_Filtro_Prod_Serv(Of Prod_Serv).Produtos_Da_Classificacao(Produtos, {Chave_Filtro(F.Detalhe_Classe), Chave_Filtro(F.Detalhe_SubClasse),
                            Chave_Filtro(F.Detalhe_Grupos), Chave_Filtro(F.Detalhe_Familia), 0, Chave_Filtro(F.Detalhe_Pesquisa_1), Chave_Filtro(F.Detalhe_Pesquisa_2),
                            Chave_Filtro(F.Detalhe_Pesquisa_3)}, 0)
        Dim Servico = CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Servico))
        If Not F.Servicos Then Consulta = Consulta.Where(Function(P) P.Tipo <> Servico)
        If Not F.Inativos Then Consulta = Consulta.Where(Function(P) Not P.Inativo)
        Dim Fornecedor = Chave_Filtro(F.Detalhe_Fornecedor)
        If Fornecedor <> 0 Then
            Dim Do_Fornecedor = Fornecedores.Where(Function(X) X.Ordem_Cli_For = Fornecedor).Select(Function(X) X.Ordem_Prod_Serv)
            Consulta = Consulta.Where(Function(P) Do_Fornecedor.Contains(P.Ordem))
        End If
        If F.Data_Cadastro_Inicial.HasValue Then
            Dim Inicio = F.Data_Cadastro_Inicial.Value.Date
            Consulta = Consulta.Where(Function(P) P.Data_Cadastro >= Inicio)
        End If
        If F.Data_Cadastro_Final.HasValue Then
            Dim Depois_Fim = F.Data_Cadastro_Final.Value.Date.AddDays(1)
            Consulta = Consulta.Where(Function(P) P.Data_Cadastro < Depois_Fim)
        End If
        Dim Tabela1 = F.Tabela1, Tabela2 = F.Tabela2, Custo = Classe_Markup_Relatorio_Filtros.Tabela_Custo
        Dim Lidos = Consulta.Select(Function(P) New With {P.Codigo, P.Codigo_Ordenacao, P.Nome,
                        .Custo = Custos.Where(Function(C) C.Ordem_Prod_Serv = P.Ordem).Select(Function(C) CType(C.Preco_Custo, Decimal?)).FirstOrDefault(),
                        .Preco1 = Precos.Where(Function(T) T.Ordem_Prod_Serv = P.Ordem AndAlso T.Ordem_Tabela_Preco = Tabela1).Select(Function(T) CType(T.Preco, Decimal?)).FirstOrDefault(),
                        .Preco2 = Precos.Where(Function(T) T.Ordem_Prod_Serv = P.Ordem AndAlso T.Ordem_Tabela_Preco = Tabela2).Select(Function(T) CType(T.Preco, Decimal?)).FirstOrDefault()}).ToList()
        Dim Linhas = Lidos.Select(Function(L)
                                      Dim Linha As New Linha_Markup_Relatorio With {.Codigo = L.Codigo, .Nome = L.Nome,
                                          .Preco1 = If(If(Tabela1 = Custo, L.Custo, L.Preco1), 0D), .Preco2 = If(L.Preco2, 0D)}
                                      If Linha.Preco1 <> 0 Then Linha.Markup = Math.Round((Linha.Preco2 - Linha.Preco1) / Linha.Preco1 * 100, 2)
                                      Linha.Faixa = F.Faixa(Linha.Markup)
                                      Return New With {L.Codigo_Ordenacao, Linha}
                                  End Function)
        Select Case F.Ordem
            Case Classe_Markup_Relatorio_Filtros.Ordem_Nome : Linhas = Linhas.OrderBy(Function(X) X.Linha.Nome)
            Case Classe_Markup_Relatorio_Filtros.Ordem_Markup : Linhas = Linhas.OrderBy(Function(X) X.Linha.Markup).ThenBy(Function(X) X.Linha.Nome)
            Case Else : Linhas = Linhas.OrderBy(Function(X) X.Codigo_Ordenacao).ThenBy(Function(X) X.Linha.Codigo)
        End Select
        Return Linhas.Select(Function(X) X.Linha).ToList()
    End Function

    ''' <summary>
    ''' Prints the products read, the columns of the tables titled with their names (Tabela1, Tabela2); with Cores each
    ''' line is printed on the colour of its range.
    ''' </summary>
    Public Sub Abrir_Relatorio_Markup(Tabela1 As String, Tabela2 As String, Cores As Boolean)
        Dim F = Controlador_Classe_Markup_Relatorio_Filtros
        For Each Linha In Lista
            Linha.Cor = If(Cores, Controlador_Classe_Markup_Relatorio_Cores_Configuracao.Cor_Da_Faixa(Linha.Faixa), Nothing)
        Next
        Dim Modelo As New Modelo_Relatorio("Markup")
        Modelo.Coluna("Codigo", "Código").Coluna("Nome", "Produto").Coluna("Preco1", Tabela1, "N2").Coluna("Preco2", Tabela2, "N2").Coluna("Markup", "Markup %", "N2")
        If Cores Then Modelo.Campo_Cor = "Cor"
        Modelo.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Modelo.Filtro("Fornecedor", F.Detalhe_Fornecedor.Valor_Detalhe)
        Modelo.Filtro("Classe", F.Detalhe_Classe.Valor_Detalhe)
        Modelo.Filtro("Subclasse", F.Detalhe_SubClasse.Valor_Detalhe)
        Modelo.Filtro("Grupo", F.Detalhe_Grupos.Valor_Detalhe)
        Modelo.Filtro("Família", F.Detalhe_Familia.Valor_Detalhe)
        Modelo.Filtro(F.Pesquisa1, F.Detalhe_Pesquisa_1.Valor_Detalhe)
        Modelo.Filtro(F.Pesquisa2, F.Detalhe_Pesquisa_2.Valor_Detalhe)
        Modelo.Filtro(F.Pesquisa3, F.Detalhe_Pesquisa_3.Valor_Detalhe)
        Modelo.Filtro("Cadastro a partir de", F.Data_Cadastro_Inicial, "dd/MM/yyyy")
        Modelo.Filtro("Cadastro até", F.Data_Cadastro_Final, "dd/MM/yyyy")
        Relatorio.Aplica_Imagem(Modelo.Imagem, Modelo.Imagem.Location, Modelo.Imagem.Size)
        Relatorio.Abrir(Lista, Modelo)
    End Sub

End Class
