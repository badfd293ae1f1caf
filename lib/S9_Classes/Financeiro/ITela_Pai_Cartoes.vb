''' <summary>The screen the card administrators' list piece is placed in: it reads its controller.</summary>
Public Interface ITela_Pai_Cartoes

    ReadOnly Property Controlador As Object

End Interface
