Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The mailing groups of one customer/supplier (View_Cli_For_Grupos_Mala): Pesquisar lists them by
''' name; Adiciona_Grupo and Remove_Grupo write at once and give "" or why they could not.
''' </summary>
Public Class Classe_Cli_For_Mala
    Inherits S9Classe_Dados(Of View_Cli_For_Grupos_Mala)

    Private _Ordem_Cli_For As Integer

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>Lists the groups of the register (Atualizar: read again from the database).</summary>
    Public Overloads Sub Pesquisar(Ordem_Cli_For As Integer, Optional Atualizar As Boolean = False)
        _Ordem_Cli_For = Ordem_Cli_For
        If Atualizar Then
            Contexto_Lista.Dispose()
            Contexto_Lista = Nothing
        End If
        Dim Linhas = DirectCast(Monta_Query_Pro(Contexto_Lista), IQueryable(Of View_Cli_For_Grupos_Mala)).ToList()
        Inicia_Lista_Editavel()
        For Each Grupo In Linhas
            Lista.Add(Grupo)
        Next
        Envia_Propriedade_Alterada("Lista_Tem_Registros")
    End Sub

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Ordem = _Ordem_Cli_For
        Return Contexto_Pesquisa.Set(Of View_Cli_For_Grupos_Mala)().Where(Function(G) G.Ordem_Cli_For = Ordem).OrderBy(Function(G) G.Nome).ThenBy(Function(G) G.Ordem)
    End Function

    ''' <summary>A register just made starts with no groups: the list is that of the new register.</summary>
    Public Sub Inicializa_Grupo_Mala_Direta(Ordem_Cli_For As Integer)
        Pesquisar(Ordem_Cli_For, True)
    End Sub

    ''' <summary>Puts the register in the group Ordem_Grupo ("" when done, else why not).</summary>
    Public Function Adiciona_Grupo(Ordem_Grupo As Integer, Nome As String, Codigo As String) As String
        If _Ordem_Cli_For = 0 Then Return "Grave o cadastro antes de incluir grupos de mala direta."
        Dim Ordem = _Ordem_Cli_For
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID, False)
            Dim Grupos = Contexto.Set(Of View_Cli_For_Grupos_Mala)()
            If Grupos.Any(Function(G) G.Ordem_Cli_For = Ordem AndAlso G.Ordem_Grupo_Mala = Ordem_Grupo) Then
                Return "O grupo " & Codigo & " - " & Nome & " já está na lista."
            End If
            Grupos.Add(New View_Cli_For_Grupos_Mala With {.Ordem_Cli_For = Ordem, .Ordem_Grupo_Mala = Ordem_Grupo, .Codigo = Codigo, .Nome = Nome})
            Contexto.SaveChanges()
        End Using
        Pesquisar(Ordem, True)
        Return ""
    End Function

    ''' <summary>Takes the register out of the group Ordem_Grupo ("" when done, else why not).</summary>
    Public Function Remove_Grupo(Ordem_Grupo As Integer) As String
        Dim Ordem = _Ordem_Cli_For
        Try
            Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID, False)
                Dim Grupos = Contexto.Set(Of View_Cli_For_Grupos_Mala)()
                Grupos.RemoveRange(Grupos.Where(Function(G) G.Ordem_Cli_For = Ordem AndAlso G.Ordem_Grupo_Mala = Ordem_Grupo).ToList())
                Contexto.SaveChanges()
            End Using
        Catch ex As Exception
            Return ex.Message
        End Try
        Pesquisar(Ordem, True)
        Return ""
    End Function

End Class
