''' <summary>
''' Code-behind for the ISS user control, declaring no members of its own.
''' </summary>
Public Class UC_Movimento_Verificar_Impostos_XML_ISS

End Class
