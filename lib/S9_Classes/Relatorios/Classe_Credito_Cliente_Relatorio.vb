Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the credits customers hold with the company (Tela_Relatorio Relatorio_Credito_Cliente_Faturado: the
''' accounts to pay that their credits made) or the company holds with suppliers (any other: the accounts to receive):
''' those of the branch and of the person chosen (all when none) given in the period, not cancelled, each with what was
''' used of it and what is left, a group per person.
''' </summary>
Public Class Classe_Credito_Cliente_Relatorio
    Inherits Classe_Relatorio_Periodo

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Cliente As New Detalhes_Sub_Tabela(Of Cli_For)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public Property Tela_Relatorio As Tela_De_Origem

    ''' <summary>The lines read by the last search.</summary>
    Public Property Linhas As New List(Of Linha_Credito_Cliente)


    ''' <summary>The kind of account the credits of the report made: to pay for customers' credits, to receive for suppliers'.</summary>
    Public Shared Function Tipo_Conta(Tela As Tela_De_Origem) As Pagar_Receber
        Return If(Tela = Tela_De_Origem.Relatorio_Credito_Cliente_Faturado, Pagar_Receber.Pagar, Pagar_Receber.Receber)
    End Function

    ''' <summary>
    ''' The lines of the credits given, by person and date, with what was used and what is left; a credit read once for each
    ''' of its movements is one line.
    ''' </summary>
    Public Shared Function Montar_Linhas(Creditos As IEnumerable(Of Tuple(Of Cli_For, Financeiro_Contas))) As List(Of Linha_Credito_Cliente)
        Return Creditos.GroupBy(Function(C) C.Item2.Ordem).Select(Function(G) G.First()).Select(Function(C) New Linha_Credito_Cliente With {.Codigo = C.Item1.Codigo, .Nome = C.Item1.Nome, .Data_Emissao = C.Item2.Data_Emissao,
                                                                          .Descricao = C.Item2.Descricao, .Valor = C.Item2.Valor_Total, .Utilizado = C.Item2.Valor_Pago,
                                                                          .Saldo = C.Item2.Valor_Total - C.Item2.Valor_Pago}).
                        OrderBy(Function(L) L.Nome).ThenBy(Function(L) L.Data_Emissao).ToList()
    End Function

    ''' <summary>Validates the period and reads the credits.</summary>
    Public Sub Pesquisar_Saldos_Credito()
        Validar_Periodo()
        Dim Filial = Chave_Filtro(Detalhe_Filial), Cliente = Chave_Filtro(Detalhe_Cliente)
        Dim Tipo = Classe_Financeiro_Contas_Filtros_v2.Codigo(Tipo_Conta(Tela_Relatorio))
        Dim Inicio = Data_Inicial.Value.Date, Ate = Data_Final.Value.Date.AddDays(1)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Lidos = (From V In Contexto.Set(Of View_Financeiro_Credito)().AsNoTracking()
                         Join C In Contexto.Set(Of Financeiro_Contas)() On V.Ordem_Financeiro_Contas Equals C.Ordem
                         Join P In Contexto.Set(Of Cli_For)() On V.Ordem_Cli_For Equals P.Ordem
                         Where (Filial = 0 OrElse V.Ordem_Filial = Filial) AndAlso (Cliente = 0 OrElse V.Ordem_Cli_For = Cliente) AndAlso
                               C.Pagar_Receber = Tipo AndAlso Not C.Data_Cancelamento.HasValue AndAlso C.Data_Emissao >= Inicio AndAlso C.Data_Emissao < Ate
                         Select P, C).ToList()
            Linhas = Montar_Linhas(Lidos.Select(Function(L) Tuple.Create(L.P, L.C)))
        End Using
    End Sub

    ''' <summary>Prints the credits read, a group per person with its totals.</summary>
    Public Sub Abrir_Relatorio_Saldos_Credito_Cliente_Empresa()
        Dim Clientes = Tela_Relatorio = Tela_De_Origem.Relatorio_Credito_Cliente_Faturado
        Dim Layout As New Modelo_Relatorio(If(Clientes, "Crédito de Clientes", "Crédito com Fornecedores")) With {.Campo_Grupo = "Codigo+Nome", .Titulo_Grupo = If(Clientes, "Cliente: ", "Fornecedor: ")}
        Layout.Coluna("Data_Emissao", "Data", "dd/MM/yyyy").Coluna("Descricao", "Descrição").Coluna("Valor", "Crédito", "N2", True).
            Coluna("Utilizado", "Utilizado", "N2", True).Coluna("Saldo", "Saldo", "N2", True)
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Cabecalho.Add(New Campo_Relatorio("Período") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Filtro(If(Clientes, "Cliente", "Fornecedor"), Detalhe_Cliente.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class
