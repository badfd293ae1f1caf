' Stand-in for TXTextControl.SectionFormat (TX Text Control): the page layout of a section: A4 paper, upright or laid
' down (Landscape), with one-inch margins.
Public Class SectionFormat

    Private Const Largura_A4 As Double = 793.7
    Private Const Altura_A4 As Double = 1122.5

    Public Property Landscape As Boolean

    ''' <summary>The page size in device-independent pixels.</summary>
    Friend ReadOnly Property Tamanho_Pagina As Size
        Get
            Return If(Landscape, New Size(Altura_A4, Largura_A4), New Size(Largura_A4, Altura_A4))
        End Get
    End Property

    Friend ReadOnly Property Margens As Thickness = New Thickness(96)

End Class
