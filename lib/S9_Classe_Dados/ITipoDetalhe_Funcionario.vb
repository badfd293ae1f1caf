''' <summary>
''' A permission row of an employee, as the permission screens list it.
''' </summary>
Public Interface ITipoDetalhe_Funcionario

    Property Ordem_Funcionario As Integer

    ''' <summary>True for the row that belongs to the employee being edited.</summary>
    Property Dono As Boolean

End Interface
