Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the credit balances: for each customer or supplier with credit entries
''' (View_Financeiro_Credito) in the branch chosen (all when none), what is still open of the
''' accounts those credits made (their value less what was used), the largest first.
''' Tela_Relatorio: the screen the report was opened for (its title names it).
''' </summary>
Public Class Classe_Saldos_Creditos_Relatorio
    Inherits JaltaRio_Classe_Dados.BindableBase

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public Property Tela_Relatorio As Tela_De_Origem

    ''' <summary>The balances by the larger first, by name or by code.</summary>
    Public ReadOnly Property Lista_Ordem As String() = {"Saldo", "Nome", "Código"}
    Public Property Ordem As String = "Saldo"

    ''' <summary>The balances read by the last report.</summary>
    Public Property Linhas As New List(Of Linha_Saldo_Credito)

    ''' <summary>
    ''' The open balance of each customer/supplier from its credit accounts (value less paid, each account once however
    ''' many credit entries name it), those with nothing left out, the largest first (else by Ordenar_Por: name or code).
    ''' </summary>
    Public Shared Function Saldos(Creditos As IEnumerable(Of Tuple(Of Cli_For, Financeiro_Contas)), Optional Ordenar_Por As String = "Saldo") As List(Of Linha_Saldo_Credito)
        Dim Linhas = (From C In Creditos.GroupBy(Function(X) X.Item2.Ordem).Select(Function(G) G.First())
                Group C By C.Item1.Ordem Into Do_Cli_For = Group
                Let Pessoa = Do_Cli_For.First().Item1
                Select New Linha_Saldo_Credito With {.Codigo = Pessoa.Codigo, .Nome = Pessoa.Nome, .Creditos = Do_Cli_For.Count(),
                                                     .Saldo = Do_Cli_For.Sum(Function(X) X.Item2.Valor_Total - X.Item2.Valor_Pago)}).
               Where(Function(L) L.Saldo > 0)
        If Ordenar_Por = "Nome" Then Return Linhas.OrderBy(Function(L) L.Nome).ToList()
        If Ordenar_Por = "Código" Then Return Linhas.OrderBy(Function(L) L.Codigo).ToList()
        Return Linhas.OrderByDescending(Function(L) L.Saldo).ThenBy(Function(L) L.Nome).ToList()
    End Function

    ''' <summary>Reads the open credits of the branch and opens their report.</summary>
    Public Sub Abrir_Relatorio_Saldos_Credito()
        Dim Filial = If(Detalhe_Filial.Valor_Salvar Is Nothing OrElse Not IsNumeric(Detalhe_Filial.Valor_Salvar), 0, CInt(Detalhe_Filial.Valor_Salvar))
        Dim Aberto = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Lidos = (From V In Contexto.Set(Of View_Financeiro_Credito)().AsNoTracking()
                         Join C In Contexto.Set(Of Financeiro_Contas)() On V.Ordem_Financeiro_Contas Equals C.Ordem
                         Join P In Contexto.Set(Of Cli_For)() On V.Ordem_Cli_For Equals P.Ordem
                         Where (Filial = 0 OrElse V.Ordem_Filial = Filial) AndAlso C.Situacao = Aberto
                         Select P, C).ToList()
            Linhas = Saldos(Lidos.Select(Function(L) Tuple.Create(L.P, L.C)), Ordem)
        End Using
        Dim Layout As New Modelo_Relatorio("Saldos de Crédito")
        Layout.Coluna("Codigo", "Código").Coluna("Nome", "Nome").Coluna("Creditos", "Créditos", "N0").Coluna("Saldo", "Saldo", "N2", True)
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class
