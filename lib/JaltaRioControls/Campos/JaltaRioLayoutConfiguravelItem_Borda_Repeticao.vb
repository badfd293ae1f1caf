''' <summary>A borda que marca no layout a faixa que se repete (uma por item impresso).</summary>
Public Class JaltaRioLayoutConfiguravelItem_Borda_Repeticao
    Inherits JaltaRioLayoutConfiguravelItem_Borda
End Class
