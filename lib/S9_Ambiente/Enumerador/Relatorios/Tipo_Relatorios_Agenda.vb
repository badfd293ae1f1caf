Namespace Enumerador.Relatorios

    Public Enum Tipo_Relatorios_Agenda
        Geral
        Pessoal
        Filtro_Geral
    End Enum

End Namespace
