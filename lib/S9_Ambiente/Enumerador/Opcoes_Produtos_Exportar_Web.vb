Namespace Enumerador

    Public Enum Opcoes_Produtos_Exportar_Web
        NaoExporta
    End Enum

End Namespace
