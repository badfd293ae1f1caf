' Runs a WPF screen that collects a branch, a card administrator and an emission date range, then
' prints the credit card receivables report through the Controlador object, which is also the
' screen's DataContext. The administrator lookup, and typing in its field, are refused until a
' branch is stored in Controlador.Detalhe_Filial.Valor_Salvar. The lookup then lists only
' administrators tied to that branch. Printing, by button or Ctrl+P, calls Pesquisar_Cartoes and
' turns its validation exceptions into error marks on the matching fields. When the controller
' raises Pesquisa_Concluida, the screen shows either an error dialog or a wait spinner while the
' reports open.
Imports System.Data.Entity
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes.Ex_Enumeradores
Imports JaltaRioControls
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Ambiente.Ambiente
Imports S9_Classes.Relatorio
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes
Imports S9_Funcoes.Dialogo
Imports S9_Classe_Dados.Util.Log
Imports S9_Classe_Dados.Util.Log.[Enum]

Public Class Tela_Relatorio_Contas_Receber_Cartao_Credito

#Region "PROPRIEDADES"

    ''' <summary>
    ''' One controller instance holds all the filter state. WithEvents is what lets
    ''' Controlador_Pesquisa_Concluida receive its completion event.
    ''' </summary>
    Private WithEvents Controlador As New Classe_Cartao_Credito_Relatorio

#End Region

