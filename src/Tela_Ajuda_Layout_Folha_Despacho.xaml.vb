''' <summary>
''' Base type comes from the JaltaRioPopup XAML root; no members added here.
''' </summary>
Public Class Tela_Ajuda_Layout_Folha_Despacho

End Class
