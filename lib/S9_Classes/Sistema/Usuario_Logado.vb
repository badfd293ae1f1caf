Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>The employee logged in and his branch, as the controllers of this library read them.</summary>
Friend Module Usuario_Logado

    ''' <summary>The Ordem of the employee logged in (0 before the login).</summary>
    Friend Function Ordem_Usuario_Atual() As Integer
        Dim Usuario As FuncionariosBase = TryCast(Ambiente.Usuario_Atual.Instancia, FuncionariosBase)
        Return If(Usuario Is Nothing, 0, Usuario.Ordem)
    End Function

    ''' <summary>The Ordem of the branch the program runs for (0 before the login).</summary>
    Friend Function Ordem_Filial_Atual() As Integer
        Dim Filial = Ambiente.Filial_Atual.Instancia
        Return If(Filial Is Nothing, 0, CInt(Filial.Ordem))
    End Function

End Module
