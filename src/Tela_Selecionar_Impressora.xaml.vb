' A printer-picker window: the constructor fills a combo with a blank entry followed by the
' installed printer names. F2 and Escape trigger the confirm and back buttons. Closing the window
' leaves the result in Impressora_Selecionada.
Imports System.Windows
Imports System.Windows.Input

''' <summary>
''' Lógica interna para Tela_Selecionar_Impressora.xaml
''' </summary>
Partial Public Class Tela_Selecionar_Impressora
    Inherits Window

#Region "Propriedades"
    ''' <summary>
    ''' Confirm sets this to the combo text and back sets it to String.Empty; it stays Nothing if
    ''' the window is closed another way.
    ''' </summary>
    Public Property Impressora_Selecionada As String
#End Region

#Region "Construtores"
    Public Sub New()
        ' Esta chamada é exigida pelo Designer.
        InitializeComponent()


        ' Adicione quaisquer inicializações após a chamada inicializar-Componente().

        Dim ListaImpressoras As New List(Of String)
        ' The blank first entry lets the combo start with no printer chosen; B_Confirmar_Click
        ' rejects it if it is confirmed.
        ListaImpressoras.Add("")
        For Each Impressora As String In System.Drawing.Printing.PrinterSettings.InstalledPrinters
            ListaImpressoras.Add(Impressora)
        Next

        Me.Combo_Impressoras.ItemsSource = ListaImpressoras


    End Sub
#End Region
#Region "Eventos"
    Private Sub Tela_Selecionar_Impressora_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' The key is marked handled up front so F2 and Escape stop here; Case Else clears the flag
        ' for every other key.
        e.Handled = True
        Select Case e.Key
            Case Key.F2
                ' The shortcut only acts while the button is enabled, so it cannot bypass a
                ' disabled button.
                If B_Confirmar.IsEnabled = True Then
                    B_Confirmar.Focus()
                    B_Confirmar_Click()
                End If
            Case Key.Escape
                If B_Voltar.IsEnabled = True Then
                    B_Voltar.Focus()
                    B_Voltar_Click()
                End If
            Case Else
                e.Handled = False
        End Select
    End Sub
    Private Sub Tela_Selecionar_Impressora_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Moves keyboard focus to the next focusable element so typing and shortcuts work without
        ' a click.
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub
    Private Sub B_Confirmar_Click() Handles B_Confirmar.Click

        ' A blank or empty choice keeps the window open, shows a dialog and sets an error message
        ' on the combo.
        If String.IsNullOrEmpty(Combo_Impressoras.Text) Then
            S9_Funcoes.Dialogo_Modal.Mostrar("Atenção", "Selecione uma impressora.", B_Confirmar)
            Combo_Impressoras.Mensagem_Erro = "Selecione uma impressora."
            Return
        End If

        Impressora_Selecionada = Combo_Impressoras.Text

        Me.Close()
    End Sub


    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        Impressora_Selecionada = String.Empty
        Me.Close()
    End Sub

#End Region

#Region "Funções"
#End Region

End Class
