''' <summary>
''' Class declaration for UC_Contagem_Acertar_Estoque with no members in this file.
''' </summary>
Public Class UC_Contagem_Acertar_Estoque

End Class
