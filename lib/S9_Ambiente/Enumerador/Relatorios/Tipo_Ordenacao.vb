Namespace Enumerador.Relatorios

    Public Enum Tipo_Ordenacao
        ' Adicional: the SQL direction of the order.
        <Enumerador(0, "Decrescente", "DESC")> Decrescente
        <Enumerador(1, "Crescente", "ASC")> Crescente
    End Enum

End Namespace
