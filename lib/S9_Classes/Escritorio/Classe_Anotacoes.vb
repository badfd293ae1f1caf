Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The notes (table Anotacoes): each employee sees the notes he wrote and those whose permissions list him
''' (View_Anotacoes_Funcionarios); the simple search finds them by title.
''' </summary>
Public Class Classe_Anotacoes
    Inherits S9Classe_Dados(Of Anotacoes)
    Implements IClasse_Dados_Busca_Simples

    Private _Texto As String = ""

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    Public Overloads Sub Pesquisar(Texto As String) Implements IClasse_Dados_Busca_Simples.Pesquisar
        _Texto = If(Texto, "").Trim()
        Pesquisar()
    End Sub

    ''' <summary>The notes the user may see, with the searched text in the title, by title.</summary>
    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Usuario = Ordem_Usuario_Atual()
        Dim Permitidas = Contexto_Pesquisa.Set(Of View_Anotacoes_Funcionarios)().Where(Function(P) P.Ordem_Funcionario = Usuario).Select(Function(P) P.Ordem_Pai)
        Dim Consulta = Contexto_Pesquisa.Set(Of Anotacoes)().Where(Function(A) A.Ordem_Funcionario = Usuario OrElse Permitidas.Contains(A.Ordem))
        If _Texto <> "" Then Consulta = Consulta.Where(Function(A) A.Titulo.Contains(_Texto))
        Return Consulta.OrderBy(Function(A) A.Titulo)
    End Function

    ''' <summary>Reads the note Ordem into Linha.</summary>
    Public Sub Pesquisa_Codigo(Ordem As Integer)
        Acha1(Ordem)
    End Sub

    ''' <summary>The Ordem of another note of the user with the same title (0: none).</summary>
    Public Function Pesquisa_Titulo_Repetido(Titulo As String) As Integer
        Dim Usuario = Ordem_Usuario_Atual()
        Dim Atual = If(Linha Is Nothing, 0, Linha.Ordem)
        Dim Texto = If(Titulo, "").Trim()
        Return Contexto_Linha.Set(Of Anotacoes)().Where(Function(A) A.Titulo = Texto AndAlso A.Ordem <> Atual AndAlso A.Ordem_Funcionario = Usuario).
            Select(Function(A) A.Ordem).FirstOrDefault()
    End Function

    ''' <summary>Saves the note; a new one is the user's, dated today. Title and text are required.</summary>
    Public Overrides Sub Gravar_Linha()
        If String.IsNullOrWhiteSpace(Linha.Titulo) Then Throw New Campo_Obrigatorio_Branco("Título")
        If String.IsNullOrWhiteSpace(Linha.Descricao) Then Throw New Campo_Obrigatorio_Branco("Descrição")
        If Linha.Ordem = 0 Then
            Linha.Ordem_Funcionario = Ordem_Usuario_Atual()
            Linha.Data_Cadastro = Date.Now
        End If
        MyBase.Gravar_Linha()
    End Sub

    ''' <summary>How many notes the user has written.</summary>
    Public Function Contar_Registros() As Integer
        Dim Usuario = Ordem_Usuario_Atual()
        Return Contexto_Linha.Set(Of Anotacoes)().Count(Function(A) A.Ordem_Funcionario = Usuario)
    End Function

    ''' <summary>How many notes the user has written today.</summary>
    Public Function Contar_Registros_Gravados_Hoje() As Integer
        Dim Usuario = Ordem_Usuario_Atual()
        Dim Hoje = Date.Today, Amanha = Date.Today.AddDays(1)
        Return Contexto_Linha.Set(Of Anotacoes)().Count(Function(A) A.Ordem_Funcionario = Usuario AndAlso A.Data_Cadastro >= Hoje AndAlso A.Data_Cadastro < Amanha)
    End Function

    ''' <summary>Deletes the note and its permissions.</summary>
    Public Overrides Sub Apagar_Linha()
        Dim Ordem = Linha.Ordem
        MyBase.Apagar_Linha()
        Dim Permissoes As New Classe_Escritorio_Seguranca(Of View_Anotacoes_Grupos, View_Anotacoes_Funcionarios) With {.Ordem_Pai = Ordem}
        Permissoes.Atualizar_Funcionarios()
        Permissoes.Atualiza_Grupos()
    End Sub

End Class
