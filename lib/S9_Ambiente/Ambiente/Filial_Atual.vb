Partial Public Module Ambiente

    ''' <summary>
    ''' The branch the program works for. Instancia is the Filiais row of S9_Classe_Dados (a library
    ''' above this one), so it is typed Object and read late-bound (Ordem, Codigo, Gravar_Log ...).
    ''' </summary>
    Public Class Filial_Atual

        Public Shared Property Instancia As Object

    End Class

End Module
