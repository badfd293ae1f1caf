''' <summary>The base of the helper classes a screen keeps for its controls (the nested Controles_* class of a report screen inherits it).</summary>
Public Class Componentes_Padrao_Cls
End Class
