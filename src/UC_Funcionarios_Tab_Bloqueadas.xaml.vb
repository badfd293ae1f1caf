Imports System.Windows.Threading

''' <summary>
''' Tab of the employees screen with the price tables blocked for the employee (the employee
''' controller's Controlador_Tab_Bloqueadas list). Mostra_Balao shows, for a few seconds, what a
''' blocked table means.
''' </summary>
Public Class UC_Funcionarios_Tab_Bloqueadas

    Public Property Tela_Pai As FrameworkElement

    Private ReadOnly _Tempo_Balao As New DispatcherTimer With {.Interval = TimeSpan.FromSeconds(5)}

    Public Sub New()

        InitializeComponent()

        AddHandler _Tempo_Balao.Tick, Sub()
                                          _Tempo_Balao.Stop()
                                          Balao.Visibility = Visibility.Collapsed
                                      End Sub

    End Sub

    Public Sub Mostra_Balao()
        Balao.Visibility = Visibility.Visible
        _Tempo_Balao.Stop()
        _Tempo_Balao.Start()
    End Sub

End Class
