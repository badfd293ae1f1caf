Imports System.Data.Entity
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes

''' <summary>
''' Controller of the city register (table Cidades): the city, its state and its IBGE code, whose
''' first two digits are the code of the state.
''' </summary>
Public Class Classe_Cidades_Cadastro
    Inherits S9Classe_Dados(Of Cidades)

    Private _Texto_Pesquisa As String = ""

    ''' <summary>The IBGE code of each state ("EX", abroad, is 99).</summary>
    Public Shared ReadOnly Codigos_IBGE_UF As New Dictionary(Of String, String) From {
        {"RO", "11"}, {"AC", "12"}, {"AM", "13"}, {"RR", "14"}, {"PA", "15"}, {"AP", "16"}, {"TO", "17"},
        {"MA", "21"}, {"PI", "22"}, {"CE", "23"}, {"RN", "24"}, {"PB", "25"}, {"PE", "26"}, {"AL", "27"}, {"SE", "28"}, {"BA", "29"},
        {"MG", "31"}, {"ES", "32"}, {"RJ", "33"}, {"SP", "35"},
        {"PR", "41"}, {"SC", "42"}, {"RS", "43"},
        {"MS", "50"}, {"MT", "51"}, {"GO", "52"}, {"DF", "53"},
        {"EX", "99"}}

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        Nova_Linha()
    End Sub

    ''' <summary>Lists the cities whose name holds the text (or of that state or IBGE code), in name order.</summary>
    Public Overloads Sub Pesquisar(Filtro As String)
        _Texto_Pesquisa = If(Filtro, "").Trim()
        MyBase.Pesquisar()
    End Sub

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Consulta As IQueryable(Of Cidades) = Contexto_Pesquisa.Set(Of Cidades)()
        Dim Texto = _Texto_Pesquisa
        If Texto <> "" Then Consulta = Consulta.Where(Function(C) C.Cidade.Contains(Texto) OrElse C.UF = Texto OrElse C.Cod_Ibge = Texto)
        Return Consulta.OrderBy(Function(C) C.Cidade).ThenBy(Function(C) C.UF)
    End Function

    ''' <summary>
    ''' The key (Ordem) of another registered city of the same name and state, or Nothing.
    ''' </summary>
    Public Function Verifica_Cidade_Cadastrada(Cidade As String, UF As String) As Integer?
        Cidade = If(Cidade, "").Trim()
        UF = If(UF, "").Trim()
        If Cidade = "" OrElse UF = "" Then Return Nothing
        Dim Ordem_Atual = If(Linha Is Nothing, 0, Linha.Ordem)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Ordens = Contexto.Set(Of Cidades)().AsNoTracking().
                Where(Function(C) C.Cidade = Cidade AndAlso C.UF = UF AndAlso C.Ordem <> Ordem_Atual).
                Select(Function(C) C.Ordem).Take(1).ToList()
            If Ordens.Count = 0 Then Return Nothing
            Return Ordens(0)
        End Using
    End Function

    Private _Codigo_Cidade_IBGE As Long
    Private _Ordem_Cidade As Integer

    ''' <summary>The IBGE code of the city VerificaCodigoIBGE found (0: none).</summary>
    Public Property Codigo_Cidade_IBGE As Long
        Get
            Return _Codigo_Cidade_IBGE
        End Get
        Set(value As Long)
            SetProperty(_Codigo_Cidade_IBGE, value)
        End Set
    End Property

    ''' <summary>The key of the city VerificaCodigoIBGE found (0: none).</summary>
    Public Property Ordem_Cidade As Integer
        Get
            Return _Ordem_Cidade
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Cidade, value)
        End Set
    End Property

    ''' <summary>
    ''' The IBGE code of the state of the city found by VerificaCodigoIBGE (the first two digits of its code; "" when none).
    ''' </summary>
    Public ReadOnly Property Codigo_Estado_IBGE As String
        Get
            If Codigo_Cidade_IBGE <= 0 Then Return ""
            Return Codigo_Cidade_IBGE.ToString().Substring(0, 2)
        End Get
    End Property

    ''' <summary>
    ''' Looks up the registered city of that name and state (an address of a register) and keeps its
    ''' key and IBGE code in Ordem_Cidade and Codigo_Cidade_IBGE (0 when it is not registered or has no code).
    ''' </summary>
    Public Sub VerificaCodigoIBGE(Cidade As String, UF As String)
        Cidade = If(Cidade, "").Trim()
        UF = If(UF, "").Trim()
        Dim Encontrada As Cidades = Nothing
        If Cidade <> "" AndAlso UF <> "" Then
            Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                Encontrada = Contexto.Set(Of Cidades)().AsNoTracking().FirstOrDefault(Function(C) C.Cidade = Cidade AndAlso C.UF = UF)
            End Using
        End If
        Dim Codigo As Long
        If Encontrada IsNot Nothing Then Long.TryParse(Encontrada.Cod_Ibge, Codigo)
        Ordem_Cidade = If(Encontrada Is Nothing, 0, Encontrada.Ordem)
        Codigo_Cidade_IBGE = Codigo
    End Sub

    ''' <summary>
    ''' Checks the row before it is written: city, state and IBGE code filled (Campo_Obrigatorio_Branco
    ''' named "Cidade", "Estado", "Código do IBGE"); the code of seven digits (Campo_Incorreto
    ''' "Cod_Ibge_Tamanho") starting with the code of the state (Campo_Incorreto "Cod_Ibge_UF").
    ''' </summary>
    Public Sub Validar_Linha()
        Validar(Linha)
    End Sub

    Public Shared Sub Validar(Cidade As Cidades)
        If String.IsNullOrWhiteSpace(Cidade.Cidade) Then Throw New Validacao.Campo_Obrigatorio_Branco("Cidade")
        If String.IsNullOrWhiteSpace(Cidade.UF) Then Throw New Validacao.Campo_Obrigatorio_Branco("Estado")
        If String.IsNullOrWhiteSpace(Cidade.Cod_Ibge) Then Throw New Validacao.Campo_Obrigatorio_Branco("Código do IBGE")

        Dim Codigo = Cidade.Cod_Ibge.Trim()
        If Codigo.Length <> 7 OrElse Not Codigo.All(Function(C) Char.IsDigit(C)) Then
            Throw New Validacao.Campo_Incorreto("Cod_Ibge_Tamanho", "O código do IBGE deve ter 7 dígitos.")
        End If

        Dim Codigo_UF As String = Nothing
        If Codigos_IBGE_UF.TryGetValue(Cidade.UF.Trim().ToUpper(), Codigo_UF) AndAlso Not Codigo.StartsWith(Codigo_UF) Then
            Throw New Validacao.Campo_Incorreto("Cod_Ibge_UF", "O código do IBGE de uma cidade de " & Cidade.UF & " deve começar com " & Codigo_UF & ".")
        End If
    End Sub

End Class
