''' <summary>Handler of Clicou_Lupa (the search of a field), typed so handlers taking Clicou_LupaEventArgs bind under Option Strict On.</summary>
Public Delegate Sub Clicou_LupaEventHandler(sender As Object, e As Clicou_LupaEventArgs)
