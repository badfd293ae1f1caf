Imports System.Collections.ObjectModel

Namespace Helpers

    ''' <summary>
    ''' Dica que junta vários descritores (teclas de atalho, Ajuda_Teclado) com o Separador:
    ''' "Ctrl + L". ItemRetornado (anexada) diz o que cada descritor mostra.
    ''' </summary>
    Public Class ToolTip_MultiDado
        Inherits ToolTip

        Private ReadOnly _Descritores As New ObservableCollection(Of DependencyObject)

        Public Sub New()
            AddHandler _Descritores.CollectionChanged, Sub() Montar()
        End Sub

        Public Shared ReadOnly SeparadorProperty As DependencyProperty = DependencyProperty.Register("Separador", GetType(String), GetType(ToolTip_MultiDado), New PropertyMetadata(" + ", Sub(d, e) CType(d, ToolTip_MultiDado).Montar()))
        Public Shared ReadOnly ItemRetornadoProperty As DependencyProperty = DependencyProperty.RegisterAttached("ItemRetornado", GetType(Ajuda_Teclado_ItemRetornado), GetType(ToolTip_MultiDado), New PropertyMetadata(Ajuda_Teclado_ItemRetornado.Tecla))

        Public Property Separador As String
            Get
                Return CStr(GetValue(SeparadorProperty))
            End Get
            Set(value As String)
                SetValue(SeparadorProperty, value)
            End Set
        End Property

        Public ReadOnly Property Descritores As ObservableCollection(Of DependencyObject)
            Get
                Return _Descritores
            End Get
        End Property

        Public Shared Function GetItemRetornado(Elemento As DependencyObject) As Ajuda_Teclado_ItemRetornado
            Return CType(Elemento.GetValue(ItemRetornadoProperty), Ajuda_Teclado_ItemRetornado)
        End Function

        Public Shared Sub SetItemRetornado(Elemento As DependencyObject, Valor As Ajuda_Teclado_ItemRetornado)
            Elemento.SetValue(ItemRetornadoProperty, Valor)
        End Sub

        Private Sub Montar()
            Content = String.Join(Separador, _Descritores.Select(Function(d) If(TypeOf d Is Ajuda_Teclado, CType(d, Ajuda_Teclado).Texto(GetItemRetornado(d)), d.ToString())))
        End Sub

    End Class

End Namespace
