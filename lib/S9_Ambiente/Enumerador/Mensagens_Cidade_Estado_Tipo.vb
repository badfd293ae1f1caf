Namespace Enumerador

    ''' <summary>Whether a city/state message belongs to a city (C) or a whole state (E).</summary>
    Public Enum Mensagens_Cidade_Estado_Tipo
        <Enumerador("C", "Cidade")> Cidade
        <Enumerador("E", "Estado")> Estado
    End Enum

End Namespace
