Namespace Enumerador.Relatorios

    Public Enum Tela_De_Origem_Relatorio
        Fechamento
    End Enum

End Namespace
