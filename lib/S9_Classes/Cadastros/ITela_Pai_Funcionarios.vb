''' <summary>The screen of the employee area the employee screens are placed in: they read its controller.</summary>
Public Interface ITela_Pai_Funcionarios
    Inherits ITela_Pai

    ReadOnly Property Controlador As Classe_Pessoas_Funcionarios

End Interface
