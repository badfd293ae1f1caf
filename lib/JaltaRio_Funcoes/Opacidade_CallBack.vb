''' <summary>
''' Called when an opacity animation ends.
''' </summary>
Public Delegate Sub Opacidade_CallBack()
