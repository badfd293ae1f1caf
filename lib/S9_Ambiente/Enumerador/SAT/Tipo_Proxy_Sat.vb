Namespace Enumerador.SAT

    Public Enum Tipo_Proxy_Sat
        Nao_Configurado
        Proxy_Configuracao
        Proxy_Transparente
    End Enum

End Namespace
