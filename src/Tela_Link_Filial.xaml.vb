Imports System.Windows
Imports System.Windows.Input

Public Class Tela_Link_Filial
    Private _Controlador As New S9_Classes.Classe_Link_Filial
    Private _Ordem As Integer
    Public Event Fechou_Tela()

    Public Sub New(Ordem As Integer, Optional Habilita_Botoes As Boolean = True)

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        Grid_Foco.Focus()
        _Ordem = Ordem
        _Controlador.Habilita_Botoes = Habilita_Botoes

        ' Adicione qualquer inicialização após a chamada InitializeComponent().
    End Sub

    ''' <summary>
    ''' With this constructor _Ordem stays 0, so nothing loads until Carregar_Ordem is called.
    ''' </summary>
    Public Sub New()

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().
    End Sub

    ''' <summary>
    ''' Can be called again to switch the record shown. The DataContext is reassigned after each
    ''' lookup.
    ''' </summary>
    Public Sub Carregar_Ordem(Ordem As Integer)
        _Ordem = Ordem
        _Controlador.Acha1(Function(F) F.Ordem = _Ordem)
        Me.DataContext = _Controlador
    End Sub

    Private Sub Tela_Carregada() Handles Me.Loaded
        ' An order of 0 means no record to load.
        If _Ordem <> 0 Then
            Carregar_Ordem(_Ordem)
        End If

        Grid_Foco.Focus()
    End Sub

    Private Sub B_Voltar_Click(sender As Object, e As RoutedEventArgs) Handles B_Voltar.Click
        ' Fechou_Tela is raised only through the callback handed to Ocultar_Tela.
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() RaiseEvent Fechou_Tela(), False, Nothing)
    End Sub

    Private Sub Tela_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown


        ' Escape is marked handled after closing, so it does not bubble to parent elements.
        Select Case e.Key
            Case Key.Escape
                If B_Voltar.IsEnabled Then
                    B_Voltar_Click(Nothing, Nothing)
                    e.Handled = True
                End If
            Case Else
                e.Handled = False
        End Select
    End Sub
End Class
