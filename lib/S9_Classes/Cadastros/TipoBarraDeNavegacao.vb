''' <summary>The navigation bar a screen of an area asks its host for: all of it, or the listing only (no edit page).</summary>
Public Enum TipoBarraDeNavegacao
    Completa
    SomenteListagem
End Enum
