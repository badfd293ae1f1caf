''' <summary>The screen the bank accounts' list piece is placed in: it reads its controller.</summary>
Public Interface ITela_Pai_Contas_Bancarias

    ReadOnly Property Controlador As Object

End Interface
