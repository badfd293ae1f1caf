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

    ''' <summary>
    ''' Lists the employees the user wrote to last from the messages (this screen's recent items, whose code is
    ''' the employee's Ordem), newest first, with their nickname, job and photo.
    ''' </summary>
    Public Sub Pesquisar_Ultimos_Acessos_Mensagens()
        Using Contexto = Criar_Contexto()
            Dim Recentes = Contexto.Set(Of Ultimos_Acessos)().AsNoTracking().
                Where(Function(U) U.Ordem_Filial = _Ordem_Filial AndAlso U.Ordem_Funcionario = _Ordem_Funcionario AndAlso U.Tela = _Tela).
                OrderByDescending(Function(U) U.Data_Acesso).Take(Qtde_Recentes).
                Join(Contexto.Set(Of Funcionarios)(), Function(U) U.Codigo_Inteiro, Function(F) F.Ordem,
                     Function(U, F) New With {F.Ordem, F.Apelido, F.Cargo, F.Foto_Imagem}).ToList()
            Inicia_Lista_Nao_Editavel(Recentes.Select(Function(R) New Ultimos_Acessos_Funcionarios With {
                .Codigo_Inteiro = R.Ordem, .Apelido = R.Apelido, .Cargo = R.Cargo, .Foto_Imagem = R.Foto_Imagem}))
        End Using
    End Sub

End Class
