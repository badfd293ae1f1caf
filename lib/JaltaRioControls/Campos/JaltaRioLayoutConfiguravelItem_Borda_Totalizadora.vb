''' <summary>A borda que marca no layout a faixa dos totais, impressa depois das repetições.</summary>
Public Class JaltaRioLayoutConfiguravelItem_Borda_Totalizadora
    Inherits JaltaRioLayoutConfiguravelItem_Borda
End Class
