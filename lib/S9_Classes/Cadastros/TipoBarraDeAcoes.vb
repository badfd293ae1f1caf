''' <summary>The action bar a screen of an area asks its host for: all the actions, or none that change rows.</summary>
Public Enum TipoBarraDeAcoes
    Completa
    SemAlteracoes
End Enum
