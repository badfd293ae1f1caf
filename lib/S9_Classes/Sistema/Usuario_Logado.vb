Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>The employee logged in, as the controllers of this library read him.</summary>
Friend Module Usuario_Logado

    ''' <summary>The Ordem of the employee logged in (0 before the login).</summary>
    Friend Function Ordem_Usuario_Atual() As Integer
        Dim Usuario As FuncionariosBase = TryCast(Ambiente.Usuario_Atual.Instancia, FuncionariosBase)
        Return If(Usuario Is Nothing, 0, Usuario.Ordem)
    End Function

End Module
