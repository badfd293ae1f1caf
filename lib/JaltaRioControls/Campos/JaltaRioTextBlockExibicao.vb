''' <summary>
''' Texto só para exibir que vira campo editável com duplo clique ou Enter; antes disso avisa
''' Antes_Habilitar_Edicao, em que a tela pode recusar a edição. Exibicao é o texto mostrado.
''' </summary>
Public Class JaltaRioTextBlockExibicao
    Inherits TextBox
    Implements IJaltaRioControleBasico

    Public Event Antes_Habilitar_Edicao(sender As Object, e As JaltaRioTextBlockExibicao_Antes_Habilitar_Edicao)

    Public Sub New()
        IsReadOnly = True
    End Sub

    Public Shared ReadOnly ExibicaoProperty As DependencyProperty = DependencyProperty.Register("Exibicao", GetType(String), GetType(JaltaRioTextBlockExibicao), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, Sub(d, e) CType(d, TextBox).Text = CStr(e.NewValue)))

    Public Property Exibicao As String
        Get
            Return CStr(GetValue(ExibicaoProperty))
        End Get
        Set(value As String)
            SetValue(ExibicaoProperty, value)
        End Set
    End Property

    ''' <summary>Libera a edição, se a tela não recusar.</summary>
    Public Function Habilitar_Edicao() As Boolean
        If Not IsReadOnly Then Return True
        Dim Args As New JaltaRioTextBlockExibicao_Antes_Habilitar_Edicao
        RaiseEvent Antes_Habilitar_Edicao(Me, Args)
        If Args.Cancelar Then Return False
        IsReadOnly = False
        SelectAll()
        Return True
    End Function

    Protected Overrides Sub OnMouseDoubleClick(e As MouseButtonEventArgs)
        MyBase.OnMouseDoubleClick(e)
        Habilitar_Edicao()
    End Sub

    Protected Overrides Sub OnPreviewKeyDown(e As KeyEventArgs)
        If IsReadOnly AndAlso e.Key = Key.Enter Then
            e.Handled = Habilitar_Edicao()
            Return
        End If
        MyBase.OnPreviewKeyDown(e)
    End Sub

    Protected Overrides Sub OnLostKeyboardFocus(e As KeyboardFocusChangedEventArgs)
        MyBase.OnLostKeyboardFocus(e)
        If IsKeyboardFocusWithin OrElse IsReadOnly Then Return
        Exibicao = Text
        IsReadOnly = True
    End Sub

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    #End Region

End Class
