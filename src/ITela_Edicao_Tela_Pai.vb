''' <summary>
''' Contract for an edit screen placed in a screen of its area (ITela_Pai, the employee area's ITela_Pai_Funcionarios
''' ...): Define_Tela_Pai hands it that screen, whose controller it edits.
''' </summary>
Public Interface ITela_Edicao_Tela_Pai

    Sub Define_Tela_Pai(Tela_Pai As S9_Classes.ITela_Pai)

End Interface
