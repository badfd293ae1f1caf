''' <summary>
''' Pincéis de cor compartilhados, lidos pelas telas por binding estático (Path=(ColorBrushs.X)).
''' </summary>
Public Class ColorBrushs

    Private Shared _CorBordaFonte As Brush
    Private Shared _Corvermelho As Brush

    ''' <summary>Cor das bordas e fontes escuras.</summary>
    Public Shared ReadOnly Property CorBordaFonte As Brush
        Get
            If _CorBordaFonte Is Nothing Then _CorBordaFonte = Congelado(Color.FromRgb(&H33, &H33, &H33))
            Return _CorBordaFonte
        End Get
    End Property

    ''' <summary>Vermelho das marcas de erro.</summary>
    Public Shared ReadOnly Property Corvermelho As Brush
        Get
            If _Corvermelho Is Nothing Then _Corvermelho = Congelado(Color.FromRgb(&HE5, &H39, &H35))
            Return _Corvermelho
        End Get
    End Property

    Private Shared Function Congelado(Cor As Color) As Brush
        Dim Pincel As New SolidColorBrush(Cor)
        Pincel.Freeze()
        Return Pincel
    End Function

End Class
