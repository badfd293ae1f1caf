' Builds a docked report screen that takes a branch and a date range and asks Controlador to run
' the summary search when the user prints. The form binds to Controlador through DataContext, and
' printing can come from the button or from Ctrl+P. Validation exceptions from the search are
' mapped back to the field that caused them. When Controlador raises Pesquisa_Concluida, a wait
' spinner is shown and the report is opened on the UI dispatcher. The branch lookup grows the
' screen while its search window is loaded and shrinks it back when that window unloads.
Imports System.Data.Entity
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports JaltaRioControls
Imports S9_Ambiente
Imports JaltaRio_Classe_Dados
Imports S9_Utilitarios_Dados

Public Class Tela_Rel_Resumo_Contas_Pagar_Receber
    Inherits JaltaRioTela_Acoplavel

    '===================================================================
    ' Nome  : Controlador
    ' Tipo  : S9_Classes.Classe_Resumo_Contas_Pagar_Receber_Relatorio
    ' Funcao: Guarda a instância do controlador da classe
    '===================================================================

    Public WithEvents Controlador As New S9_Classes.Classe_Resumo_Contas_Pagar_Receber_Relatorio

    ''' <summary>
    ''' DataContext is set after InitializeComponent, so the XAML bindings resolve against
    ''' Controlador. Filial becomes mandatory only when Habilita_Corporate is off.
    ''' </summary>
    Public Sub New()
        ' Esta chamada é exigida pelo designer.
        InitializeComponent()
        ' Define o DataContext do formulário, para que este possa acessar as propriedades da Classe_Resumo_Contas_Pagar_Receber
        DataContext = Controlador
        ' se a tela estiver sem a tela de segurança, apareço obrigado a ter filial
        If Not Ambiente.Seguranca.Habilita_Corporate Then Filial.Requerido = True
    End Sub

    Private Sub Tela_Relatorio_Resumo_Contas_Pagar_Receber_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        ' The key is marked handled first, and each branch that does not use it resets the flag,
        ' so ordinary typing still reaches the child controls.
        e.Handled = True

        ' The Control bit is tested as a mask, so Ctrl+Shift+P also counts as Ctrl+P.
        Dim controlFoiPressionado As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key
            Case Key.P
                If controlFoiPressionado Then
                    ' The enabled check keeps Ctrl+P from doing anything the disabled button would
                    ' not do.
                    If btnImprimir.IsEnabled Then btnImprimir_Click()
                Else
                    ' A plain P is left unhandled so it can be typed into fields.
                    e.Handled = False
                End If
            Case Key.Escape
                Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False
        End Select

    End Sub

    Private Sub Tela_Relatorio_Resumo_Contas_Pagar_Receber_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' The Static flag survives across Loaded events, so Filial gets initial focus only the
        ' first time, even if the control is loaded again.
        Static Foco_Inicial As Boolean = False
        If Foco_Inicial Then Exit Sub
        Foco_Inicial = True
        Me.Filial.Focus()
    End Sub

    ''' <summary>
    ''' When the screen is not docked (Acoplado is not True), the double-click is swallowed so the
    ''' dialog cannot be reduced.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        ' Quando a tela é um form dialog, não pode reduzir

        If Me.Acoplado <> True Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub

    ''' <summary>
    ''' The method has no parameters, so the KeyDown handler can call it directly.
    ''' </summary>
    Private Sub btnImprimir_Click() Handles btnImprimir.Click
        ' Venda_Item_Nota holds the control that the dialog is given after a validation error. It
        ' stays Nothing for unexpected errors.
        Dim Venda_Item_Nota As Object = Nothing
        Dim Status As String = ""

        Try
            ' The report itself is not opened here; it opens in Controlador_Pesquisa_Concluida.
            Controlador.Pesquisar_Resumo_Diario_Contas_Pagar_Receber()

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco

            ' Field names are matched as literal strings. A name not listed marks no control, but
            ' the dialog is still shown.
            Select Case ex.Nome_Campo
                Case "Data Inicial"
                    Venda_Item_Nota = Me.Data_De
                    Me.Data_De.Mensagem_Erro = ex.Message
                Case "Data Final"
                    Venda_Item_Nota = Me.Data_Ate
                    Me.Data_Ate.Mensagem_Erro = ex.Message

                Case "Filial"
                    Venda_Item_Nota = Me.Filial
                    Me.Filial.Mensagem_Erro = ex.Message
            End Select

            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Aviso, Nothing, Venda_Item_Nota, Nothing, "", TextAlignment.Center, False, True, False)

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Incorreto

            Select Case ex.Nome_Campo
                ' A branch-access failure is also reported on the Filial field.
                Case "Filial Acesso"
                    Venda_Item_Nota = Me.Filial
                    Me.Filial.Mensagem_Erro = ex.Message
            End Select

            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Aviso, Nothing, Venda_Item_Nota, Nothing, "", TextAlignment.Center, False, True, False)

        Catch ex As Exception
            ' Any other exception is shown under the title "Erro" with no control to return to.
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Aviso, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)

        End Try

    End Sub

    Private Sub Controlador_Pesquisa_Concluida(ByVal sender As Object, ByVal e As Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida

        ' The event is marked handled up front, whether or not an error follows.
        e.Handled = True

        'Verifica se ocorreu alguma Exceção
        If Not e.Exception Is Nothing Then

            ' On error, the dialog's closing action moves focus to the next element, and the
            ' report is not opened.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Aviso, Nothing, Nothing, Sub() Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)), "", TextAlignment.Center, False, True, False)

            Exit Sub

        End If

        Dim Tela_Combo_Buscar As New S9_Funcoes.Espera_Circular

        Modulo_Animacoes.Exibir_Tela(Tela_Combo_Buscar, Me.Tela_Raiz, Me.Tela_Em_Si, False, 300, 0, True,
                                     Async Sub()
                                         ' Task.Run only posts work back to the Dispatcher, so
                                         ' setting Retorno_Foco and calling Abrir_Relatorio both
                                         ' happen on the UI thread. Retorno_Foco is set first so
                                         ' it names the print button when the report opens.
                                         Await Task.Run(Sub()
                                                            Me.Dispatcher.BeginInvoke(New UiCallback(Sub()
                                                                                                         S9_Classes.Relatorio.Retorno_Foco = btnImprimir
                                                                                                         Controlador.Abrir_Relatorio()
                                                                                                     End Sub))
                                                        End Sub)
                                     End Sub, Nothing, True, Nothing)

    End Sub

    Private Sub Filial_Clicou_Lupa(ByVal sender As Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Filial.Clicou_Lupa

        ' Selecionar opens the branch search. The window it created is then located among
        ' Tela_Raiz.Children so that resize handlers can be attached to it.
        Dim tela_Filiais As Tela_Busca_Basicos(Of Filiais, Filiais)
        Controlador.Detalhe_Filial.Selecionar(Me.Tela_Raiz, Me.Tela_Em_Si, "Filiais - Busca", Data_De, Nothing, Filial.Text, Nothing, Nothing, Nothing, "Nome", Nothing, Nothing, Nothing, Filial, True, False, Ambiente.Estilo_Borda_Fundo_Modulos.Relatorios, Nothing, 0, False, True, True, "")

        ' The type is compared exactly, so a subclass of the search window would not match.
        ' FirstOrDefault yields Nothing when no such window was added, and then no resizing
        ' happens.
        tela_Filiais = (From telas As UIElement In Tela_Raiz.Children
                        Where telas.GetType Is GetType(Tela_Busca_Basicos(Of Filiais, Filiais))
                        Select telas).FirstOrDefault

        If Not tela_Filiais Is Nothing Then

            Dim janela As Window = Janela_Responsavel

            'Variavel auxiliar que guarda o parent correto para o objeto ao qual é aplicado o efeito
            Dim parent_Correto As FrameworkElement = Me

            ' The target size is the fixed content size plus the window's padding. For example, 10
            ' top and 10 bottom padding gives a height of 392 + 20 = 412.
            Dim altura_Final As Decimal = 392.0F + (tela_Filiais.Padding.Top + tela_Filiais.Padding.Bottom)
            Dim largura_Final As Decimal = 508.0F + (tela_Filiais.Padding.Right + tela_Filiais.Padding.Left)

            ' When the search window unloads, this screen animates back to Tela_Raiz's minimum
            ' height and width. The completion callbacks then fix those values explicitly.
            AddHandler tela_Filiais.Unloaded, Sub()
                                                  Modulo_Animacoes.Animar_Altura(parent_Correto, CInt(parent_Correto.ActualHeight), CInt(Me.Tela_Raiz.MinHeight), Nothing, 100, 0,
                                                                                 Sub() parent_Correto.Height = Me.Tela_Raiz.MinHeight, True)
                                                  Modulo_Animacoes.Animar_Largura(parent_Correto, CInt(parent_Correto.ActualWidth), CInt(Me.Tela_Raiz.MinWidth), Nothing, 100, 0,
                                                                                  Sub() parent_Correto.Width = Me.Tela_Raiz.MinWidth, True)
                                              End Sub

            ' When the search window loads, the screen grows to the computed size. Each completion
            ' callback pins the final Height or Width on this control.
            AddHandler tela_Filiais.Loaded, Sub()
                                                Modulo_Animacoes.Animar_Altura(parent_Correto, CInt(parent_Correto.ActualHeight), CInt(altura_Final), Nothing, 100, 0,
                                                                               Sub()
                                                                                   parent_Correto.Height = CDbl(altura_Final)
                                                                                   ' Only a JaltaRioJanela_Host window is resized. Any
                                                                                   ' other window keeps its size.
                                                                                   If TypeOf janela Is JaltaRioJanela_Host Then
                                                                                       janela.Width = CDbl(largura_Final)
                                                                                   End If
                                                                               End Sub, False)
                                                Modulo_Animacoes.Animar_Largura(parent_Correto, CInt(parent_Correto.ActualWidth), CInt(largura_Final), Nothing, 100, 0,
                                                                                Sub()
                                                                                    parent_Correto.Width = CDbl(largura_Final)
                                                                                    If TypeOf janela Is JaltaRioJanela_Host Then
                                                                                        janela.Height = CDbl(altura_Final)
                                                                                    End If
                                                                                End Sub, False)
                                            End Sub

        End If
    End Sub

    Private Sub B_Ajuda_Filial_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Ajuda_Filial.Click
        ' The Static variable keeps one popup per screen. A new one is created only when none
        ' exists or the previous one is closed, so repeated clicks do not stack popups.
        Static Ajuda_Rel_Filial As Ajuda_Rel_Vendas_Filial

        If Ajuda_Rel_Filial Is Nothing OrElse Ajuda_Rel_Filial.Situacao = JaltaRioPopup_Situacao.Closed Then
            Ajuda_Rel_Filial = New Ajuda_Rel_Vendas_Filial()
            Ajuda_Rel_Filial.Mostrar(CType(Me, UserControl), B_Ajuda_Filial, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Changing the end date clears any error and warning on Data_De. The clearing happens only
    ''' when an error message is currently set there.
    ''' </summary>
    Private Sub Data_Ate_Data_Selecionada_Changed(ByVal sender As System.Object, ByVal e As RoutedEventArgs) Handles Data_Ate.Data_Selecionada_Changed

        If Not String.IsNullOrEmpty(Data_De.Mensagem_Erro) Then
            Data_De.Mensagem_Erro = ""
            Data_De.Mensagem_Atencao = ""
        End If
    End Sub

End Class
