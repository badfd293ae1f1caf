Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Statistics of the quotes (exits of the kind Orcamento) made between two dates, of the branch, seller and class of
''' customers chosen (all when none): each quote under its seller (Analitico) or one line per seller with the number
''' of quotes, their total and average value (Sintetico). Pesquisar reads them and raises Pesquisa_Concluida;
''' Abrir_Relatorio prints them.
''' </summary>
Public Class Classe_Estatistica_Orcamento_Relatorio
    Inherits Classe_Relatorio_Periodo

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Vendedor As New Detalhes_Sub_Tabela(Of Funcionarios)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Apelido", "Ordem")
    Public ReadOnly Property Detalhe_Classe_Cliente As New Detalhes_Sub_Tabela(Of Cli_For_Classes)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    Public ReadOnly Property Lista_Tipos As Tipo_Relatorios_Contas() = {Tipo_Relatorios_Contas.Analitico, Tipo_Relatorios_Contas.Sintetico}
    Public Property Tipo As Tipo_Relatorios_Contas = Tipo_Relatorios_Contas.Sintetico

    ''' <summary>The quotes read by the last search.</summary>
    Public Property Orcamentos As New List(Of Linha_Orcamento_Relatorio)

    ''' <summary>One line per seller of the quotes, by name: how many, their total and average value.</summary>
    Public Shared Function Por_Vendedor(Orcamentos As IEnumerable(Of Linha_Orcamento_Relatorio)) As List(Of Linha_Orcamento_Relatorio)
        Return (From O In Orcamentos Group O By O.Vendedor Into Do_Vendedor = Group
                Order By Vendedor
                Let Total = Do_Vendedor.Sum(Function(X) X.Valor)
                Select New Linha_Orcamento_Relatorio With {.Vendedor = Vendedor, .Quantidade = Do_Vendedor.Count(), .Valor = Total,
                                                           .Media = Math.Round(Total / Do_Vendedor.Count(), 2)}).ToList()
    End Function


    ''' <summary>Validates the period and reads the quotes; Pesquisa_Concluida tells the end (or the error of the reading).</summary>
    Public Sub Pesquisar()
        Validar_Periodo()
        Dim Erro As Exception = Nothing
        Try
            Dim Orcamento = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.Orcamento))
            Dim Inicio = Data_Inicial.Value.Date, Fim = Data_Final.Value.Date.AddDays(1)
            Dim Filial = Chave_Filtro(Detalhe_Filial), Vendedor = Chave_Filtro(Detalhe_Vendedor), Classe = Chave_Filtro(Detalhe_Classe_Cliente)
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Orcamentos = (From V In Contexto.Set(Of View_Movimento_Pesquisa)().AsNoTracking()
                              Join M In Contexto.Set(Of Movimento)().AsNoTracking() On V.Ordem_Movimento Equals M.Ordem
                              Join C In Contexto.Set(Of Cli_For)().AsNoTracking() On M.Ordem_Cli_For Equals C.Ordem
                              Group Join F In Contexto.Set(Of Funcionarios)().AsNoTracking() On M.Ordem_Vendedor1 Equals F.Ordem Into Vendedores = Group
                              From F In Vendedores.DefaultIfEmpty()
                              Where V.Tipo = Orcamento AndAlso Not M.Apagado AndAlso M.Data >= Inicio AndAlso M.Data < Fim AndAlso
                                    (Filial = 0 OrElse M.Ordem_Filial = Filial) AndAlso (Vendedor = 0 OrElse M.Ordem_Vendedor1 = Vendedor) AndAlso
                                    (Classe = 0 OrElse C.Ordem_Classe = Classe)
                              Order By M.Data, M.Sequencia
                              Select New Linha_Orcamento_Relatorio With {.Vendedor = If(F Is Nothing, "", F.Codigo & " - " & F.Apelido), .Data = M.Data,
                                                                         .Sequencia = M.Sequencia, .Cliente = C.Nome, .Quantidade = 1, .Valor = M.Preco_Final_Somado}).ToList()
            End Using
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New Pesquisa_ConcluidaEventArgs(Orcamentos.Count, Orcamentos, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>Prints the quotes read: each under its seller, or one line per seller.</summary>
    Public Sub Abrir_Relatorio()
        Dim Sintetico = Tipo = Tipo_Relatorios_Contas.Sintetico
        Dim Layout As New Modelo_Relatorio("Estatística de Orçamentos" & If(Sintetico, " (Sintético)", ""))
        If Sintetico Then
            Layout.Coluna("Vendedor", "Vendedor").Coluna("Quantidade", "Orçamentos", "N0", True).Coluna("Valor", "Total", "N2", True).Coluna("Media", "Média", "N2")
        Else
            Layout.Campo_Grupo = "Vendedor"
            Layout.Titulo_Grupo = "Vendedor: "
            Layout.Coluna("Data", "Data", "dd/MM/yyyy").Coluna("Sequencia", "Orçamento").Coluna("Cliente", "Cliente").
                Coluna("Quantidade", "Quantidade", "N0", True).Coluna("Valor", "Valor", "N2", True)
        End If
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Cabecalho.Add(New Campo_Relatorio("Período") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Filtro("Vendedor", Detalhe_Vendedor.Valor_Detalhe)
        Layout.Filtro("Classe de Clientes", Detalhe_Classe_Cliente.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(If(Sintetico, Por_Vendedor(Orcamentos), Orcamentos), Layout)
    End Sub

End Class
