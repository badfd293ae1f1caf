Namespace Enumerador.Financeiro

    Public Enum Passos_Cobranca
        Visita
        Ligacao
        Ligacao_Telefonica
        Impressao_Carta_Aviso
        Impressao_Extrato
        Email
        Protesto
        VisitaCobrador
        EnviaCartaInformal
        EnviaCartaRegistrada
        EnviaE_Mail
        EnviaProtesto
    End Enum

End Namespace
