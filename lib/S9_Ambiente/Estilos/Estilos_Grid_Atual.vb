''' <summary>The style set of the module screens, read through Ambiente.Estilos_Grid.</summary>
Public Class Estilos_Grid_Atual

    Public ReadOnly Property Estilos_Modulo As New Estilos_Modulo

End Class
