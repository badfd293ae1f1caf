Namespace Enumerador

    Public Enum Tipos_Endereco_Entrega
        Lista_de_enderecos_do_cliente
        Principal
        Entrega
    End Enum

End Namespace
