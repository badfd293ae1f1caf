''' <summary>
''' Um campo posto no layout de impressão (JaltaRioLayoutConfiguravel): a posição em linhas e colunas
''' de caractere, o tamanho, o campo do banco que imprime e a fonte com que sai.
''' </summary>
Public Class JaltaRioLayoutConfiguravelItem
    Inherits ListBoxItem

    Public Shared ReadOnly Linha_InicioProperty As DependencyProperty = DependencyProperty.Register("Linha_Inicio", GetType(Integer), GetType(JaltaRioLayoutConfiguravelItem), New PropertyMetadata(0, AddressOf Posicao_Mudou))
    Public Shared ReadOnly Coluna_InicioProperty As DependencyProperty = DependencyProperty.Register("Coluna_Inicio", GetType(Integer), GetType(JaltaRioLayoutConfiguravelItem), New PropertyMetadata(0, AddressOf Posicao_Mudou))
    Public Shared ReadOnly LarguraProperty As DependencyProperty = DependencyProperty.Register("Largura", GetType(Integer), GetType(JaltaRioLayoutConfiguravelItem), New PropertyMetadata(1, AddressOf Posicao_Mudou))
    Public Shared ReadOnly AlturaProperty As DependencyProperty = DependencyProperty.Register("Altura", GetType(Integer), GetType(JaltaRioLayoutConfiguravelItem), New PropertyMetadata(1, AddressOf Posicao_Mudou))

    Public Property Linha_Inicio As Integer
        Get
            Return CInt(GetValue(Linha_InicioProperty))
        End Get
        Set(value As Integer)
            SetValue(Linha_InicioProperty, value)
        End Set
    End Property

    Public Property Coluna_Inicio As Integer
        Get
            Return CInt(GetValue(Coluna_InicioProperty))
        End Get
        Set(value As Integer)
            SetValue(Coluna_InicioProperty, value)
        End Set
    End Property

    ''' <summary>Largura em colunas.</summary>
    Public Property Largura As Integer
        Get
            Return CInt(GetValue(LarguraProperty))
        End Get
        Set(value As Integer)
            SetValue(LarguraProperty, value)
        End Set
    End Property

    ''' <summary>Altura em linhas.</summary>
    Public Property Altura As Integer
        Get
            Return CInt(GetValue(AlturaProperty))
        End Get
        Set(value As Integer)
            SetValue(AlturaProperty, value)
        End Set
    End Property

    ''' <summary>Maior altura e largura que o campo pode ter (0 = sem limite).</summary>
    Public Property Altura_Maxima As Integer
    Public Property Largura_Maxima As Integer
    Public Property Nome_Campo_Banco As String
    Public Property Tabela_Banco As String
    Public Property Grupo_Layout As String
    Public Property Fonte_Real_Matricial As String
    Public Property Tamanho_Fonte As Double
    Public Property Negrito As Boolean
    Public Property Italico As Boolean
    Public Property Fonte_Invertida As Boolean
    ''' <summary>Rotação do texto em graus (0, 90, 180, 270).</summary>
    Public Property Angulo As Integer

    ''' <summary>Tamanho de uma célula (coluna x linha) do layout em que o campo está.</summary>
    Friend Property Celula As Size = New Size(8, 16)

    Private Shared Sub Posicao_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        CType(d, JaltaRioLayoutConfiguravelItem).Posicionar()
    End Sub

    ''' <summary>Põe o campo na posição e no tamanho das células dele.</summary>
    Friend Sub Posicionar()
        Canvas.SetLeft(Me, Coluna_Inicio * Celula.Width)
        Canvas.SetTop(Me, Linha_Inicio * Celula.Height)
        Width = Math.Max(1, Largura) * Celula.Width
        Height = Math.Max(1, Altura) * Celula.Height
    End Sub

    ''' <summary>Um campo igual a este (para duplicar linhas).</summary>
    Public Overridable Function Copiar() As JaltaRioLayoutConfiguravelItem
        Dim Copia As JaltaRioLayoutConfiguravelItem = CType(Activator.CreateInstance(GetType(JaltaRioLayoutConfiguravelItem)), JaltaRioLayoutConfiguravelItem)
        Copiar_Para(Copia)
        Return Copia
    End Function

    Protected Sub Copiar_Para(Copia As JaltaRioLayoutConfiguravelItem)
        Copia.Linha_Inicio = Linha_Inicio : Copia.Coluna_Inicio = Coluna_Inicio : Copia.Largura = Largura : Copia.Altura = Altura
        Copia.Altura_Maxima = Altura_Maxima : Copia.Largura_Maxima = Largura_Maxima
        Copia.Nome_Campo_Banco = Nome_Campo_Banco : Copia.Tabela_Banco = Tabela_Banco : Copia.Grupo_Layout = Grupo_Layout
        Copia.Fonte_Real_Matricial = Fonte_Real_Matricial : Copia.Tamanho_Fonte = Tamanho_Fonte
        Copia.Negrito = Negrito : Copia.Italico = Italico : Copia.Fonte_Invertida = Fonte_Invertida : Copia.Angulo = Angulo
        Copia.Background = Background : Copia.Foreground = Foreground
        Dim Texto As TextBlock = TryCast(Content, TextBlock)
        If Texto IsNot Nothing Then
            Copia.Content = New TextBlock With {.Text = Texto.Text, .FontSize = Texto.FontSize, .FontFamily = Texto.FontFamily, .FontWeight = Texto.FontWeight, .FontStyle = Texto.FontStyle, .LayoutTransform = Texto.LayoutTransform}
        End If
    End Sub

End Class
