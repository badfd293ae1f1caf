Namespace Enumerador.Financeiro

    ''' <summary>
    ''' The kinds of collection step. Those a step group is configured with carry the code stored in
    ''' Grupos_Passos_Cobranca_Itens.Tipo_Passo and the name the configuration screen shows.
    ''' </summary>
    Public Enum Passos_Cobranca
        Visita
        <Enumerador("L", "Fazer Ligação")> Ligacao
        Ligacao_Telefonica
        Impressao_Carta_Aviso
        Impressao_Extrato
        Email
        Protesto
        <Enumerador("V", "Visita do Cobrador")> VisitaCobrador
        <Enumerador("I", "Enviar Carta Informal")> EnviaCartaInformal
        <Enumerador("R", "Enviar Carta Registrada")> EnviaCartaRegistrada
        <Enumerador("E", "Enviar E-mail")> EnviaE_Mail
        <Enumerador("P", "Enviar para Protesto")> EnviaProtesto
    End Enum

End Namespace
