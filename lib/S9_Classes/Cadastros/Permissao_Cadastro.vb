Imports S9_Funcoes.Seguranca

''' <summary>Whether the current user may include, change or delete rows of a register (its security name Tela).</summary>
Public Class Permissao_Cadastro

    Public Sub New(Tela As String)
        ' The user's rights on the register are read once and answer the three actions.
        Dim Direitos = Classe_Segurancas.Ler_Direitos(Ordem_Usuario_Atual(), Tela)
        Incluir = Direitos_Seguranca.Permite(Direitos, Classe_Segurancas.Tipo_Funcao.Incluir)
        Alterar = Direitos_Seguranca.Permite(Direitos, Classe_Segurancas.Tipo_Funcao.Alterar)
        Excluir = Direitos_Seguranca.Permite(Direitos, Classe_Segurancas.Tipo_Funcao.Excluir)
    End Sub

    Public ReadOnly Property Incluir As Boolean
    Public ReadOnly Property Alterar As Boolean
    Public ReadOnly Property Excluir As Boolean

End Class
