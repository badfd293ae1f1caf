Namespace Enumerador

    Public Enum Tipo_Transporte
        <Enumerador("P")> Proprio
        <Enumerador("T")> Transportadora
    End Enum

End Namespace
