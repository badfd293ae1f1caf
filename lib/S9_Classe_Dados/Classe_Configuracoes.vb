''' <summary>
''' Settings a screen keeps per branch: one Configuracoes row per setting (Funcao: its name, Tela: the
''' screen's code and the branch), read when created and written by Salvar_Configuracoes.
''' </summary>
Public Class Classe_Configuracoes
    Inherits S9Classe_Dados(Of Configuracoes)

    Private ReadOnly _Tela As String
    Private ReadOnly _Funcoes As List(Of String)

    ''' <summary>
    ''' Funcoes: the settings read (comma separated). Comum_Filiais: the settings are the same in
    ''' every branch. Todas_Funcoes: every setting of the screen is read, not only those named.
    ''' </summary>
    Public Sub New(Conexao As String, Caminho_ArqID As String, Filial As Integer, Tela As Object, Funcoes As String, Comum_Filiais As Boolean, Todas_Funcoes As Boolean)
        MyBase.New(Conexao, Caminho_ArqID)
        _Tela = Chave_Tela(Convert.ToString(Tela), If(Comum_Filiais, 0, Filial))
        _Funcoes = If(Todas_Funcoes, New List(Of String), If(Funcoes, "").Split({","c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(F) F.Trim()).ToList())
        Ler()
    End Sub

    ''' <summary>The name the settings of a screen in a branch are kept under (branch 0: all branches).</summary>
    Public Shared Function Chave_Tela(Tela As String, Filial As Integer) As String
        Return If(Tela, "") & If(Filial = 0, "", "_" & Filial)
    End Function

    Private Sub Ler()
        Contexto_Lista = Nothing
        Inicia_Lista_Editavel()
        Dim Nome = _Tela
        Dim Consulta = Contexto_Lista.Set(Of Configuracoes)().Where(Function(C) C.Tela = Nome)
        If _Funcoes.Count > 0 Then
            Dim Nomes = _Funcoes
            Consulta = Consulta.Where(Function(C) Nomes.Contains(C.Funcao))
        End If
        For Each Linha_Config In Consulta.ToList()
            Lista.Add(Linha_Config)
        Next
    End Sub

    ''' <summary>
    ''' The stored setting of the name, or Padrao when none is stored. Setting it keeps the values of
    ''' the row given (a new row when none is stored); Salvar_Configuracoes writes it.
    ''' </summary>
    Public Property Configuracao(Funcao As String, Optional Padrao As Configuracoes = Nothing) As Configuracoes
        Get
            Dim Linha_Config = Lista.Cast(Of Configuracoes)().FirstOrDefault(Function(C) C.Funcao = Funcao)
            Return If(Linha_Config, Padrao)
        End Get
        Set(value As Configuracoes)
            Dim Linha_Config = Lista.Cast(Of Configuracoes)().FirstOrDefault(Function(C) C.Funcao = Funcao)
            If Linha_Config Is Nothing Then
                Linha_Config = New Configuracoes With {.Funcao = Funcao, .Tela = _Tela}
                Lista.Add(Linha_Config)
            End If
            If value IsNot Nothing Then
                Linha_Config.Configuracao_Bool1 = value.Configuracao_Bool1
                Linha_Config.Valor = value.Valor
            End If
            Envia_Propriedade_Alterada(Funcao)
        End Set
    End Property

    ''' <summary>Writes the settings; Recarregar reads them again afterwards.</summary>
    Public Sub Salvar_Configuracoes(Recarregar As Boolean)
        Gravar_Lista_Sync()
        If Recarregar Then Ler()
    End Sub

End Class
