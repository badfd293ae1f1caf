Namespace Enumerador.Movimento

    ''' <summary>The state of a movement's note (Movimento.Status_Nota).</summary>
    Public Enum Status_NFe
        <EnumeradorAttribute("0", "Aguardando envio")> Aguardando_Envio = 0
        <EnumeradorAttribute("1", "Autorizada")> Autorizada = 1
        <EnumeradorAttribute("2", "Cancelada")> Cancelada = 2
    End Enum

End Namespace
