''' <summary>
''' Handler of the Pesquisa_Concluida event of the data classes.
''' </summary>
Public Delegate Sub Pesquisa_ConcluidaEventHandler(sender As Object, e As Pesquisa_ConcluidaEventArgs)
