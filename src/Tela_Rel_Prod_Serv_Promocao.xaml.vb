' Drives a docked WPF screen that gathers filters for a report and prints it through
' Classe_Prod_Serv_Promocional_Relatorio, which is also the binding source. Printing, by button or
' Ctrl+P, checks the Corporate licence flag and then asks the controller to search. Validation
' exceptions from the controller are mapped back to the offending field. When the controller
' raises Pesquisa_Concluida, the screen shows a wait indicator and opens the report on the UI
' thread. On load it hides unused search filters and sets the first focus; lookup buttons hand
' selection to the controller's detail objects.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Funcoes
Imports S9_Classes
Imports S9_Excecao
Imports S9_Ambiente
Imports JaltaRio_Classe_Dados
Imports JaltaRioControls

Public Class Tela_Rel_Prod_Serv_Promocao
    Inherits JaltaRioTela_Acoplavel

    ''' <summary>
    ''' WithEvents is what lets Controlador_Pesquisa_Concluida attach through Handles; the same
    ''' instance becomes the DataContext in New, so the bindings and the event handler share one
    ''' controller.
    ''' </summary>
    Public WithEvents Controlador As Classe_Prod_Serv_Promocional_Relatorio = New Classe_Prod_Serv_Promocional_Relatorio
    Dim Tela_Espera As Espera_Circular = New Espera_Circular
    Dim Imagem_String As String = Ambiente.Filial_Atual.Instancia.Logotipo_Pequena

    Public Sub New()
        Me.InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        DataContext = Controlador

    End Sub

#Region "Eventos"

#Region "Botoes"

    ''' <summary>
    ''' Declared without parameters, which VB's relaxed delegates allow for the Click handler, so
    ''' the KeyDown handler can call it directly for Ctrl+P.
    ''' </summary>
    Private Sub btnImprimir_Click() Handles btnImprimir.Click

        ' Stays Nothing unless a required-field exception names a known field, and is passed to
        ' the dialogs as the control to focus afterwards.
        Dim Controle_Foco As Object = Nothing

        ' The licence gate runs before old error messages are cleared or any search starts; its
        ' dialog returns focus to Text_Filial.
        If Not Ambiente.Seguranca.Habilita_Corporate Then
            Dim Dialogo_Fail_Corporate As New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção",
                                         "Este relatório é exclusivo das versões Corporate / Corporate Plus.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Small, Nothing, Text_Filial, False, "", True, False)
            Exit Sub
        End If

        'Limpa menssagens de erro
        Funcoes.Limpa_Mensagens_Erro(Me)
        Try

            ' Validation failures surface here as exceptions; the report itself is opened later in
            ' Controlador_Pesquisa_Concluida. The log entry is written only when this call returns
            ' without throwing.
            Controlador.Pesquisar_Promocao()

            Dim Conteudo_Log As String = "Imprimiu relatório"
            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.CADASTROS,
                         S9_Classe_Dados.Util.Log.Enum.Telas.Prod_Serv_Promocional_Relatorio,
                         S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.IMPRIMIR,
                         Conteudo_Log)

        Catch ex_nulo As Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' Matches exact field-name strings; an unmatched name marks no field and leaves
            ' Controle_Foco as Nothing, but the dialog is still shown.
            Select Case ex_nulo.Nome_Campo
                Case "Filial"
                    Text_Filial.Mensagem_Erro = ex_nulo.Message
                    Controle_Foco = Text_Filial
                Case "Data Inicio"
                    Prod_Serv_Dtp_Inicial_.Mensagem_Erro = ex_nulo.Message
                    Controle_Foco = Prod_Serv_Dtp_Inicial_
                Case "Data Final"
                    Prod_Serv_Dtp_Final_.Mensagem_Erro = ex_nulo.Message
                    Controle_Foco = Prod_Serv_Dtp_Final_
            End Select
            Dim Dialogo_Erro_Parametro As New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", ex_nulo.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Small, Nothing, Controle_Foco, False, "", True, False)
            Exit Sub
        Catch ex_corp As Excecoes.Validacao.Campo_Corporate
            ' The Corporate-only exception always points at cbo_Trocar, both for the error text
            ' and for focus after the dialog.
            cbo_Trocar.Mensagem_Erro = ex_corp.Message
            Dim Dialogo_Erro_Parametro As New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", ex_corp.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Small, Nothing, cbo_Trocar, False, "", True, False)
        Catch ex As Exception
            ' Controle_Foco can only be set in the first Catch, so it is always Nothing here.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Small, Nothing, Controle_Foco, Nothing, "", TextAlignment.Center, False, True, False)
        End Try

    End Sub

    Private Sub Tela_Rel_Prod_Serv_Promocao_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Marked handled up front and reset to False for any key not consumed, so other keys keep
        ' routing normally.
        e.Handled = True
        ' Masks the Control bit, so Ctrl+Shift+P also counts: modifiers Control Or Shift, And
        ' Control, equals Control.
        Dim Controle = ((Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control)
        Select Case e.Key
            Case Key.P
                If Controle Then
                    ' Checking IsEnabled keeps the shortcut from printing while the button is
                    ' disabled.
                    If btnImprimir.IsEnabled Then btnImprimir_Click()
                Else
                    e.Handled = False
                End If
            Case Key.Escape
                Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False
        End Select
    End Sub

#End Region

#Region "Controlador"

    Private Sub Controlador_Pesquisa_Concluida(ByVal sender As Object, ByVal e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida
        ' A failed search shows the message and, when the dialog closes, moves focus to the next
        ' element instead of opening the report.
        e.Handled = True
        If Not e.Exception Is Nothing Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Small, Nothing, Nothing,
                           Sub() Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)),
                           "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        ' The async lambda awaits a background task whose UI work is sent back through
        ' Dispatcher.BeginInvoke, because Retorno_Foco and Abrir_Relatorio touch UI objects. The
        ' Await finishes once the callback is queued, not when the report opens.
        Modulo_Animacoes.Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, False, 100, 0, True,
                                     Async Sub()
                                         Await Task.Run(Sub()
                                                            Dim Logotipo As String = ""
                                                            Logotipo = Ambiente.Filial_Atual.Instancia.Logotipo_Pequena
                                                            Dispatcher.BeginInvoke(Sub()
                                                                                       ' Set before opening so focus returns to the print
                                                                                       ' button when the report closes.
                                                                                       Relatorio.Retorno_Foco = btnImprimir
                                                                                       Controlador.Abrir_Relatorio()
                                                                                   End Sub)
                                                        End Sub)
                                     End Sub, Nothing, True, Nothing)

    End Sub

#End Region

#Region "Botoes de Controle de Tela"

    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        ' Swallows double-clicks before they reach the screen's control buttons.
        e.Handled = True
    End Sub

#End Region

#Region "Detalhes"

    Private Sub Tela_Rel_Prod_Serv_Promocao_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Loaded can fire again when the screen is re-attached to the visual tree. This
        ' per-instance Static flag makes the hiding and focusing run only once.
        Static Once_Loaded As Boolean = False
        If Once_Loaded Then Exit Sub
        Once_Loaded = True

        ' Each disabled search filter has its label, text box and panel collapsed together.
        If Ambiente.Configuracao_Produto.USAR_PESQUISA1 = False Then
            Lbl_Pesq1.Visibility = Windows.Visibility.Collapsed
            Text_Pesq1.Visibility = Windows.Visibility.Collapsed
            Pesq1.Visibility = Windows.Visibility.Collapsed
        End If

        If Ambiente.Configuracao_Produto.USAR_PESQUISA2 = False Then
            Lbl_Pesq2.Visibility = Windows.Visibility.Collapsed
            Text_Pesq2.Visibility = Windows.Visibility.Collapsed
            Pesq2.Visibility = Windows.Visibility.Collapsed
        End If

        If Ambiente.Configuracao_Produto.USAR_PESQUISA3 = False Then
            Lbl_Pesq3.Visibility = Windows.Visibility.Collapsed
            Text_Pesq3.Visibility = Windows.Visibility.Collapsed
            Pesq3.Visibility = Windows.Visibility.Collapsed
        End If

        ' The enclosing Pesquisas group is collapsed only when all three filters are disabled;
        ' with any one enabled it stays visible.
        If (Ambiente.Configuracao_Produto.USAR_PESQUISA1 = False And Ambiente.Configuracao_Produto.USAR_PESQUISA2 = False And Ambiente.Configuracao_Produto.USAR_PESQUISA3 = False) Then
            Pesquisas.Visibility = Windows.Visibility.Collapsed
        End If

        Setar_Foco()

    End Sub

    ''' <summary>
    ''' Falls back to the print button when Text_Filial is disabled, so the first focus always lands
    ''' on an enabled control.
    ''' </summary>
    Private Sub Setar_Foco()
        If Text_Filial.IsEnabled = True Then
            Text_Filial.Focus()
        Else
            btnImprimir.Focus()
        End If
    End Sub

#End Region

#Region "Lupas"

    Private Sub Text_Filial_Clicou_Lupa(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Text_Filial.Clicou_Lupa
        ' Opens the branch lookup seeded with the text already typed, writing the choice back into
        ' Text_Filial.
        Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Text_Filial, Nothing, Text_Filial.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Nothing, False, False, Nothing, Nothing, 0, False, True, True, "")
    End Sub

    Private Sub Text_Pesq1_Clicou_Lupa(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Text_Pesq1.Clicou_Lupa
        ' The title is the controller's label for this filter plus " - Busca", or empty when that
        ' label is Nothing; the same pattern repeats for the second and third filters.
        Controlador.Detalhe_Pesquisa_1.Selecionar(Tela_Raiz, Tela_Em_Si, IIf(Not Controlador.Pesquisa1 Is Nothing, Controlador.Pesquisa1 + " - Busca", ""), Text_Pesq1, Nothing, Text_Pesq1.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Nothing, False, False, Nothing, Nothing, 0, False, True, True, "")
    End Sub

    Private Sub Text_Pesq2_Clicou_Lupa(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Text_Pesq2.Clicou_Lupa
        Controlador.Detalhe_Pesquisa_2.Selecionar(Tela_Raiz, Tela_Em_Si, IIf(Not Controlador.Pesquisa2 Is Nothing, Controlador.Pesquisa2 + " - Busca", ""), Text_Pesq2, Nothing, Text_Pesq2.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Nothing, False, False, Nothing, Nothing, 0, False, True, True, "")
    End Sub

    Private Sub Text_Pesq3_Clicou_Lupa(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Text_Pesq3.Clicou_Lupa
        Controlador.Detalhe_Pesquisa_3.Selecionar(Tela_Raiz, Tela_Em_Si, IIf(Not Controlador.Pesquisa3 Is Nothing, Controlador.Pesquisa3 + " - Busca", ""), Text_Pesq3, Nothing, Text_Pesq3.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Nothing, False, False, Nothing, Nothing, 0, False, True, True, "")
    End Sub

    Private Sub Text_Classe_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Classe.Clicou_Lupa
        ' The lambda limits the lookup to records whose Inativo is False; families, groups and
        ' subclasses below use the same filter.
        Controlador.Detalhe_ProdServ_Classe.Selecionar(Tela_Raiz, Tela_Em_Si, "Classes - Busca", Text_Classe, Nothing, Text_Classe.Text, Function(A As S9_Classe_Dados.Classes) A.Inativo = False, Nothing, Nothing, "", Nothing, Nothing, Nothing, Nothing, False, False, Nothing, Nothing, 0, False, True, True, "")
    End Sub

    Private Sub Text_Familia_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Familia.Clicou_Lupa
        Controlador.Detalhe_Familia.Selecionar(Tela_Raiz, Tela_Em_Si, "Famílias - Busca", Text_Familia, Nothing, Text_Familia.Text, Function(A As S9_Classe_Dados.Familias) A.Inativo = False, Nothing, Nothing, "", Nothing, Nothing, Nothing, Nothing, False, False, Nothing, Nothing, 0, False, True, True, "")
    End Sub

    Private Sub Text_Grupo_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Grupo.Clicou_Lupa
        Controlador.Detalhe_Grupo.Selecionar(Tela_Raiz, Tela_Em_Si, "Grupos - Busca", Text_Grupo, Nothing, Text_Grupo.Text, Function(A As S9_Classe_Dados.Grupos) A.Inativo = False, Nothing, Nothing, "", Nothing, Nothing, Nothing, Nothing, False, False, Nothing, Nothing, 0, False, True, True, "")
    End Sub

    Private Sub Text_SubClasse_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_SubClasse.Clicou_Lupa
        Controlador.Detalhe_ProdServ_SubClasse.Selecionar(Tela_Raiz, Tela_Em_Si, "Subclasses - Busca", Text_SubClasse, Nothing, Text_SubClasse.Text, Function(A As S9_Classe_Dados.Subclasses) A.Inativo = False, Nothing, Nothing, "", Nothing, Nothing, Nothing, Nothing, False, False, Nothing, Nothing, 0, False, True, True, "")
    End Sub

#End Region

#Region "Datas"

    ''' <summary>
    ''' Changing the final date clears the initial date's error and warning, but only when an error
    ''' is showing. A warning alone is left in place.
    ''' </summary>
    Private Sub Prod_Serv_Dtp_Final__Data_Selecionada_Changed(sender As Object, e As RoutedEventArgs) Handles Prod_Serv_Dtp_Final_.Data_Selecionada_Changed
        If Not String.IsNullOrEmpty(Prod_Serv_Dtp_Inicial_.Mensagem_Erro) Then
            Prod_Serv_Dtp_Inicial_.Mensagem_Erro = ""
            Prod_Serv_Dtp_Inicial_.Mensagem_Atencao = ""
        End If
    End Sub

#End Region

#End Region

End Class
