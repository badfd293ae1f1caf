' Lets the user pick a branch and a supplier, then builds a distribution report in two query
' stages and opens it. The magnifier on either text box opens a search screen inside Tela_Raiz and
' animates this screen up to the search's size; when the window is a JaltaRioJanela_Host, the
' window is resized too. When the search ends, the screen shrinks back to Tela_Raiz's minimum
' size. Printing calls Controlador.Pesquisar_Distribuicao, whose Pesquisa_Concluida event starts
' Controlador_Sub.Pesquisar_Sub, and Controlador_Sub's completion opens the report from its Lista
' behind a waiting spinner.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Effects
Imports System.Windows.Threading
Imports JaltaRio_Funcoes
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util.Log
Imports S9_Classe_Dados.Util.Log.[Enum]
Imports JaltaRioControls
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Boletos
Imports S9_Ambiente
Imports S9_Classes
Imports S9_Excecao
Imports S9_Excecao.Excecoes
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados
Imports S9_Funcoes

Public Class Tela_Rel_Distribuicao
   Inherits JaltaRioControls.JaltaRioTela_Acoplavel


#Region "Atributos"

   ''' <summary>
   ''' First-stage query object and the screen's DataContext; its Detalhe_Filial and
   ''' Detalhe_Fornecedor hold the selected branch and supplier, whose Valor_Salvar values feed the
   ''' second stage.
   ''' </summary>
   Private WithEvents Controlador As New Classe_Distribuicao_Relatorio
   ''' <summary>
   ''' Second-stage query; its Lista is what the report is finally opened with.
   ''' </summary>
   Private WithEvents Controlador_Sub As New Classe_Distribuicao_Sub_Relatorio
   ''' <summary>
   ''' Spinner shown while the report is being opened.
   ''' </summary>
   Dim Tela_Espera As New Espera_Circular()

   ''' <summary>
   ''' Replaced by a new instance on every supplier magnifier click; being WithEvents, the
   ''' Terminou_Pesquisa handler is rewired to each new instance on assignment.
   ''' </summary>
   Dim WithEvents _Pesquisa_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)

   ''' <summary>
   ''' Control that the validation dialog returns focus to.
   ''' </summary>
   Dim Objeto_Foco As Object
   ''' <summary>
   ''' Duration passed as CInt(Tempo) to the supplier search animations; the branch search uses a
   ''' literal 100 instead.
   ''' </summary>
   Dim Tempo As Decimal = 100

