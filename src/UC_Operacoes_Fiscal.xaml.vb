' Code-behind for a fiscal operations panel: each help button's MouseUp opens its own help popup,
' the first Loaded event puts focus on Modelo_Nota, and the CFPS box filters typed characters. The
' handlers keep their state in Static locals, which persist per panel instance between calls.
Imports System.Xml.Serialization
Imports System.Windows
Imports System.Windows.Input
Imports S9_Funcoes.Funcoes

Public Class UC_Operacoes_Fiscal

#Region "Propriedades"
    Public Property Tela_Pai As Tela_Operacoes

    Private Sub B_Ajuda_Serie_Nota_Scan_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Serie_Nota_Scan.MouseUp
        Static Ajuda_Serie_Nota As Ajuda_Serie_Nota_Scan_Op_Saida

        ' A popup is created and shown only when none exists yet or the previous one is no longer
        ' Aberto, so clicking again while it is open does nothing instead of stacking a second
        ' copy.
        If Ajuda_Serie_Nota Is Nothing OrElse Ajuda_Serie_Nota.Situacao <> JaltaRioControls.JaltaRioPopup_Situacao.Aberto Then
            Ajuda_Serie_Nota = New Ajuda_Serie_Nota_Scan_Op_Saida
            'Centraliza Popup
            Ajuda_Serie_Nota.Mostrar(Me, B_Ajuda_Serie_Nota_Scan, Nothing)
        End If
    End Sub

    Private Sub B_Ajuda_Serie_Nota_Scan_Entrada_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Serie_Nota_Scan_Entrada.MouseUp
        Static Ajuda_Serie_Nota As Ajuda_Serie_Nota_Scan_Op_Entrada

        If Ajuda_Serie_Nota Is Nothing OrElse Ajuda_Serie_Nota.Situacao <> JaltaRioControls.JaltaRioPopup_Situacao.Aberto Then
            Ajuda_Serie_Nota = New Ajuda_Serie_Nota_Scan_Op_Entrada
            'Centraliza Popup
            Ajuda_Serie_Nota.Mostrar(Me, B_Ajuda_Serie_Nota_Scan_Entrada, Nothing)
        End If
    End Sub

    Private Sub B_Ajuda_CFPS_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_CFPS.MouseUp
        Static Ajuda_ As Ajuda_CFPS_Operacoes_Fiscal

        If Ajuda_ Is Nothing OrElse Ajuda_.Situacao <> JaltaRioControls.JaltaRioPopup_Situacao.Aberto Then
            Ajuda_ = New Ajuda_CFPS_Operacoes_Fiscal
            'Centraliza Popup
            Ajuda_.Mostrar(Me, B_Ajuda_CFPS, Nothing)
        End If
    End Sub

    Private Sub B_Ajuda_Dados_Sintegra_Entrada_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Dados_Sintegra_Entrada.MouseUp
        Static Ajuda_ As Ajuda_Dados_Sintegra_Op_Entrada

        If Ajuda_ Is Nothing OrElse Ajuda_.Situacao <> JaltaRioControls.JaltaRioPopup_Situacao.Aberto Then
            Ajuda_ = New Ajuda_Dados_Sintegra_Op_Entrada
            'Centraliza Popup
            Ajuda_.Mostrar(Me, B_Ajuda_Dados_Sintegra, Nothing)
        End If
    End Sub

    Private Sub UC_Operacoes_Fiscal_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Loaded can fire again whenever the panel is re-added to the visual tree, and this flag
        ' limits the initial focus to the first time.
        Static jafoi As Boolean = False

        If jafoi Then Exit Sub

        jafoi = True

        Me.Modelo_Nota.Focus()
    End Sub

    Private Sub CFPS_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles CFPS.PreviewTextInput
        ' When Verifica_Tecla_Integer returns an empty string for the typed text, setting Handled
        ' stops that text from reaching CFPS, so only accepted keystrokes get in.
        If Verifica_Tecla_Integer(e.Text, False) = "" Then e.Handled = True
    End Sub

#End Region

End Class
