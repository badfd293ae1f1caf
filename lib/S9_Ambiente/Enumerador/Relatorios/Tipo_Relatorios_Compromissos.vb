Namespace Enumerador.Relatorios

    Public Enum Tipo_Relatorios_Compromissos
        Geral
        Pessoal
        Filtro_Duplicidade
        Filtro_Status_Data
        Filtro_Duplicidade_2
        Pessoal_Fechamento
        Historico
    End Enum

End Namespace
