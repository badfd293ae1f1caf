Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The choices of the markup report: the two tables compared (Tabela1 the base, the cost price of the current branch
''' or a price table; Tabela2 the price table), the products' supplier, class, subclass, group, family and free searches
''' (none: any), their registration period, whether services and inactive products are listed, the order, and the
''' colour ranges (chk_Cores: lines coloured by markup; Valor1 to Valor4 the upper limits of the first four ranges).
''' </summary>
Public Class Classe_Markup_Relatorio_Filtros

    Public Const Tabela_Custo As Integer = -1
    Public Const Ordem_Codigo As String = "Código"
    Public Const Ordem_Nome As String = "Nome"
    Public Const Ordem_Markup As String = "Markup"

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Detalhe_Fornecedor As New Detalhes_Sub_Tabela(Of Cli_For)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Classe As New Detalhes_Sub_Tabela(Of Classes)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_SubClasse As New Detalhes_Sub_Tabela(Of Subclasses)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Grupos As New Detalhes_Sub_Tabela(Of Grupos)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Familia As New Detalhes_Sub_Tabela(Of Familias)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa_1 As New Detalhes_Sub_Tabela(Of Pesquisa1)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa_2 As New Detalhes_Sub_Tabela(Of Pesquisa2)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa_3 As New Detalhes_Sub_Tabela(Of Pesquisa3)(Conexao, "Codigo", "Nome", "Ordem")

    ''' <summary>The names the settings give the three product searches.</summary>
    Public ReadOnly Property Pesquisa1 As String = Ambiente.Configuracao_Produto.PESQUISA_1
    Public ReadOnly Property Pesquisa2 As String = Ambiente.Configuracao_Produto.PESQUISA_2
    Public ReadOnly Property Pesquisa3 As String = Ambiente.Configuracao_Produto.PESQUISA_3

    Private _Lista_Tabelas As List(Of Item_Lista)
    ''' <summary>The tables to choose from: the cost price (Tabela_Custo), then the price tables (read on first use).</summary>
    Public ReadOnly Property Lista_Tabelas As List(Of Item_Lista)
        Get
            If _Lista_Tabelas Is Nothing Then
                _Lista_Tabelas = New List(Of Item_Lista) From {New Item_Lista(Tabela_Custo, "Preço de Custo")}
                Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                    _Lista_Tabelas.AddRange(Contexto.Set(Of Tabelas_Preco)().AsNoTracking().OrderBy(Function(T) T.Ordem).ToList().
                                            Select(Function(T) New Item_Lista(T.Ordem, T.Nome)))
                End Using
            End If
            Return _Lista_Tabelas
        End Get
    End Property

    Public Property Tabela1 As Integer
    Public Property Tabela2 As Integer

    Public ReadOnly Property Lista_Ordem As String() = {Ordem_Codigo, Ordem_Nome, Ordem_Markup}
    Public Property Ordem As String = Ordem_Codigo

    Public Property Data_Cadastro_Inicial As Date?
    Public Property Data_Cadastro_Final As Date?
    Public Property Servicos As Boolean
    Public Property Inativos As Boolean
    ''' <summary>Troca de código: the supplier code Tipo_Codigo_Trocar (1 to 6) is printed for the product's own.</summary>
    Public Property Utilizar_Outro_Tipo_Codigo_Produto As Boolean
    Public Property Tipo_Codigo_Trocar As Integer = 1

    Public Property chk_Cores As Boolean
    Public Property Valor1 As Decimal
    Public Property Valor2 As Decimal
    Public Property Valor3 As Decimal
    Public Property Valor4 As Decimal

    ''' <summary>Refuses the choices the report cannot be made with, naming the field.</summary>
    Public Sub Validar()
        If Tabela1 = 0 Then Throw New Campo_Obrigatorio_Branco("Tabela 1", "O campo 'Tabela 1' deve ser preenchido.")
        If Tabela2 = 0 Then Throw New Campo_Obrigatorio_Branco("Tabela 2", "O campo 'Tabela 2' deve ser preenchido.")
        If Tabela2 = Tabela1 Then Throw New Campo_Incorreto("Tabela 2", "A tabela 2 deve ser diferente da tabela 1.")
        If Data_Cadastro_Inicial.HasValue AndAlso Data_Cadastro_Final.HasValue AndAlso Data_Cadastro_Final.Value.Date < Data_Cadastro_Inicial.Value.Date Then
            Throw New Campo_Incorreto("Data Final Cad", "A data final de cadastro não pode ser anterior à inicial.")
        End If
        If Not chk_Cores Then Exit Sub
        Dim Valores = {Valor1, Valor2, Valor3, Valor4}
        For i = 1 To 3
            If Valores(i) <= Valores(i - 1) Then Throw New Campo_Incorreto("Valor " & (i + 1), "O valor " & (i + 1) & " deve ser maior que o valor " & i & ".")
        Next
    End Sub

    ''' <summary>The range of a markup: 1 up to Valor1, 2 up to Valor2, 3 up to Valor3, 4 up to Valor4, 5 above; 0 without markup.</summary>
    Public Function Faixa(Markup As Decimal?) As Integer
        If Not Markup.HasValue Then Return 0
        Dim Limites = {Valor1, Valor2, Valor3, Valor4}
        For i = 0 To 3
            If Markup.Value <= Limites(i) Then Return i + 1
        Next
        Return 5
    End Function

End Class
