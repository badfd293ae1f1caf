Namespace Enumerador.Layout_Configuravel

    Public Enum Enum_Formato
        Zebra
        Folha_A4
        Oficio_215_x_350_mm
        Etiqueta
    End Enum

End Namespace
