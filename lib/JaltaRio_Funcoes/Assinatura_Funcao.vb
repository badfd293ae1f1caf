''' <summary>
''' A routine with no arguments and no result, such as the searches a screen runs on a worker
''' thread through Chama_Funcao_Assync.
''' </summary>
Public Delegate Sub Assinatura_Funcao()
