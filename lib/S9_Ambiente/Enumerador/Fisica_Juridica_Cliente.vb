Namespace Enumerador

    Public Enum Fisica_Juridica_Cliente
        <Enumerador("F", "Fisica")> Fisica = 0
        <Enumerador("J", "Juridica")> JURIDICA = 1
        <Enumerador("F", "Fisica")> Física = Fisica
        <Enumerador("J", "Juridica")> Júridica = JURIDICA
        <Enumerador("E")> Estrangeiro = 4
    End Enum

End Namespace
