Namespace Enumerador.Relatorios

    Public Enum Tipo_Relatorios_Mensagem
        Geral
        Pessoal
        Filtro_Duplicidade
        Pessoal_Ja_Visualizada
        Pessoal_Nao_Visualizada
        Historico
    End Enum

End Namespace
