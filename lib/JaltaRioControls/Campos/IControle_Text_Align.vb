''' <summary>
''' Os controles que as telas apontam num aviso (o diálogo volta o foco para eles): campos e botões.
''' </summary>
Public Interface IControle_Text_Align
End Interface
