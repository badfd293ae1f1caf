Imports S9_Ambiente
Imports S9_Funcoes.Seguranca

''' <summary>Whether the current user may include, change or delete rows of a register (its security name Tela).</summary>
Public Class Permissao_Cadastro

    Public Sub New(Tela As String)
        Dim Usuario = If(Ambiente.Usuario_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Usuario_Atual.Instancia.Ordem))
        Incluir = Classe_Segurancas.Consultar_Seguranca(Usuario, Tela, Classe_Segurancas.Tipo_Funcao.Incluir, Nothing, "", False)
        Alterar = Classe_Segurancas.Consultar_Seguranca(Usuario, Tela, Classe_Segurancas.Tipo_Funcao.Alterar, Nothing, "", False)
        Excluir = Classe_Segurancas.Consultar_Seguranca(Usuario, Tela, Classe_Segurancas.Tipo_Funcao.Excluir, Nothing, "", False)
    End Sub

    Public ReadOnly Property Incluir As Boolean
    Public ReadOnly Property Alterar As Boolean
    Public ReadOnly Property Excluir As Boolean

End Class
