Namespace Enumerador.Layout_Configuravel

    Public Enum Enum_Importar_Exportar_Arquivos
        LT9
        TO9
        RB9
        CC9
        EP9
        EM9
    End Enum

End Namespace
