' Collects a sequence number and reports it through events: Concluido carries Sequencia_Digitada
' when confirmed by OK, F12 or Enter, and Fechar signals cancellation by the cancel button or
' Escape.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Classes
Imports S9_Classe_Dados
Imports JaltaRio_Classe_Dados
Imports S9_Funcoes
Imports S9_Ambiente
Imports S9_Ambiente.Ambiente
Public Class UC_Movimento_Prod_Serv_Cabecalho_Editar_Linha

    Event Concluido(ByVal Numero As Integer)
    Event Fechar()

    ''' <summary>
    ''' Assigning Nothing gives the Integer default, so this starts at 0.
    ''' </summary>
    Public Property Sequencia_Digitada As Integer = Nothing

    Public Sub New()

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().
        Me.DataContext = Me

    End Sub

    Private Sub B_OK_Click() Handles B_OK.Click

        RaiseEvent Concluido(Sequencia_Digitada)

    End Sub


    Private Sub B_Cancelar_Click() Handles B_Cancelar.Click

        RaiseEvent Fechar()

    End Sub

    Private Sub Tela_Movimento_Ordem_Servico_Retorna_Sequencia_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Only the Case Else branch clears this, so F12 and Escape stop here.
        e.Handled = True

        Select Case e.Key
            Case Key.F12
                ' Focus moves to OK before the event is raised, as on the Enter path.
                B_OK.Focus()
                Call B_OK_Click()
            Case Key.Escape
                Call B_Cancelar_Click()
            Case Else
                e.Handled = False
        End Select

    End Sub

    Private Sub Tela_Movimento_Ordem_Servico_Retorna_Sequencia_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

    End Sub

    Private Sub Texto_Sequencia_OS_KeyDown(sender As Object, e As KeyEventArgs) Handles Texto_Sequencia_OS.KeyDown
        ' Enter confirms only for non-blank text that IsNumeric accepts; "abc" does nothing.
        If Texto_Sequencia_OS.Text.Trim.Length > 0 And IsNumeric(Texto_Sequencia_OS.Text) Then
            If e.Key = Key.Enter Then
                B_OK.Focus()
                Call B_OK_Click()
            End If
        End If
    End Sub

End Class
