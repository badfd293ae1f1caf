Namespace Enumerador

    Public Enum Opcoes_Clientes_Exportar_Web
        NaoExporta
    End Enum

End Namespace
