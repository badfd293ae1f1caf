Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the exchanges: the items customers gave back (entries of the kind DEV, the returns an exchange writes
''' with its sale) between two dates in the branch chosen (required), of the customer chosen (all when none), under
''' each return with the totals. Pesquisar_Trocas validates, reads and prints them.
''' </summary>
Public Class Classe_Trocas_Relatorios
    Inherits Classe_Relatorio_Periodo

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Cliente As New Detalhes_Sub_Tabela(Of Cli_For)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    ''' <summary>The items read by the last search.</summary>
    Public Property Linhas As New List(Of Linha_Troca_Relatorio)

    Public Sub Validar()
        If Detalhe_Filial.Valor_Salvar Is Nothing OrElse CInt(Detalhe_Filial.Valor_Salvar) = 0 Then Throw New Campo_Obrigatorio_Branco("Filial", "O campo 'Filial' deve ser preenchido.")
        Validar_Periodo()
    End Sub

    ''' <summary>Validates the filters, reads the items given back and opens their report.</summary>
    Public Sub Pesquisar_Trocas()
        Validar()
        Dim Entrada = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Entrada))
        Dim Devolucao = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Entrada.Devolucao_de_Mercadoria_de_Cliente))
        Dim Filial = CInt(Detalhe_Filial.Valor_Salvar), Cliente = CInt(If(Detalhe_Cliente.Valor_Salvar, 0))
        Dim De = Data_Inicial.Value.Date, Ate = Data_Final.Value.Date.AddDays(1)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Linhas = (From M In Contexto.Set(Of View_Movimento_Pesquisa)().AsNoTracking()
                      Join I In Contexto.Set(Of View_Movimento_Prod_Serv)().AsNoTracking() On I.Ordem_Movimento Equals M.Ordem_Movimento
                      Where M.Entrada_Saida = Entrada AndAlso M.Tipo = Devolucao AndAlso Not M.Desefetivado AndAlso Not I.Linha_Excluida AndAlso
                            M.Ordem_Filial = Filial AndAlso (Cliente = 0 OrElse M.Ordem_Cli_For = Cliente) AndAlso M.Data >= De AndAlso M.Data < Ate
                      Order By M.Data, M.Sequencia, I.Numero_Linha
                      Select New Linha_Troca_Relatorio With {.Data = M.Data, .Sequencia = M.Sequencia, .Cliente = M.Codigo & " - " & M.Nome, .Codigo = I.Codigo,
                                                             .Produto = I.Nome, .Quantidade = I.Quantidade, .Valor = I.Preco_Total_Com_Desconto}).ToList()
        End Using
        Dim Layout As New Modelo_Relatorio("Trocas") With {.Campo_Grupo = "Sequencia+Cliente", .Titulo_Grupo = "Devolução: "}
        Layout.Coluna("Data", "Data", "dd/MM/yyyy").Coluna("Codigo", "Código").Coluna("Produto", "Produto").Coluna("Quantidade", "Quantidade", "N3", True).Coluna("Valor", "Valor", "N2", True)
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Cabecalho.Add(New Campo_Relatorio("Período") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Filtro("Cliente", Detalhe_Cliente.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class
