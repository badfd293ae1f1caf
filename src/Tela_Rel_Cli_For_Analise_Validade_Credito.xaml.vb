' Code-behind for a WPF report screen whose data context is a Classe_Cli_For_Analise_Credito
' controller created along with the window. The Ctrl+P shortcut and the print button lead into the
' same click routine. The first Loaded event moves focus to the report-type combo. Picking a date
' in dtp_Ate clears any messages left on dtp_De.
#Region "Imports"

Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input

#End Region

Public Class Tela_Rel_Cli_For_Analise_Validade_Credito

#Region "Atributos"

    Inherits JaltaRioControls.JaltaRioTela_Acoplavel
    Implements INotifyPropertyChanged

#End Region

#Region "Propriedades"

    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Created with the window and made the DataContext in the constructor; WithEvents lets this
    ''' class handle its events through Handles clauses.
    ''' </summary>
    Public WithEvents Controlador As New S9_Classes.Classe_Cli_For_Analise_Credito

#End Region

#Region "Construtores"

    ''' <summary>
    ''' Controlador becomes the binding source only after InitializeComponent has built the XAML
    ''' elements.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        DataContext = Controlador

    End Sub

#End Region

#Region "Rotinas"

#Region "Eventos"

    ''' <summary>
    ''' This parameterless handler passes the button and fresh event args to the two-argument
    ''' btnImprimir_Click, so the click and the Ctrl+P shortcut run the same routine.
    ''' </summary>
    Private Async Sub btnImprimir_Click() Handles btnImprimir.Click

        'Executar Relatório: the search, log and report of the screen's other piece.
        btnImprimir_Click(btnImprimir, New RoutedEventArgs())

    End Sub

    Private Sub Tela_Rel_Cli_For_Analise_Validade_Credito_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles MyBase.KeyDown

        ' Keys are marked handled up front; each branch that is not a shortcut sets this back to
        ' False so the key still reaches the focused control.
        e.Handled = True

        'Definir variáveis para os atalhos
        Dim C_ctrl = ((Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control)

        'Verificar se a tecla pressionada é de atalho
        Select Case e.Key

            Case Key.P 'Imprimir
                If C_ctrl Then
                    ' A plain P, or Ctrl+P while the button is disabled, does nothing here, so
                    ' printing cannot start while the button is off.
                    If Me.btnImprimir.IsEnabled = True Then Me.btnImprimir_Click()
                Else
                    e.Handled = False
                End If

            Case Key.Escape 'Fechar
                ' Escape is always consumed, whatever has focus.
                Me.Botoes_Controle_Tela.Fechar()


            Case Else
                e.Handled = False
        End Select

    End Sub

    Private Sub Tela_Rel_Cli_For_Analise_Validade_Credito_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded

        ' Static keeps this flag across calls, because Loaded can fire again when the element is
        ' re-added to the visual tree, and focus should move only the first time.
        Static _loadHandled As Boolean = False
        If _loadHandled Then Exit Sub
        _loadHandled = True
        Me.cbo_Tipo_Relatorio.Focus()

    End Sub

#End Region

#Region "Validação"

    Private Sub dtp_Ate_Data_Selecionada_Changed(sender As Object, e As RoutedEventArgs) Handles dtp_Ate.Data_Selecionada_Changed

        ' Both messages on dtp_De are cleared only when it shows an error, so a warning on its own
        ' stays.
        If Not String.IsNullOrEmpty(DirectCast(Me.dtp_De, JaltaRioControls.JaltaRioTextBox).Mensagem_Erro) Then
            DirectCast(Me.dtp_De, JaltaRioControls.JaltaRioTextBox).Mensagem_Erro = String.Empty
            DirectCast(Me.dtp_De, JaltaRioControls.JaltaRioTextBox).Mensagem_Atencao = String.Empty
        End If

    End Sub


#End Region

#End Region

End Class
