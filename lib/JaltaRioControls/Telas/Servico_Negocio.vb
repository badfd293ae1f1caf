Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' A business service named in a screen header (JaltaRioCabecalho.Servico_Negocio): the class that
''' serves it (Classe) and the text the header shows for it (Descricao).
''' </summary>
Public Class Servico_Negocio
    Inherits ContentControl

    Public Shared ReadOnly ClasseProperty As DependencyProperty = DependencyProperty.Register("Classe", GetType(String), GetType(Servico_Negocio))
    Public Property Classe As String
        Get
            Return CStr(GetValue(ClasseProperty))
        End Get
        Set(value As String)
            SetValue(ClasseProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DescricaoProperty As DependencyProperty = DependencyProperty.Register("Descricao", GetType(String), GetType(Servico_Negocio),
                                                                                               New PropertyMetadata("", AddressOf Descricao_Alterada))
    Public Property Descricao As String
        Get
            Return CStr(GetValue(DescricaoProperty))
        End Get
        Set(value As String)
            SetValue(DescricaoProperty, value)
        End Set
    End Property

    Private Shared Sub Descricao_Alterada(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        DirectCast(d, Servico_Negocio).Content = e.NewValue
    End Sub

End Class
