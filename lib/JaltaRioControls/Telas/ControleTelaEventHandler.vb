''' <summary>Handler of the routed events of a screen's header (Antes_Fechar, Antes_Acoplar ...).</summary>
Public Delegate Sub ControleTelaEventHandler(sender As Object, e As ControleTelaEventArgs)
