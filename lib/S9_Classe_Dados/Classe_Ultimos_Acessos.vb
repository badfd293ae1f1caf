''' <summary>
''' The rows an employee opened last from a search screen of a branch (table Ultimos_Acessos), which
''' the search screens list as recent items.
''' </summary>
Public Class Classe_Ultimos_Acessos
    Inherits S9Classe_Dados(Of Ultimos_Acessos)

    ' How many recent items a screen keeps for an employee.
    Private Const Qtde_Recentes As Integer = 10

    Private ReadOnly _Ordem_Filial As Integer
    Private ReadOnly _Ordem_Funcionario As Integer
    Private ReadOnly _Tela As String

    Public Sub New(Conexao As String, Caminho_ArqID As String, Ordem_Filial As Integer, Ordem_Funcionario As Integer, Tela As String)
        MyBase.New(Conexao, Caminho_ArqID)
        _Ordem_Filial = Ordem_Filial
        _Ordem_Funcionario = Ordem_Funcionario
        _Tela = Tela
    End Sub

    ''' <summary>Lists the screen's recent items of the employee, newest first.</summary>
    Public Overrides Sub Pesquisar()
        Executa_Pesquisa(Contexto_Lista.Set(Of Ultimos_Acessos)().
                         Where(Function(U) U.Ordem_Filial = _Ordem_Filial AndAlso U.Ordem_Funcionario = _Ordem_Funcionario AndAlso U.Tela = _Tela).
                         OrderByDescending(Function(U) U.Data_Acesso).Take(Qtde_Recentes), 1, Sem_Rastreamento:=True)
    End Sub

    ''' <summary>
    ''' Records that the row of code Codigo (its name Nome) was opened now: an access to the same row
    ''' is renewed, and only the newest ones are kept.
    ''' </summary>
    Public Sub Grava_Acesso(Codigo As Long, Nome As String)
        Using Contexto = Criar_Contexto()
            Dim Acessos = Contexto.Set(Of Ultimos_Acessos)()
            Dim Da_Tela = Acessos.Where(Function(U) U.Ordem_Filial = _Ordem_Filial AndAlso U.Ordem_Funcionario = _Ordem_Funcionario AndAlso U.Tela = _Tela)
            Dim Acesso = Da_Tela.FirstOrDefault(Function(U) U.Codigo_Inteiro = Codigo)
            If Acesso Is Nothing Then
                Acesso = New Ultimos_Acessos With {.Ordem_Filial = _Ordem_Filial, .Ordem_Funcionario = _Ordem_Funcionario, .Tela = _Tela,
                                                   .Codigo_Inteiro = CInt(Codigo), .Codigo_String = CStr(Codigo), .Codigo_Long = CStr(Codigo)}
                Acessos.Add(Acesso)
            End If
            Acesso.Nome = Nome
            Acesso.Data_Acesso = Date.Now
            Acessos.RemoveRange(Da_Tela.Where(Function(U) U.Codigo_Inteiro <> Codigo).OrderByDescending(Function(U) U.Data_Acesso).Skip(Qtde_Recentes - 1).ToList())
            Contexto.SaveChanges()
        End Using
    End Sub

End Class
