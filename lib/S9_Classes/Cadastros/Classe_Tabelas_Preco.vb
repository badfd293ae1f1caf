Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' Controller of the price tables (table Tabelas_Preco): the table a sale or the price table register
''' reads (Acha1 by Ordem: its name and the greatest discounts it allows on products and services),
''' and the searches of the price table search screen.
''' </summary>
Public Class Classe_Tabelas_Preco
    Inherits S9Classe_Dados(Of Tabelas_Preco)
    Implements IClasse_Dados_Busca_Simples

    Private _Texto_Pesquisa As String = ""

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>Searches the tables whose name holds the text, or whose number it is.</summary>
    Public Overloads Sub Pesquisar(Texto As String) Implements IClasse_Dados_Busca_Simples.Pesquisar
        _Texto_Pesquisa = If(Texto, "").Trim()
        MyBase.Pesquisar()
    End Sub

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Return Filtrar(Contexto_Pesquisa.Set(Of Tabelas_Preco)(), _Texto_Pesquisa)
    End Function

    ''' <summary>The tables of Consulta whose name holds Texto or whose Ordem is Texto (all when blank), by name.</summary>
    Public Shared Function Filtrar(Consulta As IQueryable(Of Tabelas_Preco), Texto As String) As IQueryable(Of Tabelas_Preco)
        Texto = If(Texto, "").Trim()
        If Texto <> "" Then
            Dim Numero As Integer
            If Integer.TryParse(Texto, Numero) Then
                Consulta = Consulta.Where(Function(T) T.Ordem = Numero OrElse T.Nome.Contains(Texto))
            Else
                Consulta = Consulta.Where(Function(T) T.Nome.Contains(Texto))
            End If
        End If
        Return Consulta.OrderBy(Function(T) T.Nome).ThenBy(Function(T) T.Ordem)
    End Function

#Region "Plano de pagamento"
    ''' <summary>The payment plan of the current table (its installments).</summary>
    Public ReadOnly Property Controlador_Configura_Tabela_Divisao As New Classe_Configuracoes_Tabelas_Divisao

    ''' <summary>How many installments the current table had when read (the screen compares the plan with it).</summary>
    Public ReadOnly Property Quantidade_Parcelas As Integer

    ''' <summary>Starts a new table with an empty payment plan.</summary>
    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Controlador_Configura_Tabela_Divisao.Pesquisar(0)
        _Quantidade_Parcelas = 0
    End Sub

    ''' <summary>Reads a table with its payment plan.</summary>
    Public Overrides Function Acha1(Condicao As Linq.Expressions.Expression(Of Func(Of Tabelas_Preco, Boolean)), Optional Incluir As String() = Nothing, Optional Novo_Contexto As Boolean = False) As Boolean
        Dim Achou = MyBase.Acha1(Condicao, Incluir, Novo_Contexto)
        Controlador_Configura_Tabela_Divisao.Pesquisar(If(Achou, Linha.Ordem, 0))
        _Quantidade_Parcelas = Controlador_Configura_Tabela_Divisao.Lista.Count
        Return Achou
    End Function

    ''' <summary>
    ''' Writes the table and then its payment plan; a table without a name is refused (Campo_Obrigatorio_Branco "Nome").
    ''' </summary>
    Public Overrides Sub Gravar_Linha()
        If Linha IsNot Nothing AndAlso String.IsNullOrWhiteSpace(Linha.Nome) Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Nome")
        MyBase.Gravar_Linha()
        Controlador_Configura_Tabela_Divisao.Gravar_Lista(Linha.Ordem)
        _Quantidade_Parcelas = Controlador_Configura_Tabela_Divisao.Lista.Count
    End Sub
#End Region

End Class
