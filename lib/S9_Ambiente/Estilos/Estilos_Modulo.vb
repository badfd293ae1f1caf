''' <summary>The styles of the current module's screens.</summary>
Public Class Estilos_Modulo

    Public ReadOnly Property Controle_Principal As New Estilos_Controle_Principal

End Class
