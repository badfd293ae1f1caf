Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports JaltaRio_Funcoes

''' <summary>
''' The rules of a price re-marking (View_Remarcacao_Precos_Regras): each takes the prices of an origin price list,
''' raises or lowers them (Aum_Dim, a Fator_Preco) by a percentage or a value (Perc_Val, a Tipo_Valor) and rounds them
''' (Arredonda_Valor decimals) into a destination list. Lista holds the rules of the re-marking searched.
''' </summary>
Public Class Classe_Remarcacao_Preco_Regra
    Inherits S9Classe_Dados(Of View_Remarcacao_Precos_Regras)

    Private _Ordem_Remarcacao As Integer
    Private _Valor_Atual_Exemplo As Decimal
    Private _Valor_Calculado_Exemplo As Decimal

    ''' <summary>A choice of a rule's combos: the code stored and the text shown.</summary>
    Public Class Opcao
        Public Property Codigo As Integer
        Public Property Descricao As String
    End Class

    ''' <summary>Raise or lower (Fator_Preco).</summary>
    Public ReadOnly Property Lista_Fator_Preco As New List(Of Opcao) From {
        New Opcao With {.Codigo = CInt(Ex_Enumeradores.Ler_Codigo(Fator_Preco.Aumento)), .Descricao = "Aumento"},
        New Opcao With {.Codigo = CInt(Ex_Enumeradores.Ler_Codigo(Fator_Preco.Diminuicao)), .Descricao = "Diminuição"}}

    ''' <summary>By a percentage or by a value (Tipo_Valor).</summary>
    Public ReadOnly Property Lista_Perc_Val As New List(Of Opcao) From {
        New Opcao With {.Codigo = CInt(Ex_Enumeradores.Ler_Codigo(Tipo_Valor.Percentual)), .Descricao = "Percentual"},
        New Opcao With {.Codigo = CInt(Ex_Enumeradores.Ler_Codigo(Tipo_Valor.Igual)), .Descricao = "Valor"}}

    ''' <summary>The price lists a rule takes prices from and writes them to.</summary>
    Public ReadOnly Property Lista_Tabelas_Regras As List(Of Tabelas_Preco)
        Get
            Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                Return Contexto.Set(Of Tabelas_Preco)().AsNoTracking().OrderBy(Function(T) T.Nome).ToList()
            End Using
        End Get
    End Property

    ''' <summary>A price to try the rule being edited on, and the price it gives.</summary>
    Public Property Valor_Atual_Exemplo As Decimal
        Get
            Return _Valor_Atual_Exemplo
        End Get
        Set(value As Decimal)
            SetProperty(_Valor_Atual_Exemplo, value)
        End Set
    End Property

    Public Property Valor_Calculado_Exemplo As Decimal
        Get
            Return _Valor_Calculado_Exemplo
        End Get
        Set(value As Decimal)
            SetProperty(_Valor_Calculado_Exemplo, value)
        End Set
    End Property

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>A new rule of the re-marking Ordem_Remarcacao: an increase by a percentage, rounded to 2 decimals.</summary>
    Public Overloads Sub Nova_Linha(Ordem_Remarcacao As Integer)
        _Ordem_Remarcacao = Ordem_Remarcacao
        MyBase.Nova_Linha()
        Linha.Ordem_Remarcacao_Precos = Ordem_Remarcacao
        Linha.Aum_Dim = CInt(Ex_Enumeradores.Ler_Codigo(Fator_Preco.Aumento))
        Linha.Perc_Val = CInt(Ex_Enumeradores.Ler_Codigo(Tipo_Valor.Percentual))
        Linha.Arredonda_Valor = 2
    End Sub

    ''' <summary>Checks and writes the rule, then lists the rules of its re-marking again.</summary>
    Public Overrides Sub Gravar_Linha()
        Validar(Linha)
        MyBase.Gravar_Linha()
        Pesquisar(Linha.Ordem_Remarcacao_Precos)
    End Sub

    ''' <summary>A rule needs its re-marking, both price lists and a value above zero.</summary>
    Public Shared Sub Validar(Regra As View_Remarcacao_Precos_Regras)
        If Regra.Ordem_Remarcacao_Precos = 0 Then Throw New Campo_Obrigatorio_Branco("Nome", "Grave a remarcação antes de lançar as suas regras.")
        If Regra.Ordem_Tabela_Origem = 0 Then Throw New Campo_Obrigatorio_Branco("Tabela Origem")
        If Regra.Ordem_Tabela_Destino = 0 Then Throw New Campo_Obrigatorio_Branco("Tabela Destino")
        If Regra.Valor <= 0 Then Throw New Campo_Obrigatorio_Branco("Valor")
    End Sub

    ''' <summary>The price a rule gives from the origin price: raised or lowered, rounded, never below zero.</summary>
    Public Shared Function Calcular_Preco(Regra As View_Remarcacao_Precos_Regras, Preco_Origem As Decimal) As Decimal
        Dim Sinal As Decimal = If(Regra.Aum_Dim = CInt(Ex_Enumeradores.Ler_Codigo(Fator_Preco.Diminuicao)), -1D, 1D)
        Dim Novo As Decimal
        If Regra.Perc_Val = CInt(Ex_Enumeradores.Ler_Codigo(Tipo_Valor.Percentual)) Then
            Novo = Preco_Origem + Preco_Origem * Regra.Valor / 100D * Sinal
        Else
            Novo = Preco_Origem + Regra.Valor * Sinal
        End If
        Novo = Math.Round(Novo, Math.Max(0, Math.Min(Regra.Arredonda_Valor, 6)), MidpointRounding.AwayFromZero)
        Return Math.Max(0D, Novo)
    End Function

    ''' <summary>Lists the rules of the re-marking Ordem_Remarcacao with the names of their price lists.</summary>
    Public Overloads Sub Pesquisar(Ordem_Remarcacao As Integer)
        _Ordem_Remarcacao = Ordem_Remarcacao
        Contexto_Lista = Nothing
        Dim Regras = Contexto_Lista.Set(Of View_Remarcacao_Precos_Regras)().Where(Function(R) R.Ordem_Remarcacao_Precos = Ordem_Remarcacao).OrderBy(Function(R) R.Ordem).ToList()
        Dim Tabelas = Contexto_Lista.Set(Of Tabelas_Preco)().AsNoTracking().ToDictionary(Function(T) T.Ordem, Function(T) T.Nome)
        For Each Regra In Regras
            Dim Nome As String = Nothing
            Regra.Nome_Tabela_Origem = If(Tabelas.TryGetValue(Regra.Ordem_Tabela_Origem, Nome), Nome, "")
            Regra.Nome_Tabela_Destino = If(Tabelas.TryGetValue(Regra.Ordem_Tabela_Destino, Nome), Nome, "")
        Next
        Inicia_Lista_Editavel()
        For Each Regra In Regras
            Lista.Add(Regra)
        Next
    End Sub

    ''' <summary>Takes the rules given off the list; Gravar_Lista deletes them.</summary>
    Public Sub Excluir(Regras As IEnumerable(Of View_Remarcacao_Precos_Regras))
        For Each Regra In Regras.ToList()
            Lista.Remove(Regra)
        Next
    End Sub

End Class
