''' <summary>
''' Code-behind window class whose constructor only loads its XAML-defined layout.
''' </summary>
Public Class Ajuda_Logradouro_CEP

  Public Sub New()

    InitializeComponent()

  End Sub
End Class
