Imports System.Windows
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classes
Imports S9_Utilitarios_Dados

Public Class Tela_Informacoes_Sistema_BD
    Inherits JaltaRioTela_Acoplavel

    Dim _Controlador As Classe_Informacoes_Sistema_BD
    ''' <summary>
    ''' Passed to Arquivos_Ajuda.Abrir_Ajuda on F1 to choose which help opens for this screen.
    ''' </summary>
    Public Property Tela_Enum As Enumerador.Tela_Origem_Logs = 70

    Sub New()

        ' Esta chamada é exigida pelo Windows Presentation Foundation (WPF) Designer.
        InitializeComponent()

        ' Conectando ao Controlador
        _Controlador = New Classe_Informacoes_Sistema_BD

        ' Contexto de Dados
        Me.DataContext = _Controlador
    End Sub

    Private Sub Tela_Informacoes_Sistema_BD_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' WPF raises Loaded again each time the screen re-enters the visual tree; Static here is
        ' per instance, so only the first pass continues.
        Static Ja_Carregado As Boolean
        If Ja_Carregado = True Then Exit Sub ' Tela já possui o Recurso Carregado e evita Clonagem de Eventos
        Ja_Carregado = True
    End Sub

    Private Sub Tela_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Marked handled up front; Case Else clears it so other keys keep routing.
        e.Handled = True

        Select Case e.Key
            Case Key.F1 ' Ajuda
                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)

            Case Key.Escape ' Fechar Tela
                Fechar(False)

            Case Else
                e.Handled = False
        End Select
    End Sub

End Class
