''' <summary>A screen that places edit screens of its area in itself and hands itself to them (Define_Tela_Pai).</summary>
Public Interface ITela_Pai

End Interface
