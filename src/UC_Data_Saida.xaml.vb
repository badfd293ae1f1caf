' Edits the exit date and time held in a Classe_Movimento_NFe's Dados_Hora_Saida_NFe, and the
' controller is also the binding context. Loading fills both pickers with the current moment. The
' Deixar_Branco box clears and disables them. OK marks the data filled and raises Pressionou_OK
' for the host.
Imports System.Windows


Public Class UC_Data_Saida


    Private _Controlador As S9_Classes.Classe_Movimento_NFe

    Public Sub New(ByVal Controlador As S9_Classes.Classe_Movimento_NFe)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        _Controlador = Controlador

        Me.DataContext = _Controlador

    End Sub

    Public Event Pressionou_OK()

    Private Sub B_Ok_Click() Handles B_Ok.Click

        ' This is set before the event is raised, so handlers already see the data as filled.
        _Controlador.Dados_Hora_Saida_NFe.Preenchido = True

        RaiseEvent Pressionou_OK()

    End Sub

    Private Sub Deixar_Branco_Checked(sender As Object, e As RoutedEventArgs) Handles Deixar_Branco.Checked

        _Controlador.Dados_Hora_Saida_NFe.Data_Saida_Sem_Hora = Nothing
        _Controlador.Dados_Hora_Saida_NFe.Hora_Saida = ""
        Data_Saida.IsEnabled = False
        Hora_Saida.IsEnabled = False

    End Sub

    Private Sub Deixar_Branco_Unchecked(sender As Object, e As RoutedEventArgs) Handles Deixar_Branco.Unchecked

        Data_Saida.IsEnabled = True
        Hora_Saida.IsEnabled = True

        Call Atualiza_data_hora()

    End Sub

    Private Sub Atualiza_data_hora()

        Data_Saida.Data_Selecionada = Now()
        ' Seconds are dropped: at 14:37:52 the picker gets 14:37:00.
        Hora_Saida.Hora_Do_Dia = New TimeSpan(Now.Hour, Now.Minute, 0)
        B_Ok.Focus()

    End Sub

    Private Sub UC_Data_Saida_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Call Atualiza_data_hora()

    End Sub

End Class
