' Stand-in for TXTextControl.ImageCollection (TX Text Control): the pictures of a TextControl; Add places one at the
' caret.
Public Class ImageCollection

    Private ReadOnly _Controle As WPF.TextControl

    Friend Sub New(Controle As WPF.TextControl)
        _Controle = Controle
    End Sub

    Public Function Add(Imagem As Image) As Boolean
        Dim Fonte = Imagem.Fonte()
        Dim Figura As New System.Windows.Controls.Image With {.Source = Fonte, .Width = Fonte.Width, .Height = Fonte.Height, .Stretch = Stretch.Uniform}
        Dim Posicao = _Controle.CaretPosition.GetInsertionPosition(LogicalDirection.Forward)
        Dim Recipiente As New InlineUIContainer(Figura, Posicao)
        _Controle.CaretPosition = Recipiente.ElementEnd
        Return True
    End Function

End Class
