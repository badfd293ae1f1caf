Namespace Enumerador.Movimento

    Public Enum Importar_XML_ICMS
        Nao_Importar_Impostos_ICMS_do_XML
        Importar_Impostos_ICMS_do_XML
    End Enum

End Namespace
