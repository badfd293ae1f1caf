Imports System.Windows

Namespace Controles_UC

    ''' <summary>
    ''' The content of a list's small action button (editar, remover ...): the button's name without its PART_ or B_
    ''' prefix, in capitals, as the other buttons of the panels write their text.
    ''' </summary>
    Partial Public Class UC_Botao_Basico

        Public Sub New()
            InitializeComponent()
        End Sub

        Private Sub UC_Botao_Basico_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
            Dim Botao = TryCast(Parent, FrameworkElement)
            If Botao Is Nothing Then Exit Sub
            Dim Nome = Botao.Name
            For Each Prefixo In {"PART_", "B_"}
                If Nome.StartsWith(Prefixo) Then Nome = Nome.Substring(Prefixo.Length)
            Next
            Texto.Text = Nome.Replace("_", " ").ToUpper()
        End Sub

    End Class

End Namespace
