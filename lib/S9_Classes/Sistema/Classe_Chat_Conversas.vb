Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The chat conversations between the employees (View_Chat_Mensagens), as the chat administration reviews them: the
''' messages of the employee given (0: of everyone), newest first, a page at a time (Qtde_Por_Pagina).
''' </summary>
Public Class Classe_Chat_Conversas
    Inherits S9Classe_Dados(Of View_Chat_Mensagens)

    Private ReadOnly _Ordem_Funcionario As Integer
    Private _Texto As String = ""

    ''' <summary>Ordem_Funcionario: the employee whose conversations are read (0: all employees).</summary>
    Public Sub New(Ordem_Funcionario As Integer)
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
        _Ordem_Funcionario = Ordem_Funcionario
    End Sub

    ''' <summary>The messages of the employee (or all) whose text or either employee's nickname holds the text searched, newest first.</summary>
    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Funcionario = _Ordem_Funcionario, Texto = _Texto
        Dim Consulta = Contexto_Pesquisa.Set(Of View_Chat_Mensagens)().AsQueryable()
        If Funcionario <> 0 Then Consulta = Consulta.Where(Function(M) M.Ordem_Funcionario_Remetente = Funcionario OrElse M.Ordem_Funcionario_Destinatario = Funcionario)
        If Texto <> "" Then Consulta = Consulta.Where(Function(M) M.Mensagem.Contains(Texto) OrElse M.Apelido_Remetente.Contains(Texto) OrElse M.Apelido_Destinatario.Contains(Texto))
        Return Consulta.OrderByDescending(Function(M) M.Data).ThenByDescending(Function(M) M.Ordem)
    End Function

    ''' <summary>Reads the first page of the conversations holding the text (all of them when it is empty).</summary>
    Public Sub Pesquisar_Administracao_Chat(Texto As String)
        _Texto = If(Texto, "").Trim()
        Executa_Pesquisa(Monta_Query_Pro(Contexto_Lista), 1, Sem_Rastreamento:=True)
    End Sub

End Class
