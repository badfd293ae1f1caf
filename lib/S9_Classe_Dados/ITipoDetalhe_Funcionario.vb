''' <summary>
''' A permission row of an employee, as the permission screens list it.
''' </summary>
Public Interface ITipoDetalhe_Funcionario

    Property Dono As Boolean
    Property Ordem_Funcionario As Integer

End Interface
