' Runs a dockable WPF screen for the analytical stock report, where the user picks a product, a
' branch and a year and then prints. The screen sets Controlador as its DataContext, so the bound
' fields, the lookups and the print button all work on that one object. Each lookup resizes the
' screen, and the host window when there is one, to fit its search panel, then shrinks back to the
' Tela_Raiz minimums when the panel closes. Printing calls the controller's search and reports
' validation failures on the matching field. When the controller raises Pesquisa_Concluida, the
' screen shows a wait indicator and then opens the report.
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Ambiente.Ambiente
Imports JaltaRioControls
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports S9_Excecao

Partial Public Class Tela_Rel_Estoque_Analitico : Inherits JaltaRioTela_Acoplavel

#Region "Variáveis"

    ''' <summary>
    ''' Declared WithEvents so Controlador_Pesquisa_Concluida can handle its event. The same
    ''' instance is also the DataContext, so the handlers and the bindings share its state.
    ''' </summary>
    Private WithEvents Controlador As New Classe_Estoque_Analitico_Relatorio

    ''' <summary>
    ''' A single wait indicator, created once and reused on every completed search.
    ''' </summary>
    Private Tela_Espera As New Espera_Circular

#End Region

#Region "Inicialização Tela"

    Sub New()

        ' Esta chamada é necessária para o designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().

        For I = Now.Year To 1900 Step -1
            ' Stepping by -1 lists years newest first, from the current year Y down to 1900 (Y,
            ' Y-1, …, 1900). With a positive step the loop body would never run.
            Combo_Ano.Items.Add(I)
        Next

        ' A blank entry goes last so the year can be left empty. If the controller then reports
        ' "Ano" as a required blank field, btnImprimir_Click marks this combo.
        Combo_Ano.Items.Add("")

        ' Set after the combo is filled and before any lookup, because the lookup handlers write
        ' to Controlador's detail objects.
        Me.DataContext = Controlador

    End Sub


#End Region

#Region "Busca Entidades"

#Region "Produto"

    ''' <summary>
    ''' Declared WithEvents so _Pesquisa_Prod_Serv_Terminou_Pesquisa handles whichever panel is
    ''' currently assigned. Each magnifier click replaces the instance.
    ''' </summary>
    Private WithEvents _Pesquisa_Prod_Serv As Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)

    Private Sub Text_Produto_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Produto.Clicou_Lupa

        _Pesquisa_Prod_Serv = New Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)("Produtos - Busca",
                                                              {"Busca_Simples_ProdServ", "Busca_Media_ProdServ", "Busca_Completa_ProdServ"},
                                                              "Estilo_Expander_Busca_Movimento",
                                                              "Estilo_Borda_Externa_Movimento",
                                                              "Nome",
                                                              New Tela_ProdServ_Busca_Filtro,
                                                              Nothing,
                                                              Nothing,
                                                              False,
                                                              False,
                                                              New UC_ProdServ_Filtro_Texto_Adicional,
                                                              "",
                                                              "Últimos Acessados",
                                                              Nothing,
                                                              True,
                                                              Nothing,
                                                              False,
                                                              Versao_Shop.Padrao,
                                                              New Classe_ProdServ(False, False),
                                                              Nothing,
                                                              Nothing,
                                                              "",
                                                              Nothing)

        ' All item kinds are switched on except Tipo_Servico. This is set before the panel is
        ' opened.
        With _Pesquisa_Prod_Serv.Controlador.Controlador_Filtro

            .Tipo_Edicao = True
            .Tipo_Grade = True
            .Tipo_Lote = True
            .Tipo_Normal = True
            .Tipo_Serie = True
            .Tipo_Servico = False

        End With

        ' Copied into locals because the animation callbacks run later, when the resize finishes.
        Dim Janela As Window = Janela_Responsavel
        Dim Tela As FrameworkElement = Me

        ' The height animation's completion sets the final height. When the host window is a
        ' JaltaRioJanela_Host, it also sets the window's width to the panel's minimum width.
        Call Animar_Altura(Tela, CInt(Tela.ActualHeight), CInt(_Pesquisa_Prod_Serv.Altura_Minima), Nothing, 100, 0,
                           Sub()
                               Tela.Height = _Pesquisa_Prod_Serv.Altura_Minima
                               If TypeOf Janela Is JaltaRioJanela_Host Then
                                   Janela.Width = _Pesquisa_Prod_Serv.Largura_Minima
                               End If
                           End Sub, False)

        ' The panel is opened only when the width animation completes. It starts at opacity 0, is
        ' seeded with the current Text_Produto text, and then fades in. After that the screen
        ' width is fixed and, for a JaltaRioJanela_Host, the window height as well.
        Call Animar_Largura(Tela, CInt(Tela.ActualWidth), CInt(_Pesquisa_Prod_Serv.Largura_Minima), Nothing, 100, 0,
                            Sub()
                                _Pesquisa_Prod_Serv.Opacity = 0

                                _Pesquisa_Prod_Serv.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, cbo_Tipo, Text_Produto.Text, New Thickness(30, 25, 30, 25), Text_Produto, False, Botoes_Controle_Tela.Mostrar_Chanfro, True, True, True)

                                JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(_Pesquisa_Prod_Serv, 100, 0, Nothing, True)

                                Tela.Width = _Pesquisa_Prod_Serv.Largura_Minima
                                If TypeOf Janela Is JaltaRioJanela_Host Then
                                    Janela.Height = _Pesquisa_Prod_Serv.Altura_Minima
                                End If
                            End Sub, False)

    End Sub

    ''' <summary>
    ''' The screen shrinks back to Tela_Raiz's minimum size every time the panel closes, whether or
    ''' not the search was cancelled. Only a confirmed search copies the selection.
    ''' </summary>
    Private Sub _Pesquisa_Prod_Serv_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Prod_Serv_Busca) Handles _Pesquisa_Prod_Serv.Terminou_Pesquisa

        Dim Tempo As Decimal = 100
        Dim Tela As FrameworkElement = Me

        Call Animar_Altura(Tela, CInt(Tela.ActualHeight), CInt(Tela_Raiz.MinHeight), Nothing, CInt(Tempo), 0,
                           Sub()
                               Tela.Height = Tela_Raiz.MinHeight
                           End Sub, True)

        Call Animar_Largura(Tela, CInt(Tela.ActualWidth), CInt(Tela_Raiz.MinWidth), Nothing, CInt(Tempo), 0,
                            Sub()
                                Tela.Width = Tela_Raiz.MinWidth
                            End Sub, True)

        If Cancelado = False Then

            ' A confirmed close with no selected item leaves the product detail unchanged.
            If Entidade_Selecionada Is Nothing Then Exit Sub

            With Controlador.Detalhe_Produto

                ' Ordem, Codigo and Nome are written as a group while Desabilita_Buscas is True.
                ' The flag is back to False once all three are set.
                .Desabilita_Buscas = True

                .Valor_Salvar = Entidade_Selecionada.Ordem
                .Valor_Chave = Entidade_Selecionada.Codigo
                .Valor_Detalhe = Entidade_Selecionada.Nome

                .Desabilita_Buscas = False

            End With

        End If

    End Sub

#End Region

#Region "Filial"

    Private Sub Text_Filial_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Filial.Clicou_Lupa

        ' Detalhe_Filial.Selecionar builds the branch search panel itself. The code below finds
        ' that panel in Tela_Raiz to size the screen around it.
        Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Text_Filial, Nothing, Text_Filial.Text,
                                              Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(10, 10, 10, 10),
                                              Nothing, False, False, Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")

        ' Matching on the exact type excludes subclasses. If no such child exists, FirstOrDefault
        ' gives Nothing and the resize is skipped.
        Dim _Pesquisa_Filiais As Tela_Busca_Basicos(Of Filiais, Filiais) = CType((From telas As UIElement In Tela_Raiz.Children
                                                                                  Where telas.GetType = GetType(Tela_Busca_Basicos(Of Filiais, Filiais))
                                                                                  Select telas).FirstOrDefault, Tela_Busca_Basicos(Of Filiais, Filiais))

        If _Pesquisa_Filiais IsNot Nothing Then

            Dim Janela As Window = Janela_Responsavel
            Dim Tela As FrameworkElement = Me

            ' The size is a fixed 392 by 508 plus the panel's padding. With a padding of 10 on
            ' every side, Altura is 412 and Largura is 528.
            Dim Altura As Decimal = CDec(392 + (_Pesquisa_Filiais.Padding.Top + _Pesquisa_Filiais.Padding.Bottom))
            Dim Largura As Decimal = CDec(508 + (_Pesquisa_Filiais.Padding.Right + _Pesquisa_Filiais.Padding.Left))

            ' These handlers are attached each time the magnifier is clicked. When the panel
            ' unloads, the screen shrinks back to Tela_Raiz's minimums.
            AddHandler _Pesquisa_Filiais.Unloaded,
                Sub()
                    Call Animar_Altura(Tela, CInt(Tela.ActualHeight), CInt(Tela_Raiz.MinHeight), Nothing, 100, 0,
                                       Sub()
                                           Tela.Height = Tela_Raiz.MinHeight
                                       End Sub, True)

                    Call Animar_Largura(Tela, CInt(Tela.ActualWidth), CInt(Tela_Raiz.MinWidth), Nothing, 100, 0,
                                        Sub()
                                            Tela.Width = Tela_Raiz.MinWidth
                                        End Sub, True)
                End Sub

            ' When the panel loads, the screen grows to Altura by Largura. As in the product
            ' lookup, the height completion sets the host window's width and the width completion
            ' sets its height.
            AddHandler _Pesquisa_Filiais.Loaded,
                Sub()
                    Call Animar_Altura(Tela, CInt(Tela.ActualHeight), CInt(Altura), Nothing, 100, 0,
                                       Sub()
                                           Tela.Height = CDbl(Altura)
                                           If TypeOf Janela Is JaltaRioJanela_Host Then
                                               Janela.Width = CDbl(Largura)
                                           End If
                                       End Sub, False)

                    Call Animar_Largura(Tela, CInt(Tela.ActualWidth), CInt(Largura), Nothing, 100, 0,
                                        Sub()
                                            Tela.Width = CDbl(Largura)
                                            If TypeOf Janela Is JaltaRioJanela_Host Then
                                                Janela.Height = CDbl(Altura)
                                            End If
                                        End Sub, False)
                End Sub

        End If

    End Sub

#End Region

#End Region

#Region "Movimento"

#Region "Eventos da Tela"

    ''' <summary>
    ''' Takes no parameters so the Ctrl+P handler can call it directly.
    ''' </summary>
    Private Sub btnImprimir_Click() Handles btnImprimir.Click

        ' Clears error marks left by an earlier attempt before validating again.
        Limpa_Mensagens_Erro(Me)

        ' Typed as Object so Mensagem_Erro can be set late-bound on either a text box or the
        ' combo. It stays btnImprimir when the exception names no known field, and the dialog
        ' returns focus to it.
        Dim Controle_Focu As Object

        Controle_Focu = btnImprimir

        Try
            ' The print action is logged only if the search throws nothing.
            Controlador.Pesquisar_Estoque_Analitico()

            Call S9_Classe_Dados.Util.Log.Log.Escrever(
                S9_Classe_Dados.Util.Log.Enum.Modulo.Relatorios,
                S9_Classe_Dados.Util.Log.Enum.Telas.Relatorio_Estoque_Analitico,
                S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Imprimiu_Relatorio, "Imprimiu relatório - " & JaltaRio_Funcoes.Ex_Enumeradores.Ler_Nome(Controlador.Tipo_Relatorio))

        Catch Excecao_CampoObrigatorioBranco As Excecoes.Validacao.Campo_Obrigatorio_Branco

            ' The controller reports the field as a string. Any name other than "Filial" or "Ano"
            ' still shows the dialog, but no field is marked.
            Select Case Excecao_CampoObrigatorioBranco.Nome_Campo

                Case "Filial"

                    Controle_Focu = Text_Filial

                    Controle_Focu.Mensagem_Erro = Excecao_CampoObrigatorioBranco.Message

                Case "Ano"

                    Controle_Focu = Combo_Ano

                    Controle_Focu.Mensagem_Erro = Excecao_CampoObrigatorioBranco.Message


            End Select

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Excecao_CampoObrigatorioBranco.Message, , , False, , Tamanhos_Dialogo_Modal.Pequeno, , Controle_Focu)

        Catch Excecao_CampoIncorreto As Excecoes.Validacao.Campo_Incorreto

            Select Case Excecao_CampoIncorreto.Nome_Campo

                ' An access problem with the branch is flagged on the branch field.
                Case "Filial Acesso"

                    Controle_Focu = Text_Filial

                    Controle_Focu.Mensagem_Erro = Excecao_CampoIncorreto.Message

            End Select

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Excecao_CampoIncorreto.Message, , , False, , Tamanhos_Dialogo_Modal.Pequeno, , Controle_Focu)

        Catch ex As Exception

            ' Any other failure is shown as a plain error, with focus going back to the print
            ' button.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, , , False, , Tamanhos_Dialogo_Modal.Pequeno, , Controle_Focu)

        End Try

    End Sub

