''' <summary>
''' A notice of the notices board (Classe_Quadro_Avisos): Atualizar_Aviso queries again what it warns about and
''' Quantidade_Aviso counts what the last query found. Handles_Mensagens re-queries a notice through it.
''' </summary>
Public Interface IClasse_Aviso
    Function Atualizar_Aviso() As Task
    ReadOnly Property Quantidade_Aviso As Integer
End Interface
