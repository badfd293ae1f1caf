Namespace Enumerador.Relatorios

    Public Enum Tipo_Relatorio_Movimento_Tipo_Movimento
        Entrada
        Entrada_Normal
        Rel_Entradas = Entrada
        Saida = 3
    End Enum

End Namespace
