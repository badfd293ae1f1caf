' Collects the DAV_OS detail data for a movement in a dockable panel whose DataContext is the
' panel itself. A dirty checker watches the panel content and enables OK only while it reports a
' change. OK requires DAV_OS_Detalhe1 to be non-blank, then raises Gravou and hides the panel;
' Cancel raises Cancelou and hides it. Any error is shown in a dialog and the panel stays open.
Imports System.Windows
Imports S9_DirtyChecker
Imports S9_Classes

Public Class UC_Movimento_Dados_DAV_OS
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    Public Event Gravou()
    Public Event Cancelou()

    WithEvents _DChecker As New DirtyChecker()

    Public Property Configuracao() As Classe_Configuracoes_Gerais_Ordem_Servico

    Public Property Controlador_DAV As Classe_Movimento_DAV

#Region "Construtores"

    Public Sub New(Controlador_DAV As Classe_Movimento_DAV)
        ' Esta chamada é exigida pelo Windows Form Designer.
        InitializeComponent()
        _DChecker.Container = Tela_Em_Si

        _DChecker.Forcar_Carregar()
        Configuracao = New Classe_Configuracoes_Gerais_Ordem_Servico

        Me.Controlador_DAV = Controlador_DAV
        ' Binding to the control itself lets the XAML reach both Configuracao and Controlador_DAV.
        DataContext = Me
    End Sub

#End Region

#Region "Métodos"
    Private Sub B_Ok_Click(sender As Object, e As RoutedEventArgs) Handles B_Ok.Click
        Try

            If String.IsNullOrWhiteSpace(Controlador_DAV.Linha.DAV_OS_Detalhe1) Then
                ' A fresh settings object supplies the field label used in the message.
                Configuracao = New Classe_Configuracoes_Gerais_Ordem_Servico

                Throw New Exception("O campo " & Configuracao.NOME_DETALHE1 & " é obrigatório.")

            End If

            ' Gravou is raised only after the check passes. An exception thrown by a handler is
            ' also caught and shown, and the panel then stays open.
            RaiseEvent Gravou()

            S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True)

        Catch ex As Exception
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message)
        End Try
    End Sub

    Private Sub B_Cancelar_Click(sender As Object, e As RoutedEventArgs) Handles B_Cancelar.Click
        RaiseEvent Cancelou()
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True)
    End Sub

    Private Sub _DChecker_DirtyChanged(sender As System.Windows.DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        B_Ok.IsEnabled = e.Dirty
    End Sub
#End Region

End Class
