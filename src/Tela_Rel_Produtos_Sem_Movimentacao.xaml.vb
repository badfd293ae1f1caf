' Report screen whose data bindings read from a report controller, while its filter fields live in
' a user control held by Slider_Relatorio. Printing first asks that control to validate its
' required fields, stops on any message, otherwise prints and then switches the slider to a help
' page. Ctrl+P goes through the same print handler, but only while B_Imprimir is enabled, and
' Escape hides the screen. The first Loaded event puts focus on Busca_Filial; later loads leave
' focus alone.
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Utilitarios_Dados
Imports S9_Classe_Dados
Imports JaltaRioControls
Imports S9_Ambiente.Ambiente
Imports S9_Funcoes.Dialogo
Imports S9_Funcoes
Imports S9_Classes
Imports System.Windows

Public Class Tela_Rel_Produtos_Sem_Movimentacao
    Inherits JaltaRioTela_Acoplavel

    ''' <summary>
    ''' Set as DataContext in the constructor, so bindings resolve against this controller;
    ''' WithEvents lets handlers be attached to its events.
    ''' </summary>
    Public WithEvents Controlador As New Classe_Produtos_Sem_Movimentacao_Relatorio

    Private _UC_Rel_Produtos_Sem_Movimentacao_Geral As UC_Rel_Produtos_Sem_Movimentacao_Geral
    Public ReadOnly Property UC_Rel_Produtos_Sem_Movimentacao_Geral() As UC_Rel_Produtos_Sem_Movimentacao_Geral
        Get
            Return _UC_Rel_Produtos_Sem_Movimentacao_Geral
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
        ' Must follow InitializeComponent, which is what creates Slider_Relatorio.
        _UC_Rel_Produtos_Sem_Movimentacao_Geral = Slider_Relatorio.Retorna_UserControl(Of UC_Rel_Produtos_Sem_Movimentacao_Geral)()
        DataContext = Controlador


    End Sub

    Private Async Sub B_Imprimir_Click() Handles B_Imprimir.Click

        Dim msg_erro = _UC_Rel_Produtos_Sem_Movimentacao_Geral.Valida_Campos_Obrigatorios

        ' A message means validation failed: it is shown in a small modal dialog and nothing is
        ' printed.
        If msg_erro IsNot vbNullString Then
            Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", msg_erro, Nothing, Nothing, False, , Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, Null_CallBack_Opcional)
            Exit Sub
        End If

        ' The fields checked once, the report is printed (Ctrl+P comes here too), then the mark-inactive page shows.
        Await _Btn_Imprimir_Click()
        ' The help page comes from the same slider as the filter control and is then selected
        ' there.
        Dim tela_ajuda = Slider_Relatorio.Retorna_UserControl(Of Ajuda_Marcar_Produtos_Como_Inativos)
        Slider_Relatorio.Seleciona_UserControl(tela_ajuda, Nothing)

    End Sub
    Private Sub Tela_Rel_Produtos_Sem_Movimentacao_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles Me.KeyDown

        ' Marked handled first; branches that don't act on the key set it back so the key keeps
        ' routing, while Ctrl+P with a disabled button stays swallowed.
        e.Handled = True
        ' Masked with Control, so Ctrl+Shift+P also counts as Ctrl+P.
        Dim Keyboard_Ctrl_Pressed As Boolean = ((Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control)

        Select Case e.Key
            Case Key.P
                If Keyboard_Ctrl_Pressed Then
                    ' Called directly as an Async Sub, so it can't be awaited; validation and the
                    ' dialog still run.
                    If B_Imprimir.IsEnabled Then B_Imprimir_Click()
                Else
                    e.Handled = False
                End If

            Case Key.Escape

                Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)

            Case Else
                e.Handled = False

        End Select


    End Sub

    Private Sub Tela_Rel_Produtos_Sem_Movimentacao_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Static local in an instance method, so the flag is per screen and makes focus apply only
        ' on the first Loaded.
        Static _focusApplied As Boolean = False

        If _focusApplied Then Exit Sub
        _focusApplied = True

        Me._UC_Rel_Produtos_Sem_Movimentacao_Geral.Busca_Filial.Focus()

    End Sub

End Class
