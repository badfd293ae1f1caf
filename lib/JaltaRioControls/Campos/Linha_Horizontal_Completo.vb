''' <summary>Linha horizontal que atravessa toda a largura do painel em que está.</summary>
Public Class Linha_Horizontal_Completo
    Inherits Separator

    Public Sub New()
        HorizontalAlignment = HorizontalAlignment.Stretch
    End Sub

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    #End Region

End Class