#End Region

#Region "Controlador"

    ''' <summary>
    ''' The wait indicator is shown first. Its callback's Task.Run only queues
    ''' Abrir_Relatorio_Estoque_Analitico back onto the UI thread through BeginInvoke, so the report
    ''' opens on the dispatcher after the indicator is up.
    ''' </summary>
    Private Sub Controlador_Pesquisa_Concluida() Handles Controlador.Pesquisa_Concluida

        Call Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, False, 300, 0, True,
                         Async Sub()
                             Await Task.Run(Sub()
                                                Dispatcher.BeginInvoke(Sub()
                                                                           Controlador.Abrir_Relatorio_Estoque_Analitico()
                                                                       End Sub)
                                            End Sub)
                         End Sub, Nothing, True, Nothing)

    End Sub

#End Region

#Region "Eventos de Teclado"

    Private Sub Tela_Rel_Estoque_Analitico_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Every key is marked handled up front. The branches reset Handled to False for keys this
        ' screen does not consume, so those keys keep routing.
        e.Handled = True

        ' The bitwise And tests only the Control bit, so Ctrl+Shift+P also counts as Ctrl+P.
        Dim ctrl As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key

            Case Key.P

                If ctrl Then

                    ' A disabled print button also blocks the shortcut.
                    If btnImprimir.IsEnabled Then

                        btnImprimir_Click()

                    End If

                Else

                    e.Handled = False

                End If

            Case Key.Escape

                ' Escape closes the screen through the control buttons, the same way as clicking
                ' close.
                Botoes_Controle_Tela.Fechar()

            Case Else

                e.Handled = False

        End Select
    End Sub


    Private Sub Tela_Rel_Estoque_Analitico_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method keeps its value per instance across calls. Later
        ' Loaded events, such as after re-docking, therefore do not move the focus again.
        Static _focusRequested As Boolean = False

        If _focusRequested Then
            Exit Sub
        End If

        _focusRequested = True

        ' Moves focus to the first focusable element, following tab order.
        MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

#End Region

#End Region

End Class
