' A user control for TEF card settings that keeps a reference to its parent card screen and a
' card-administrator controller. Assigning the parent screen also takes that screen's controller.
' A help button opens a popup, and a checkbox expands or collapses an example panel.
Imports S9_Classes
Imports JaltaRioControls
Imports System.Windows.Controls.Primitives

Public Class UC_Cartoes_TEF

#Region "Variaveis"
    Private _Tela_Pai As Tela_Cartoes

    Private _Controlador As Classe_Administradora_Cartoes

#End Region

#Region "Propriedades"
    Public Property Tela_Pai As Tela_Cartoes
        Set(ByVal value As Tela_Cartoes)
            _Tela_Pai = value

            ' This replaces any controller set earlier through Controlador. A Nothing parent
            ' throws NullReferenceException here.
            _Controlador = _Tela_Pai.Controlador
        End Set
        Get
            Return _Tela_Pai
        End Get
    End Property

    Public Property Controlador As Classe_Administradora_Cartoes
        Set(ByVal value As Classe_Administradora_Cartoes)
            _Controlador = value
        End Set
        Get
            Return _Controlador
        End Get
    End Property

#End Region

#Region "Eventos"

    Private dfw As Ajuda_Config_Cartao_Cartoes
    Private Sub B_Ajuda_Config_Cartao_MouseUp(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Config_Cartao.MouseUp
        ' A new popup is built only when none exists or the previous one is deactivated, so clicks
        ' while it is showing open nothing more.
        If dfw Is Nothing OrElse dfw.Situacao = JaltaRioPopup_Situacao.Desativado Then
            dfw = New Ajuda_Config_Cartao_Cartoes
            dfw.Mostrar(Me, B_Ajuda_Config_Cartao)
        End If
    End Sub
#End Region

    Private Sub Usar_Config_Cartao_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Usar_Config_Cartao.Checked
        ' The expander is changed only while it has no content.
        If Exemplo_Config.Content Is Nothing Then
            Exemplo_Config.IsExpanded = True
        End If

    End Sub

    Private Sub Usar_Config_Cartao_Unchecked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Usar_Config_Cartao.Unchecked
        If Exemplo_Config.Content Is Nothing Then
            Exemplo_Config.IsExpanded = False
        End If
    End Sub
End Class
