Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The release of a movement function by another employee: the employee chosen
''' (Detalhe_Funcionario) gives his password (Senha_Funcionario); Validar checks them, and the
''' screen then reads his permissions (Retornar_Permissao) to decide the release.
''' </summary>
Public Class Classe_Liberar_Movimento

    Public ReadOnly Property Detalhe_Funcionario As New Detalhes_Sub_Tabela(Of Funcionarios)(S9DbContext.Conexao, "Codigo", "Apelido", "Ordem")

    ''' <summary>The password typed by the employee.</summary>
    Public Property Senha_Funcionario As String = ""

    ''' <summary>The employee who releases (read by Validar).</summary>
    Public ReadOnly Property Controlador_Funcionario As New Classe_Funcionarios

    ''' <summary>
    ''' Checks the employee and his password: both must be given, the employee must exist and be
    ''' active, and the password must be his.
    ''' </summary>
    Public Sub Validar()
        Dim Ordem = CInt(If(Detalhe_Funcionario.Valor_Salvar, 0))
        If Ordem = 0 Then Throw New Campo_Obrigatorio_Branco("Funcionário")
        If String.IsNullOrEmpty(Senha_Funcionario) Then Throw New Campo_Obrigatorio_Branco("Senha")
        If Not Controlador_Funcionario.Acha1(Ordem) OrElse Controlador_Funcionario.Linha.Inativo Then
            Throw New Campo_Incorreto("Funcionário", "Funcionário não encontrado ou inativo.")
        End If
        If Not Classe_Login.Senha_Confere(Controlador_Funcionario.Linha.Senha, Senha_Funcionario) Then Throw New Campo_Incorreto("Senha", "Senha incorreta.")
    End Sub

    ''' <summary>
    ''' The permissions of the validated employee on the screen Tela: all of them (Todas), or only
    ''' the one named Permissao_Especifica.
    ''' </summary>
    Public Function Retornar_Permissao(Tela As String, Todas As Boolean, Permissao_Especifica As String) As IList(Of Funcionarios_Conf)
        Dim Ordem = CInt(If(Detalhe_Funcionario.Valor_Salvar, 0))
        If Todas OrElse String.IsNullOrEmpty(Permissao_Especifica) Then Return New Permissoes(Tela, Ordem).Itens
        Return New Permissoes(Tela, Ordem, Permissao_Especifica).Itens
    End Function

End Class
