Imports System.Collections.ObjectModel
Imports System.Security.Cryptography
Imports System.Text
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' An employee identifies himself with his password to release a function (the permission
''' screen): Validar checks him and raises Validou_Usuario with whether he is a superuser and his
''' permissions of the screen named by Filtro_Nome_Tela (all of them when it is blank).
''' </summary>
Public Class Classe_Login
    Inherits BindableBase

    Public Event Validou_Usuario(Super_Usuario As Boolean, Permissoes As ObservableCollection(Of Funcionarios_Conf), Ordem_Usuario As Integer)

    Public ReadOnly Property Titulo_Tela As String
    Public ReadOnly Property Filtro_Nome_Tela As String
    Public ReadOnly Property Exibindo_Filial As Boolean
    Public ReadOnly Property Somente_Ativos As Boolean
    Public ReadOnly Property Somente_Superusuario As Boolean

    Public ReadOnly Property Detalhe_Funcionario As New Detalhes_Sub_Tabela(Of Funcionarios)(S9DbContext.Conexao, "Codigo", "Apelido", "Ordem")
    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")

    ''' <summary>The password the employee typed.</summary>
    Public Property Senha As String

    Public Sub New(Titulo_Tela As String, Filtro_Nome_Tela As String, Ordem_Filial As Integer, Exibe_Filial As Boolean,
                   Somente_Ativos As Boolean, Somente_Superusuario As Boolean)
        Me.Titulo_Tela = Titulo_Tela
        Me.Filtro_Nome_Tela = If(Filtro_Nome_Tela, "")
        Me.Exibindo_Filial = Exibe_Filial
        Me.Somente_Ativos = Somente_Ativos
        Me.Somente_Superusuario = Somente_Superusuario
        If Ordem_Filial <> 0 Then Detalhe_Filial.Valor_Salvar = Ordem_Filial
    End Sub

    ''' <summary>
    ''' Checks the employee (chosen, active when asked, superuser when asked), the branch when it is
    ''' shown and the password, then raises Validou_Usuario.
    ''' </summary>
    Public Sub Validar()
        Dim Ordem = CInt(Val(If(Detalhe_Funcionario.Valor_Salvar, 0)))
        If Ordem = 0 Then Throw New Campo_Obrigatorio_Branco("Funcionário")
        If Exibindo_Filial AndAlso CInt(Val(If(Detalhe_Filial.Valor_Salvar, 0))) = 0 Then Throw New Campo_Obrigatorio_Branco("Filial")
        If String.IsNullOrEmpty(Senha) Then Throw New Campo_Obrigatorio_Branco("Senha")

        Dim Funcionario As Funcionarios
        Dim Permissoes As New ObservableCollection(Of Funcionarios_Conf)
        Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Funcionario = Contexto.Set(Of Funcionarios)().AsNoTracking().FirstOrDefault(Function(F) F.Ordem = Ordem)
            If Funcionario Is Nothing Then Throw New Campo_Incorreto("Funcionário", "Funcionário não encontrado.")
            If Somente_Ativos AndAlso Funcionario.Inativo Then Throw New Campo_Incorreto("Funcionário", "O funcionário está inativo.")
            If Not Senha_Confere(Funcionario.Senha, Senha) Then Throw New Campo_Incorreto("Senha", "Senha incorreta.")
            If Somente_Superusuario AndAlso Not Funcionario.Superusuario Then Throw New Campo_Incorreto("Funcionário", "O funcionário não é um superusuário.")
            Dim Tela = Filtro_Nome_Tela
            For Each Permissao In Contexto.Set(Of Funcionarios_Conf)().AsNoTracking().Where(Function(F) F.Ordem_Funcionario = Ordem AndAlso (Tela = "" OrElse F.Tela = Tela))
                Permissoes.Add(Permissao)
            Next
        End Using
        RaiseEvent Validou_Usuario(Funcionario.Superusuario, Permissoes, Ordem)
    End Sub

    ''' <summary>Whether the typed password is the stored one (passwords are stored protected by the machine, as the password screens store them).</summary>
    Public Shared Function Senha_Confere(Guardada As String, Informada As String) As Boolean
        Return S9_Funcoes.Seguranca.Classe_Segurancas.Senha_Confere(Guardada, Informada)
    End Function

End Class
