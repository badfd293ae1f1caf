Namespace Enumerador.Licencas

    ''' <summary>
    ''' Modules sold under a licence of their own (checked with Classe_Licencas.Verifica_Existencia_Licenca).
    ''' </summary>
    Public Enum Modulos
        Modulo_S9_TEF
        SERVIDOR_BRIDGE
    End Enum

End Namespace
