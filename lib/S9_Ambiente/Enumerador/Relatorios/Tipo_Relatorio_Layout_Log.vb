Namespace Enumerador.Relatorios

    Public Enum Tipo_Relatorio_Layout_Log
        RetroTouch_1
    End Enum

End Namespace
