''' <summary>
''' Exposes a public, settable Tela_Pai property holding a Tela_Transferencia_Entre_Filiais; nothing
''' in this class assigns it.
''' </summary>
Public Class UC_Transferencia_Filiais_Efetivar

    Public Property Tela_Pai As Tela_Transferencia_Entre_Filiais

End Class
