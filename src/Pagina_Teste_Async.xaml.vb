' Times the controller's Gravar_Lista run on the UI thread and on a pool thread, and appends each
' elapsed millisecond count to a bound list. The control is its own DataContext, so the four lists
' bind by name. Times come from the time of day, so a run crossing midnight gives a negative
' value.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Erros
Imports S9_Ambiente
Imports S9_Ambiente.Ambiente.Banco_Dados
Imports S9_Classes
Imports JaltaRioControls

Public Class UC_Teste_Async
    Inherits JaltaRioTela_Acoplavel

    Public Property LNormal As New ObservableCollection(Of String)
    Public Property LAsync As New ObservableCollection(Of String)
    Public Property LAsync_Multiplo As New ObservableCollection(Of String)
    Public Property LAsyncao As New ObservableCollection(Of String)

    Private WithEvents _Controlador As New S9Classe_Dados(Of Teste)(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)

    Public Sub New()
        MyBase.New
        InitializeComponent()
        Me.DataContext = Me
    End Sub

    Dim I As Integer
    ''' <summary>
    ''' Start time shared with the completion handler; the BNormal and BAsync handlers declare a
    ''' local Inicio that shadows it.
    ''' </summary>
    Dim Inicio As Decimal
    Private Sub Inicializa()
        For I As Integer = 1 To 1000

        Next
    End Sub

    Private Sub BLimpa_Click(sender As Object, e As RoutedEventArgs) Handles BLimpa.Click
        Inicializa()
        MsgBox("Fim")
    End Sub

    Private Sub BNormal_Click(sender As Object, e As RoutedEventArgs) Handles BNormal.Click
        Dim Inicio As Decimal = Now.TimeOfDay.TotalMilliseconds
        _Controlador.Gravar_Lista()
        Dim Fim As Decimal = Now.TimeOfDay.TotalMilliseconds

        ' The Decimal difference becomes text implicitly; for example, 1520.5 - 1500.25 adds
        ' "20.25".
        LNormal.Add(Fim - Inicio)
    End Sub

    Private Async Sub BAsync_Click(ByVal sender As Object, e As RoutedEventArgs) Handles BAsync.Click
        Dim Inicio As Decimal = Now.TimeOfDay.TotalMilliseconds
        ' After the Await, execution resumes on the UI thread, so LAsync is updated there.
        Await Task.Run(Sub() _Controlador.Gravar_Lista())
        Dim Fim As Decimal = Now.TimeOfDay.TotalMilliseconds

        LAsync.Add(Fim - Inicio)
    End Sub

    Private Sub BMultiplo_Click(sender As Object, e As RoutedEventArgs) Handles BMultiplo.Click
        I = 0
        Inicio = Now.TimeOfDay.TotalMilliseconds

    End Sub

    Private Sub _Controlador_Gravar_Lista_Concluido() Handles _Controlador.Gravar_Lista_Concluido
        Dim Fim As Decimal = Now.TimeOfDay.TotalMilliseconds

        ' I = 1 routes to LAsyncao, any other value to LAsync_Multiplo. Elapsed time is measured
        ' from the field Inicio set in BMultiplo_Click, and BeginInvoke places each Add on the UI
        ' thread.
        If I = 1 Then
            Dispatcher.BeginInvoke(Sub() LAsyncao.Add(Fim - Inicio))
        Else
            Dispatcher.BeginInvoke(Sub() LAsync_Multiplo.Add(Fim - Inicio))
        End If
    End Sub
End Class
