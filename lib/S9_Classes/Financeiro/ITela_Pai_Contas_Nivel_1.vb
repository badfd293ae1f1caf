''' <summary>
''' The screen the level 1, 2 and 3 plan of accounts pieces are placed in: they read its controller.
''' </summary>
Public Interface ITela_Pai_Contas_Nivel_1

    ReadOnly Property Controlador As Object

End Interface
