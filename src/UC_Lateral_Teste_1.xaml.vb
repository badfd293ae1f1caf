' A side-panel control whose print-menu click handler looks up which menu item was clicked and
' branches on the name returned.
Imports System.Windows.Controls
Imports S9_Funcoes

Public Class UC_Lateral_Teste_1

#Region " Construtor "

    Public Sub New()

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

    End Sub

#End Region

    Private Sub Menu_Imprimir_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        ' OriginalSource must be a JaltaRioMenuItem, or CType throws an InvalidCastException.
        Select Case Funcoes.Menus.Retorna_Menu_Clicado(CType(e.OriginalSource, JaltaRioControls.JaltaRioMenuItem))
            Case "EMITE_BOLETOS_LASER"

        End Select

    End Sub

End Class
