''' <summary>
''' A permission row of a group of employees, as the permission screens list it.
''' </summary>
Public Interface ITipoDetalhe_Grupo

    Property Ordem_Grupo As Integer

End Interface
