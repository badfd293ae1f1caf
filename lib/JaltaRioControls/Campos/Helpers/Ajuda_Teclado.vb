Namespace Helpers

    ''' <summary>Uma tecla de um atalho mostrado na dica (ToolTip_MultiDado): ItemEnum é a tecla.</summary>
    Public Class Ajuda_Teclado
        Inherits DependencyObject

        Public Shared ReadOnly ItemEnumProperty As DependencyProperty = DependencyProperty.Register("ItemEnum", GetType(Key), GetType(Ajuda_Teclado), New PropertyMetadata(Key.None))

        Public Property ItemEnum As Key
            Get
                Return CType(GetValue(ItemEnumProperty), Key)
            End Get
            Set(value As Key)
                SetValue(ItemEnumProperty, value)
            End Set
        End Property

        ''' <summary>O nome da tecla como o usuário a vê no teclado ("Ctrl", "Shift", "L" ...).</summary>
        Public Function Texto(Item As Ajuda_Teclado_ItemRetornado) As String
            Select Case ItemEnum
                Case Key.LeftCtrl, Key.RightCtrl : Return "Ctrl"
                Case Key.LeftShift, Key.RightShift : Return "Shift"
                Case Key.LeftAlt, Key.RightAlt : Return "Alt"
                Case Key.Return : Return "Enter"
                Case Key.Escape : Return "Esc"
                Case Key.D0 To Key.D9 : Return CStr(ItemEnum - Key.D0)
                Case Else : Return ItemEnum.ToString()
            End Select
        End Function

    End Class

    ''' <summary>O que um descritor devolve para a dica de ToolTip_MultiDado.</summary>
    Public Enum Ajuda_Teclado_ItemRetornado
        Tecla
    End Enum

End Namespace
