Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados

''' <summary>
''' The operation of a movement (table Operacoes): what the movement does with stock, money and
''' fiscal documents. Only operations of the movement's direction (Entrada_Saida) are found.
''' </summary>
Public Class Classe_Operacoes_Movimento
    Inherits S9Classe_Dados(Of Operacoes)
    Implements IClasse_Dados_Busca_Simples

    Private _Entrada_Saida As Tipos_Operacao

    Public Sub New()
        Me.New(Tipos_Operacao.Saida)
    End Sub

    Protected Sub New(Entrada_Saida As Tipos_Operacao)
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
        _Entrada_Saida = Entrada_Saida
    End Sub

    ''' <summary>Whether the operations are of entry or of exit (the searches list both with any other value, e.g. Nulo).</summary>
    Public Property Operacao As Tipos_Operacao
        Get
            Return _Entrada_Saida
        End Get
        Set(value As Tipos_Operacao)
            _Entrada_Saida = value
        End Set
    End Property

#Region "Pesquisa"
    Private _Texto_Pesquisa As String = ""

    ''' <summary>Searches the operations of the direction whose name or code holds the text.</summary>
    Public Overloads Sub Pesquisar(Texto As String) Implements IClasse_Dados_Busca_Simples.Pesquisar
        _Texto_Pesquisa = If(Texto, "").Trim()
        MyBase.Pesquisar()
    End Sub

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Consulta = Contexto_Pesquisa.Set(Of Operacoes)().AsQueryable()
        If _Entrada_Saida = Tipos_Operacao.Saida OrElse _Entrada_Saida = Tipos_Operacao.Entrada Then
            Dim Codigo = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(_Entrada_Saida))
            Consulta = Consulta.Where(Function(O) O.Entrada_Saida = Codigo)
        End If
        Dim Texto = _Texto_Pesquisa
        If Texto <> "" Then Consulta = Consulta.Where(Function(O) O.Nome.Contains(Texto) OrElse O.Codigo = Texto)
        Return Consulta.OrderBy(Function(O) O.Nome).ThenBy(Function(O) O.Ordem)
    End Function
#End Region

    ''' <summary>
    ''' Reads the operation of the given key into Linha, when it is of the movement's direction.
    ''' Novo_Contexto reads it again from the database.
    ''' </summary>
    Public Function Acha1_Movimento_Ordem(Ordem As Integer, Optional Novo_Contexto As Boolean = False) As Boolean
        Dim Codigo = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(_Entrada_Saida))
        Return Acha1(Function(O) O.Ordem = Ordem AndAlso O.Entrada_Saida = Codigo, Nothing, Novo_Contexto)
    End Function

    ''' <summary>Reads the operation of the given key, of the movement's direction and of one of the kinds given (Operacoes.Tipo).</summary>
    Public Function Acha1_Movimento_Ordem(Ordem As Integer, Tipos As List(Of String)) As Boolean
        Dim Codigo = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(_Entrada_Saida))
        Return Acha1(Function(O) O.Ordem = Ordem AndAlso O.Entrada_Saida = Codigo AndAlso Tipos.Contains(O.Tipo), Nothing, False)
    End Function

    ''' <summary>Reads the operation of the given code, of the movement's direction (and of one of the kinds given).</summary>
    Public Function Acha1_Movimento_Codigo(Codigo_Operacao As String, Optional Tipos As List(Of String) = Nothing) As Boolean
        Dim Codigo = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(_Entrada_Saida))
        If Tipos Is Nothing Then Return Acha1(Function(O) O.Codigo = Codigo_Operacao AndAlso O.Entrada_Saida = Codigo, Nothing, False)
        Return Acha1(Function(O) O.Codigo = Codigo_Operacao AndAlso O.Entrada_Saida = Codigo AndAlso Tipos.Contains(O.Tipo), Nothing, False)
    End Function

    ''' <summary>Whether the operation has notes (Observacoes) the movement screens call attention to.</summary>
    Public ReadOnly Property Exibir_Detalhes As Boolean
        Get
            Return Linha IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(Linha.Observacoes)
        End Get
    End Property

End Class