#End Region

   Public Sub New()

      InitializeComponent()

      ' Bindings in the XAML resolve against Controlador.
      DataContext = Controlador

   End Sub

   Private Sub Text_Filial_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Filial.Clicou_Lupa

      With Controlador.Detalhe_Filial

         .Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Text_Filial,,
                     Text_Filial.Text,,,, "",,, New Thickness(10, 50, 10, 10))

      End With

      ' Looks for the branch search screen among Tela_Raiz's children after Selecionar; the
      ' GetType equality matches only that exact generic type, not subclasses, and when none is
      ' found no resizing is attached.
      Dim Tela_Busca As Tela_Busca_Basicos(Of Filiais, Filiais) =
         CType(Tela_Raiz.Children.Cast(Of Object).
               Select(Function(Telas) CType(Telas, UIElement)).
               Where(Function(Telas) Telas.GetType() = GetType(Tela_Busca_Basicos(Of Filiais, Filiais))).
               Select(Function(Telas) Telas).FirstOrDefault(), Tela_Busca_Basicos(Of Filiais, Filiais))

      If Tela_Busca IsNot Nothing Then

         ' Captured into locals so the event lambdas below use these values when they run later.
         Dim JanelaResponsavel As Window = Janela_Responsavel
         Dim Tela As FrameworkElement = Me
         ' Target size is the search's base 400 x 508 plus its padding; e.g. top 50 and bottom 10
         ' give a height of 460, left and right 10 each give a width of 528.
         Dim AlturaAlvo As Decimal = CDec(400 + (Tela_Busca.Padding.Top + Tela_Busca.Padding.Bottom))
         Dim LarguraAlvo As Decimal = CDec(508 + (Tela_Busca.Padding.Right + Tela_Busca.Padding.Left))

         ' When the search is removed, both dimensions animate back to Tela_Raiz's minimum; each
         ' completion sets the exact value, so the CInt rounding used by the animation does not
         ' persist.
         AddHandler Tela_Busca.Unloaded, Sub()

                                            Modulo_Animacoes.Animar_Altura(Tela, CInt(Tela.ActualHeight), CInt(Tela_Raiz.MinHeight), Nothing, 100, 0,
                                                                           Sub()

                                                                              Tela.Height = Tela_Raiz.MinHeight

                                                                           End Sub, True)

                                            Modulo_Animacoes.Animar_Largura(Tela, CInt(Tela.ActualWidth), CInt(Tela_Raiz.MinWidth), Nothing, 100, 0,
                                                                            Sub()

                                                                               Tela.Width = Tela_Raiz.MinWidth

                                                                            End Sub, True)

                                         End Sub

         ' When the search appears, the screen grows to the target size; the height animation's
         ' completion sets the host window's width, and the width animation's completion sets its
         ' height.
         AddHandler Tela_Busca.Loaded, Sub()

                                          Modulo_Animacoes.Animar_Altura(Tela, CInt(Tela.ActualHeight), CInt(AlturaAlvo), Nothing, 100, 0,
                                                                         Sub()

                                                                            Tela.Height = CDbl(AlturaAlvo)

                                                                            If TypeOf JanelaResponsavel Is JaltaRioJanela_Host Then
                                                                               JanelaResponsavel.Width = CDbl(LarguraAlvo)
                                                                            End If

                                                                         End Sub, False)

                                          Modulo_Animacoes.Animar_Largura(Tela, CInt(Tela.ActualWidth), CInt(LarguraAlvo), Nothing, 100, 0,
                                                                          Sub()

                                                                             Tela.Width = CDbl(LarguraAlvo)

                                                                             If TypeOf JanelaResponsavel Is JaltaRioJanela_Host Then
                                                                                JanelaResponsavel.Height = CDbl(AlturaAlvo)
                                                                             End If

                                                                          End Sub, False)

                                       End Sub

      End If

   End Sub

   Private Sub Text_Fornecedor_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Fornecedor.Clicou_Lupa

      ' Filter panel handed to the search, with its save and clear buttons hidden.
      Dim Tela_Cli_For_Movimento As New CustomerSupplierSearchFilterView
      Tela_Cli_For_Movimento.B_Gravar.Visibility = Visibility.Hidden
      Tela_Cli_For_Movimento.B_Limpar.Visibility = Visibility.Hidden

      ' The string array lists the three layouts the search can switch between; "Nome" and
      ' "Últimos Acessados" are passed alongside them.
      _Pesquisa_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For,
                                                 Tela_Cli_For)("Fornecedores - Busca",
                                                  New String() {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"
                                                  }, "Estilo_Expander_Busca_Movimento",
                                                         "Estilo_Borda_Externa_Movimento",
                                                         "Nome",
                                                         Tela_Cli_For_Movimento,
                                                         ,
                                                         ,
                                                         ,
                                                         ,
                                                         ,
                                                         "",
                                                         "Últimos Acessados",
                                                         ,
                                                         True,
                                                         ,
                                                         ,
                                                         ,
                                                         New Classe_Cli_For(),
                                                         ,
                                                         ,
                                                         "",
                                                         )

      ' Photos are searched only while the complete layout is active, so the flag is updated
      ' whenever the user changes template.
      AddHandler _Pesquisa_Cliente.Alterou_Template, Sub(send, Nome_Template)

                                                        _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")

                                                     End Sub

      ' Same rule applied to whichever layout the search starts in.
      _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = (_Pesquisa_Cliente.Layout_Inicial = "Busca_Completa_CliFor")

      With _Pesquisa_Cliente.Controlador.Controlador_Filtro

         .Limpar_Propriedades()

         .Tipo_Cliente = False
         .Tipo_Comissionado = False
         .Tipo_Outros = False
         .Tipo_Revendedor = False
         .Tipo_Fornecedor = True
         .Tipo_Funcionario = False
         .Todos_Ativo_Inativo = False
         .Ativo = True

         ' Three records per result page.
         .Registros_Pagina = 3

      End With

      ' These minimum sizes are also the animation targets below.
      _Pesquisa_Cliente.MinHeight = 532
      _Pesquisa_Cliente.MinWidth = 908

      Dim Janela As Window = Janela_Responsavel
      Dim ElementoBusca As FrameworkElement = Me

      ' Height and width animate together; the height completion sizes the host window's width.
      Modulo_Animacoes.Animar_Altura(ElementoBusca, CInt(ElementoBusca.ActualHeight), CInt(_Pesquisa_Cliente.MinHeight), Nothing, CInt(Tempo), 0,
                                     Sub()

                                        ElementoBusca.Height = _Pesquisa_Cliente.MinHeight

                                        If TypeOf Janela Is JaltaRioJanela_Host Then
                                           Janela.Width = _Pesquisa_Cliente.MinWidth
                                        End If

                                     End Sub, False)

      Modulo_Animacoes.Animar_Largura(ElementoBusca, CInt(ElementoBusca.ActualWidth), CInt(_Pesquisa_Cliente.MinWidth), Nothing, CInt(Tempo), 0,
                                      Sub()

                                         ' Search starts invisible so Exibir can bring it in over
                                         ' Tempo milliseconds.
                                         _Pesquisa_Cliente.Opacity = 0

                                         ' Opened only inside the width animation's completion, so
                                         ' the search appears once the screen has reached its full
                                         ' width.
                                         _Pesquisa_Cliente.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Chk_Mostrar, Text_Fornecedor.Text,
                                                                         New Thickness(30, 45, 30, 25), Text_Fornecedor,
                                                                         False, True, True, True, True)

                                         _Pesquisa_Cliente.Exibir(CInt(Tempo), 0, Nothing, True)

                                         ElementoBusca.Width = _Pesquisa_Cliente.MinWidth

                                         If TypeOf Janela Is JaltaRioJanela_Host Then
                                            Janela.Height = _Pesquisa_Cliente.MinHeight
                                         End If

                                      End Sub, False)

   End Sub

   ''' <summary>
   ''' Runs whether the search was confirmed or cancelled; the screen always shrinks back, and the
   ''' supplier value changes only for a confirmed, non-null selection.
   ''' </summary>
   Private Sub _Pesquisa_Cliente_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Cliente.Terminou_Pesquisa

      Dim ElementoFinal As FrameworkElement = Me

      Modulo_Animacoes.Animar_Altura(ElementoFinal, CInt(ElementoFinal.ActualHeight), CInt(Tela_Raiz.MinHeight), Nothing, CInt(Tempo), 0,
                                     Sub()

                                        ElementoFinal.Height = Tela_Raiz.MinHeight

                                     End Sub, True)

      Modulo_Animacoes.Animar_Largura(ElementoFinal, CInt(ElementoFinal.ActualWidth), CInt(Tela_Raiz.MinWidth), Nothing, CInt(Tempo), 0,
                                      Sub()

                                         ElementoFinal.Width = Tela_Raiz.MinWidth

                                      End Sub, True)

      If Not Cancelado Then
         If Entidade_Selecionada Is Nothing Then
            Exit Sub
         Else
            ' The selected record's Ordem becomes the supplier value that the second query
            ' receives.
            Controlador.Detalhe_Fornecedor.Valor_Salvar = CType(Entidade_Selecionada, Cli_For).Ordem
         End If
      End If
   End Sub

   Private Sub btnImprimir_Click() Handles btnImprimir.Click

      ' Report available only when Corporate is enabled; otherwise a dialog is shown and nothing
      ' runs.
      If Not Ambiente.Seguranca.Habilita_Corporate Then

         Dialogo.Exibir(Tela_Raiz, Tela_Em_Si,
                        "Atenção",
                        "Este relatório é exclusivo das versões Corporate / Corporate Plus.",,,,,,, btnImprimir)

         Exit Sub

      End If

      Try
         ' Only starts the first stage; the report opens later from the completion handlers. The
         ' log entry is written only if this call does not throw.
         Controlador.Pesquisar_Distribuicao()
         Log.Escrever(Modulo.Venda,
                          Telas.Recebimentos_Medicao,
                          Acao_INTERMEDIARIO.ADICIONAR,
                          "Imprimiu relatório")

      Catch Ex As Campo_Obrigatorio_Branco

         ' Only a missing Filial gets handling here: the message goes onto the text box and a
         ' dialog that returns focus to it.
         Select Case Ex.Nome_Campo
            Case "Filial"
               Objeto_Foco = Text_Filial
               Text_Filial.Mensagem_Erro = Ex.Message
               ' Constructing the Dialogo shows it; Objeto_Foco is passed as the control to focus
               ' afterwards.
               Dim Ativar_Foco_Depois As Dialogo = New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", Ex.Message,,,,,,, Objeto_Foco, False)

         End Select

      Catch ex As Exception
         ' Any other failure is shown with its message.
         Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Não foi possível imprimir", ex.Message)

      End Try

   End Sub

   ''' <summary>
   ''' Marked handled; on error the message is shown and focus moves to the next control, otherwise
   ''' the second stage starts.
   ''' </summary>
   Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida

      e.Handled = True

      If e.Exception IsNot Nothing Then
         Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message,,,,,,,,
                        Sub()

                           MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

                        End Sub)

      Else

         Try
            ' Branch value is converted with CInt; the supplier value and Controlador.Mostrar are
            ' passed as they are.
            Controlador_Sub.Pesquisar_Sub(Controlador.Mostrar, CInt(Controlador.Detalhe_Filial.Valor_Salvar), Controlador.Detalhe_Fornecedor.Valor_Salvar)
         Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message,,,,,,, btnImprimir)

         End Try

      End If


   End Sub


   ''' <summary>
   ''' Second-stage completion: errors are shown the same way as in the first stage, otherwise the
   ''' report is opened.
   ''' </summary>
   Private Sub Controlador_Sub_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles Controlador_Sub.Pesquisa_Concluida

      e.Handled = True

      If e.Exception IsNot Nothing Then
         Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message,,,,,,,,
         Sub()

            MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

         End Sub)

      Else

         ' The spinner is displayed first; the callback's Task.Run only posts work back to the
         ' Dispatcher, so Abrir_Relatorio runs on the UI thread after the spinner is shown.
         Modulo_Animacoes.Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si,,,,,
                  Async Sub()

                     Await Task.Run(Sub()

                                       Dispatcher.BeginInvoke(Sub()

                                                                 ' Set before opening so the report has btnImprimir
                                                                 ' as its focus target.
                                                                 Relatorio.Retorno_Foco = btnImprimir
                                                                 Controlador.Abrir_Relatorio(Controlador_Sub.Lista)

                                                              End Sub)

                                    End Sub)

                  End Sub, , True)

      End If


   End Sub

   ''' <summary>
   ''' Ctrl+P prints when the button is enabled and Escape closes the screen; every other key is
   ''' released to normal handling by resetting Handled.
   ''' </summary>
   Private Sub Tela_Rel_Distribuicao_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
      e.Handled = True

      ' Tests only the Control bit, so Ctrl+Shift+P also prints.
      Dim Control As Boolean = ((Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control)

      Select Case e.Key

         Case Key.P

            If Control Then

               If btnImprimir.IsEnabled Then
                  btnImprimir_Click()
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


   Private Sub Tela_Rel_Distribuicao_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded

      ' Static keeps the flag across later Loaded events, which fire again when the screen is
      ' re-added to the visual tree, so the initial focus happens only once.
      Static _loadedFocusDone As Boolean = False

      If _loadedFocusDone Then Exit Sub

      _loadedFocusDone = True

      Text_Filial.Focus()

   End Sub

#Region "JaltaRioAjuda"

   Private Sub B_Ajuda_Rel_Distribuicao_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Rel_Distribuicao.MouseUp

      ' Static holds the popup between clicks; a new one opens only when none exists or the
      ' previous one is closed, so repeated clicks never stack popups.
      Static _ajudaPopup As Ajuda_Rel_Distribuicao

      If _ajudaPopup Is Nothing OrElse _ajudaPopup.Situacao = JaltaRioPopup_Situacao.Fechado Then

         _ajudaPopup = New Ajuda_Rel_Distribuicao

         _ajudaPopup.Mostrar(Me, B_Ajuda_Rel_Distribuicao)

      End If

   End Sub
#End Region


   ''' <summary>
   ''' While the screen is not docked, double clicks on the control bar are swallowed; when docked
   ''' they pass through.
   ''' </summary>
   Private Sub Tela_Rel_Distribuicao_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick

      If Not Me.Acoplado Then
         e.Handled = True
      Else
         e.Handled = False
      End If

   End Sub


End Class
