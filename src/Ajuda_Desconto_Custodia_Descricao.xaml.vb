Imports System.Windows

''' <summary>
''' Help popup with no code of its own; its text is in the paired XAML.
''' </summary>
Public Class Ajuda_Desconto_Custodia_Descricao
    Inherits JaltaRioControls.JaltaRioPopup

End Class
