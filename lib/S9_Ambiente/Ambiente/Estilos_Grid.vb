Partial Public Module Ambiente

    ''' <summary>
    ''' The styles the module screens bind by name (Estilos_Modulo.Controle_Principal.Grid_Principal ...), taken
    ''' from the application's style dictionaries; a name they do not define leaves the control's own style.
    ''' </summary>
    Public ReadOnly Property Estilos_Grid As New Estilos_Grid_Atual

End Module
