''' <summary>
''' A column that shows one image when the row's value is filled (or true) and another when it is empty;
''' MostrarImagemQuandoNulo shows the first image in both cases.
''' </summary>
Public Class JaltaRioDataGridColuna_Image
    Inherits JaltaRioDataGridColumn

    Public Sub New()
        IsReadOnly = True
    End Sub

    Public Shared ReadOnly ImageSourceNaoNuloProperty As DependencyProperty = DependencyProperty.Register("ImageSourceNaoNulo", GetType(ImageSource), GetType(JaltaRioDataGridColuna_Image))

    Public Property ImageSourceNaoNulo As ImageSource
        Get
            Return CType(GetValue(ImageSourceNaoNuloProperty), ImageSource)
        End Get
        Set(value As ImageSource)
            SetValue(ImageSourceNaoNuloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ImageSourceNuloProperty As DependencyProperty = DependencyProperty.Register("ImageSourceNulo", GetType(ImageSource), GetType(JaltaRioDataGridColuna_Image))

    Public Property ImageSourceNulo As ImageSource
        Get
            Return CType(GetValue(ImageSourceNuloProperty), ImageSource)
        End Get
        Set(value As ImageSource)
            SetValue(ImageSourceNuloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MostrarImagemQuandoNuloProperty As DependencyProperty = DependencyProperty.Register("MostrarImagemQuandoNulo", GetType(Boolean), GetType(JaltaRioDataGridColuna_Image))

    Public Property MostrarImagemQuandoNulo As Boolean
        Get
            Return CType(GetValue(MostrarImagemQuandoNuloProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(MostrarImagemQuandoNuloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly StretchDirectionProperty As DependencyProperty = DependencyProperty.Register("StretchDirection", GetType(StretchDirection), GetType(JaltaRioDataGridColuna_Image), New PropertyMetadata(StretchDirection.Both))

    Public Property StretchDirection As StretchDirection
        Get
            Return CType(GetValue(StretchDirectionProperty), StretchDirection)
        End Get
        Set(value As StretchDirection)
            SetValue(StretchDirectionProperty, value)
        End Set
    End Property


    Protected Overrides Function Gerar_Elemento(cell As DataGridCell, dataItem As Object) As FrameworkElement
        Dim Valor = JaltaRioDataGrid_Regras.Ler_Valor(dataItem, Caminho_Valor)
        Dim Preenchido As Boolean = Valor IsNot Nothing AndAlso Not (TypeOf Valor Is Boolean AndAlso Not CBool(Valor)) AndAlso
                                    Not (TypeOf Valor Is String AndAlso CStr(Valor) = "")
        Dim Figura As New Image With {.StretchDirection = StretchDirection, .Stretch = Stretch.Uniform}
        Figura.Source = If(Preenchido OrElse MostrarImagemQuandoNulo, ImageSourceNaoNulo, ImageSourceNulo)
        Return Figura
    End Function

    Protected Overrides Function GenerateEditingElement(cell As DataGridCell, dataItem As Object) As FrameworkElement
        Return GenerateElement(cell, dataItem)
    End Function

End Class
