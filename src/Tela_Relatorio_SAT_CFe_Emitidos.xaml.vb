' Screen for printing a report of emitted SAT CF-e documents, whose bindings and report generation
' go through the Classe_Relatorio_Sat_CFe_Emitidos controller. Printing starts from the print
' button or Ctrl+P and runs the controller's Abrir_Relatorio off the UI thread, then shows any
' exception it raises as a dialog inside Tela_Raiz. The branch lookup opens a search screen inside
' Tela_Raiz. When that screen is found, this view grows while the screen is loaded and shrinks
' back to Tela_Raiz's minimum size when it unloads.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports System.Data.Entity
Imports JaltaRioControls

Public Class Tela_Relatorio_SAT_CFe_Emitidos

    ''' <summary>
    ''' The screen's bindings resolve against this controller, and the report is produced by its
    ''' Abrir_Relatorio.
    ''' </summary>
    Public WithEvents Controlador As New S9_Classes.Classe_Relatorio_Sat_CFe_Emitidos
    Dim Tela_Espera As New Espera_Circular

    Public Sub New()

        InitializeComponent()

        DataContext = Controlador

    End Sub

    Private Sub Tela_Relatorio_Nfe_Emitidas_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' The key is marked handled up front, and each branch that does not act on the key clears
        ' the flag so the key still reaches other handlers.
        e.Handled = True

        Dim Apertou_Ctrl = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key
            Case Key.P
                If Apertou_Ctrl Then
                    ' Ctrl+P obeys the button's enabled state, so the shortcut cannot print when
                    ' the button could not.
                    If B_Imprimir.IsEnabled Then Imprimir()
                Else
                    e.Handled = False
                End If

            Case Key.Escape
                Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False

        End Select

    End Sub

    Private Sub Tela_Relatorio_Nfe_Emitidas_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded

        ' The Static flag keeps its value across calls, so focus goes to the branch field only on
        ' the first Loaded, even if the view is loaded again.
        Static _focusApplied As Boolean = False

        If _focusApplied Then Exit Sub

        _focusApplied = True

        Busca_Filial.Focus()

    End Sub

    Private Sub Busca_Filial_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Filial.Clicou_Lupa

        Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Data_Inicial, Nothing,
                                              Busca_Filial.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing,
                                              Nothing, Busca_Filial, False, False, , Nothing, 0, False, True, True, "")

        ' Finds the search screen that Selecionar placed in Tela_Raiz by its exact generic type,
        ' so a derived type would not match. If no such screen is present, nothing is resized.
        Dim sub_tabela As Tela_Busca_Basicos(Of Filiais, Filiais) = CType((From telas As UIElement In Tela_Raiz.Children
                                                                            Where telas.GetType() = GetType(Tela_Busca_Basicos(Of Filiais, Filiais))
                                                                            Select telas).FirstOrDefault, Tela_Busca_Basicos(Of Filiais, Filiais))

        If sub_tabela IsNot Nothing Then

            Dim Janela As Window = Janela_Responsavel
            Dim Element As FrameworkElement = Me
            ' StoredWidth becomes the view's height target and StoredHeight its width target. With
            ' 10 of padding on every side, the height goes to 392+20=412 and the width to
            ' 508+20=528.
            Dim StoredWidth As Decimal = CDec(392 + (sub_tabela.Padding.Top + sub_tabela.Padding.Bottom))
            Dim StoredHeight As Decimal = CDec(508 + (sub_tabela.Padding.Right + sub_tabela.Padding.Left))

            ' On unload, the view animates back to Tela_Raiz's minimum height and width, and its
            ' callbacks set those sizes as the final values.
            AddHandler sub_tabela.Unloaded, Sub()
                                                Animar_Altura(Element, CInt(Element.ActualHeight), CInt(Tela_Raiz.MinHeight), Nothing, 100, 0,
                                                              Sub() Element.Height = Tela_Raiz.MinHeight, True)
                                                Animar_Largura(Element, CInt(Element.ActualWidth), CInt(Tela_Raiz.MinWidth), Nothing, 100, 0,
                                                               Sub() Element.Width = Tela_Raiz.MinWidth, True)
                                            End Sub

            ' On load, both dimensions animate to the stored targets. When the host window is a
            ' JaltaRioJanela_Host, each callback also gives the window the same size as the view.
            AddHandler sub_tabela.Loaded, Sub()
                                              Animar_Altura(Element, CInt(Element.ActualHeight), CInt(StoredWidth), Nothing, 100, 0,
                                                            Sub()
                                                                Element.Height = CDbl(StoredWidth)
                                                                ' The window is resized only when it is a
                                                                ' JaltaRioJanela_Host.
                                                                If TypeOf Janela Is JaltaRioJanela_Host Then
                                                                    Janela.Width = CDbl(StoredHeight)
                                                                End If
                                                            End Sub, False)
                                              Animar_Largura(Element, CInt(Element.ActualWidth), CInt(StoredHeight), Nothing, 100, 0,
                                                             Sub()
                                                                 Element.Width = CDbl(StoredHeight)
                                                                 If TypeOf Janela Is JaltaRioJanela_Host Then
                                                                     Janela.Height = CDbl(StoredWidth)
                                                                 End If
                                                             End Sub, False)
                                          End Sub

        End If

    End Sub

    Private Sub B_Imprimir_Click(sender As Object, e As RoutedEventArgs) Handles B_Imprimir.Click
        Imprimir()
    End Sub

    ''' <summary>
    ''' Async Sub returns no task to await, so the caller continues at once and any failure must be
    ''' caught here.
    ''' </summary>
    Private Async Sub Imprimir()

        ' This control is passed to each dialog, so the report's start date field is the control
        ' handed over when the message closes.
        Dim Controle_Foco As Object = Data_Inicial

        Try
            ' Running the report on a pool thread keeps the UI responsive while it is generated.
            Await Task.Run(Sub() Controlador.Abrir_Relatorio())
        Catch ex As Campo_Obrigatorio_Branco
            Dispatcher.Invoke(Sub() Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, CType(Controle_Foco, UIElement), Nothing, "", TextAlignment.Center, False, True, False))
        Catch ex As Campo_Incorreto
            Dispatcher.Invoke(Sub() Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, CType(Controle_Foco, UIElement), Nothing, "", TextAlignment.Center, False, True, False))
        Catch ex As Exception
            Dispatcher.Invoke(Sub() Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, CType(Controle_Foco, UIElement), Nothing, "", TextAlignment.Center, False, True, False))
        End Try

    End Sub

End Class
