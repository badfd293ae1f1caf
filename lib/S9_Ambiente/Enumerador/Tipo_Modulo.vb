Namespace Enumerador

    ''' <summary>
    ''' The program module running: the initial menu or the management (Gestao) module, where child
    ''' screens open as tabs. Read through Ambiente.Tipo_Modulo.
    ''' </summary>
    Public Enum Tipo_Modulo
        S9_Menu_Inicial
        S9_Gestao
    End Enum

End Namespace