#Region "EVENTOS"

    Private Sub Tela_Relatorio_Contas_Receber_Cartao_Credito_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' The key is marked handled up front, and every branch that does nothing sets it back to
        ' False, so plain P and other keys still reach the controls.
        e.Handled = True

        Dim Control As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key
            Case Key.P
                If Control Then
                    ' The shortcut obeys the same enabled state as the button, so Ctrl+P cannot
                    ' print when the button is disabled.
                    If BtnImprimir.IsEnabled Then
                        BtnImprimir_Click()
                    End If
                Else
                    e.Handled = False
                End If
            Case Key.Escape
                Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub Tela_Relatorio_Contas_Receber_Cartao_Credito_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local keeps its value across calls, so initial focus goes to the branch field
        ' only on the first Loaded event, even if Loaded fires again.
        Static _focusApplied As Boolean = False
        If _focusApplied Then Exit Sub
        _focusApplied = True

        Text_Filial_Cartao_Credito.Focus()
    End Sub

    Private Sub Text_Filial_Cartao_Credito_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Filial_Cartao_Credito.Clicou_Lupa
        Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Text_Administradora_Cartao_Credito, Nothing, Text_Filial_Cartao_Credito.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(10, 50, 10, 50), Text_Filial_Cartao_Credito, False, False, Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Text_Administradora_Cartao_Credito_Clicou_Lupa(ByVal sender As System.Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Administradora_Cartao_Credito.Clicou_Lupa

        ' Valor_Salvar being Nothing and being 0 both count as no branch chosen. After the
        ' warning, focus goes back to the branch field.
        If Controlador.Detalhe_Filial.Valor_Salvar Is Nothing OrElse Controlador.Detalhe_Filial.Valor_Salvar = 0 Then
            Dim Tit As String = "Atenção"
            Dim Msg As String = "Preencha a filial primeiro."
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, Tit, Msg, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
            Text_Filial_Cartao_Credito.Focus()
            Exit Sub
        End If

        ' The branch key is copied into a local that the filter lambda captures. With branch 3,
        ' only administrators that are not inactive and have Ordem_Filial = 3 are listed.
        Dim L As Integer = CType(Controlador.Detalhe_Filial.Valor_Salvar, Integer)
        Controlador.Detalhe_Adm_Cartao.Selecionar(Tela_Raiz, Tela_Em_Si, "Administradoras - Busca", DatePicker_Emissao_De, Nothing, Text_Administradora_Cartao_Credito.Text, Function(F) F.Inativo = False, Function(A) A.Ordem_Filial = L, Nothing, "", Nothing, Nothing, New Thickness(10, 50, 10, 50), Text_Administradora_Cartao_Credito, False, False, Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")

    End Sub

    Private Sub BtnImprimir_Click() Handles BtnImprimir.Click
        ' Holds the control to pass to the dialog for a validation error. For any other error it
        ' stays Nothing.
        Dim Detalhe As Object = Nothing

        Try
            ' If Pesquisar_Cartoes throws, no log entry is written. The report itself opens later,
            ' in the Pesquisa_Concluida handler.
            Controlador.Pesquisar_Cartoes()

            Dim Nome_Relatorio As String = "Imprimiu relatório - " & Ler_Nome(Controlador.Tipo)
            Log.Escrever(Modulo.Relatorios, Telas.Relatorio_Contas_a_Receber_Cartoes_de_Credito, Acao.IMPRIMIR, Nome_Relatorio)

        Catch ex As Campo_Obrigatorio_Branco
            ' Both "Filial" and "Filial Acesso" mark the branch field. A field name not listed
            ' here still shows the dialog, but with no control attached.
            Select Case ex.Nome_Campo
                Case "Filial"
                    Detalhe = Text_Filial_Cartao_Credito
                    Text_Filial_Cartao_Credito.Mensagem_Erro = ex.Message
                Case "Filial Acesso"
                    Detalhe = Text_Filial_Cartao_Credito
                    Text_Filial_Cartao_Credito.Mensagem_Erro = ex.Message
                Case "Data Inicial"
                    Detalhe = DatePicker_Emissao_De
                    DatePicker_Emissao_De.Mensagem_Erro = ex.Message
                Case "Data Final"
                    Detalhe = DatePicker_Emissao_Ate
                    DatePicker_Emissao_Ate.Mensagem_Erro = ex.Message
            End Select

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Detalhe, Nothing, "", TextAlignment.Center, False, True, False)

        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub

#End Region

#Region "CONSTRUTORES"

    Public Sub New()
        InitializeComponent()
        ' The DataContext is set after InitializeComponent, so the XAML bindings resolve against
        ' the controller.
        DataContext = Controlador
    End Sub

#End Region

#Region "METODOS"

    Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida
        e.Handled = True

        ' An exception reported by the search appears in a dialog, and focus then moves to the
        ' next element.
        If e.Exception IsNot Nothing Then
            Dim Tit As String = "Atenção"
            Dim Msg As String = e.Exception.Message

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, Tit, Msg, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, (Sub() MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))), "", TextAlignment.Center, False, True, False)
        Else
            Dim Espera = New Espera_Circular
            Modulo_Animacoes.Exibir_Tela(Espera, Tela_Raiz, Tela_Em_Si, False, 300, 0, True,
                Async Sub()
                    ' The background task only queues the work back onto the UI thread, so
                    ' Abrir_Relatorios runs on the dispatcher. The Await finishes once that work
                    ' is queued, not when the reports have opened.
                    Await Task.Run(Sub()
                                       Dispatcher.BeginInvoke(Sub()
                                                                  ' The print button is stored as
                                                                  ' Relatorio.Retorno_Foco before the reports are
                                                                  ' opened.
                                                                  Relatorio.Retorno_Foco = BtnImprimir
                                                                  Controlador.Abrir_Relatorios()
                                                              End Sub)
                                   End Sub)

                    Espera.Parar()
                End Sub, Nothing, True, Nothing)
        End If
    End Sub

    Private Sub Text_Administradora_Cartao_Credito_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Text_Administradora_Cartao_Credito.PreviewTextInput
        ' Typing in the administrator field is blocked until a branch is chosen. Setting e.Handled
        ' discards the typed character.
        If Controlador.Detalhe_Filial.Valor_Salvar Is Nothing OrElse Controlador.Detalhe_Filial.Valor_Salvar = 0 Then
            Dim Tit As String = "Atenção"
            Dim Msg As String = "Preencha a filial primeiro."
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, Tit, Msg, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Text_Filial_Cartao_Credito, Nothing, "", TextAlignment.Center, False, True, False)
            e.Handled = True
        End If
    End Sub

#End Region

End Class
