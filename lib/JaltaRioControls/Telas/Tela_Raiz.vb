''' <summary>
''' Outer grid of a screen: holds the screen itself (Tela_Em_Si) and whatever is shown over it (dialogs, nested
''' screens, the progress list of Barra_Progresso).
''' </summary>
Public Class Tela_Raiz
    Inherits Grid

    Public Shared ReadOnly IDProperty As DependencyProperty = DependencyProperty.Register("ID", GetType(String), GetType(Tela_Raiz))
    Public Shared ReadOnly Tipo_Tela_RaizProperty As DependencyProperty = DependencyProperty.Register("Tipo_Tela_Raiz", GetType(String), GetType(Tela_Raiz))
    Public Shared ReadOnly Painel_Principal_DestacadoProperty As DependencyProperty = DependencyProperty.Register("Painel_Principal_Destacado", GetType(Boolean), GetType(Tela_Raiz), New PropertyMetadata(False))
    Public Shared ReadOnly Visibilidade_Barra_TituloProperty As DependencyProperty = DependencyProperty.Register("Visibilidade_Barra_Titulo", GetType(Visibility), GetType(Tela_Raiz), New PropertyMetadata(Visibility.Visible))

    Private _Barra_Progresso As JaltaRioBarra_Progresso

    Public Property ID As String
        Get
            Return CStr(GetValue(IDProperty))
        End Get
        Set(value As String)
            SetValue(IDProperty, value)
        End Set
    End Property

    Public Property Tipo_Tela_Raiz As String
        Get
            Return CStr(GetValue(Tipo_Tela_RaizProperty))
        End Get
        Set(value As String)
            SetValue(Tipo_Tela_RaizProperty, value)
        End Set
    End Property

    Public Property Painel_Principal_Destacado As Boolean
        Get
            Return CBool(GetValue(Painel_Principal_DestacadoProperty))
        End Get
        Set(value As Boolean)
            SetValue(Painel_Principal_DestacadoProperty, value)
        End Set
    End Property

    Public Property Visibilidade_Barra_Titulo As Visibility
        Get
            Return CType(GetValue(Visibilidade_Barra_TituloProperty), Visibility)
        End Get
        Set(value As Visibility)
            SetValue(Visibilidade_Barra_TituloProperty, value)
        End Set
    End Property

    ''' <summary>The list of running tasks shown over the top of the screen; created on first use.</summary>
    Public ReadOnly Property Barra_Progresso As JaltaRioBarra_Progresso
        Get
            If _Barra_Progresso Is Nothing Then
                _Barra_Progresso = New JaltaRioBarra_Progresso()
                If RowDefinitions.Count > 1 Then Grid.SetRowSpan(_Barra_Progresso, RowDefinitions.Count)
                If ColumnDefinitions.Count > 1 Then Grid.SetColumnSpan(_Barra_Progresso, ColumnDefinitions.Count)
                Panel.SetZIndex(_Barra_Progresso, Integer.MaxValue)
                Children.Add(_Barra_Progresso)
            End If
            Return _Barra_Progresso
        End Get
    End Property

End Class
