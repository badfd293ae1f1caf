Imports System.Runtime.CompilerServices
Imports JaltaRio_Classe_Dados

''' <summary>
''' The settings a screen keeps per branch and user (last filters, last layout ...): one
''' Configuracoes_Filtros row per field, read by Valor_Campo and written by Gravar_Lista_Sync.
''' </summary>
Public Class Classe_Configuracoes_Filtros
    Inherits S9Classe_Dados(Of Configuracoes_Filtros)

    Private ReadOnly _Filial As Integer
    Private ReadOnly _Usuario As Integer
    Private ReadOnly _Tela As String

    ''' <summary>
    ''' Campos limits the reading to these fields (comma separated; empty reads all of the
    ''' screen). Carregar reads them at once.
    ''' </summary>
    Public Sub New(Conexao As String, Caminho_ArqID As String, Filial As Integer, Usuario As Integer, Tela As String, Campos As String, Carregar As Boolean)
        MyBase.New(Conexao, Caminho_ArqID)
        _Filial = Filial
        _Usuario = Usuario
        _Tela = If(Tela, "")
        Inicia_Lista_Editavel()
        If Carregar Then Carregar_Campos(Campos)
    End Sub

    ''' <summary>
    ''' Reads the stored fields of the screen, branch and user into the list.
    ''' </summary>
    Public Sub Carregar_Campos(Optional Campos As String = "")
        Dim Nomes = If(Campos, "").Split({","c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(N) N.Trim()).ToList()
        Dim Consulta = Contexto_Lista.Set(Of Configuracoes_Filtros)().Where(Function(C) C.Filial = _Filial AndAlso C.Usuario = _Usuario AndAlso C.Tela = _Tela)
        If Nomes.Count > 0 Then Consulta = Consulta.Where(Function(C) Nomes.Contains(C.Campo))

        For Each Linha_Campo In Consulta.ToList()
            If Not Lista.Contains(Linha_Campo) Then Lista.Add(Linha_Campo)
        Next
    End Sub

    ''' <summary>The branch or user order of an environment instance (0 when there is none).</summary>
    Protected Shared Function Ordem_De(Instancia As Object) As Integer
        If Instancia Is Nothing Then Return 0
        Return CInt(Instancia.Ordem)
    End Function

    ''' <summary>The stored value of the calling property's field, or Padrao.</summary>
    Protected Function Ler(Of T)(Padrao As T, <CallerMemberName> Optional Campo As String = Nothing) As T
        Return Valor_Campo_Tipado(Campo, Padrao)
    End Function

    ''' <summary>Keeps the value of the calling property's field.</summary>
    Protected Sub Gravar(Valor As Object, <CallerMemberName> Optional Campo As String = Nothing)
        Valor_Campo(Campo) = Valor
    End Sub

    Private Function Linha_Do_Campo(Campo As String) As Configuracoes_Filtros
        Return Lista.Cast(Of Configuracoes_Filtros)().FirstOrDefault(Function(C) String.Equals(C.Campo, Campo, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' The stored value of the field, or Padrao when none is stored. Setting it changes the
    ''' row of the field (a new row when there is none); Gravar_Lista_Sync writes it.
    ''' </summary>
    Public Property Valor_Campo(Campo As String, Optional Padrao As Object = Nothing) As Object
        Get
            Dim Linha_Campo = Linha_Do_Campo(Campo)
            If Linha_Campo Is Nothing OrElse Linha_Campo.Valor Is Nothing Then Return Padrao
            Return Linha_Campo.Valor
        End Get
        Set(value As Object)
            Dim Linha_Campo = Linha_Do_Campo(Campo)
            If Linha_Campo Is Nothing Then
                Linha_Campo = New Configuracoes_Filtros With {.Filial = _Filial, .Usuario = _Usuario, .Tela = _Tela, .Campo = Campo}
                Lista.Add(Linha_Campo)
            End If
            Linha_Campo.Valor = If(value Is Nothing, Nothing, Convert.ToString(value, Globalization.CultureInfo.InvariantCulture))
            Envia_Propriedade_Alterada(Campo)
        End Set
    End Property

    ''' <summary>
    ''' The stored value of the field converted to the type of Padrao, or Padrao when none is stored
    ''' or it does not convert.
    ''' </summary>
    Protected Function Valor_Campo_Tipado(Of T)(Campo As String, Padrao As T) As T
        Dim Valor = Valor_Campo(Campo)
        If Valor Is Nothing Then Return Padrao
        Try
            Return CType(Convert.ChangeType(Valor, GetType(T), Globalization.CultureInfo.InvariantCulture), T)
        Catch ex As Exception
            Return Padrao
        End Try
    End Function

End Class
