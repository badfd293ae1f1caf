Partial Public Module Ambiente

    ''' <summary>
    ''' The employee logged in. Instancia is the Funcionarios row of S9_Classe_Dados (a library
    ''' above this one), so it is typed Object and read late-bound (Ordem, Apelido, Superusuario ...).
    ''' </summary>
    Public Class Usuario_Atual

        Public Shared Property Instancia As Object

    End Class

End Module
