' Moves keyboard focus to the first focusable element after the window when it is first loaded, so
' the user can type without clicking first.
Imports System.Data.Entity
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports JaltaRio_Classe_Dados
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports JaltaRio_Funcoes.Arvore_Visual
Imports S9_Ambiente
Imports S9_Ambiente.Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Recursos

Public Class Tela_Meta_Vendas_Relatorio

    Private Sub Tela_Meta_Vendas_Relatorio_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Static local keeps its value per window instance, so focus moves only on the first
        ' Loaded event and not on any later one.
        Static Foco_Setado As Boolean = False
        If Foco_Setado Then Exit Sub
        Foco_Setado = True
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

End Class
