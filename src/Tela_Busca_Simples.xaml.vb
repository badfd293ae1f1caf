''' <summary>
''' The base type must stay JaltaRioTela_Acoplavel to match the XAML root element; all layout and
''' bindings live in the markup.
''' </summary>
Public Class Tela_Busca_Simples
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    ''' <summary>The labels of the markup are bound by number to the code's own string table, which the first
    ''' commit does not hold and which is not rebuilt: this table holds none of its texts, so every number gives
    ''' an empty string and those labels stay blank.</summary>
    Public Shared ReadOnly Property Recursos As New Tabela_Recursos

    ''' <summary>Gives Elemento the focus once the screen has finished what it is doing (after the search closes).</summary>
    Public Shared Sub Seta_Objeto_Foco(Elemento As UIElement)
        If Elemento Is Nothing Then Exit Sub
        Elemento.Dispatcher.BeginInvoke(Sub() Elemento.Focus(), Windows.Threading.DispatcherPriority.Input)
    End Sub

    Public Class Tabela_Recursos
        Default Public ReadOnly Property Item(Numero As Integer) As String
            Get
                Return ""
            End Get
        End Property
    End Class
End Class
