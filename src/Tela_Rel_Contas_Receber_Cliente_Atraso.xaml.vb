' Screen for the overdue-receivables report: it gathers filters into a controller, runs the search
' and opens the report, and also saves and loads the customer letter text as .CCC files and saves
' margin settings. The constructor preloads the current branch into the controller and then binds
' the controller as DataContext. Printing calls Pesquisar_Cliente_Atraso, and when the controller
' raises Pesquisa_Concluida the handler either shows the error or opens the report behind a wait
' animation. Lookup buttons open selection dialogs that write the chosen entity back into
' controller details. Keyboard shortcuts, first-load focus and help popups round out the screen.
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util.Log
Imports JaltaRio_Classe_Dados
Imports S9_Funcoes
Imports S9_Excecao
Imports S9_Excecao.Excecoes.Validacao
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Utilitarios_Dados
Imports System.Windows.Input

Public Class ReceivableOverdueReportScreen
    Inherits JaltaRioTela_Acoplavel
#Region "Propriedades"
    ''' <summary>
    ''' Declared WithEvents so Controlador_Pesquisa_Concluida can handle its Pesquisa_Concluida
    ''' event. It is also the DataContext, so the XAML bindings read and write its properties.
    ''' </summary>
    Private WithEvents Controlador As New Classe_Contas_Receber_Cliente_Atraso_Relatorio
    ''' <summary>
    ''' Set only by B_Gravar_Texto_Click. B_Ler_Texto_Click declares a local of the same name, so
    ''' loading a file leaves this field unchanged.
    ''' </summary>
    Private Caminho_Arquivo As String
#End Region

#Region "Construtor"

    Public Sub New()

        InitializeComponent()

        ' The branch key, description and save value are written while Desabilita_Buscas is True,
        ' and the flag is reset afterwards. The customer selection further down uses the same
        ' bracket.
        Me.Controlador.Detalhe_Filial.Desabilita_Buscas = True

        Me.Controlador.Detalhe_Filial.Valor_Chave = CInt(Ambiente.Filial_Atual.Instancia.Codigo)
        Me.Controlador.Detalhe_Filial.Valor_Detalhe = Ambiente.Filial_Atual.Instancia.Nome
        Me.Controlador.Detalhe_Filial.Valor_Salvar = Ambiente.Filial_Atual.Instancia.Ordem

        Me.Controlador.Detalhe_Filial.Desabilita_Buscas = False

        ' The DataContext is assigned after the branch values are filled, so the bindings show the
        ' preloaded branch from the start.
        Me.DataContext = Me.Controlador

    End Sub
#End Region

    ''' <summary>
    ''' Takes no parameters, which the Handles clause accepts, so the Ctrl+P shortcut can call it
    ''' directly.
    ''' </summary>
    Private Sub btnImprimir_Click() Handles btnImprimir.Click

        Dim Controle As Object = Nothing
        Dim Mensagem_Erro As String = ""

        Try

            ' The success log is written only if the search returns without throwing. Validation
            ' failures arrive as Campo_Obrigatorio_Branco and any other failure as a generic
            ' Exception.
            Me.Controlador.Pesquisar_Cliente_Atraso()

            Dim Resultado As String = "Imprimiu relatório"
            Log.Escrever([Enum].Modulo.Telas, [Enum].Telas.Tela_Rel_Contas_Receber_Cliente_Atraso, [Enum].Acao_INTERMEDIARIO.Imprimir, Resultado)

        Catch ex As Campo_Obrigatorio_Branco

            ' Matches the exception's field label against literal names. Any other field name
            ' leaves Controle as Nothing, so the dialog still shows the message but gets no
            ' control and no field error is set.
            Select Case ex.Nome_Campo
                Case "Data Inicial"
                    Controle = Me.Data_De
                    Me.Data_De.Mensagem_Erro = ex.Message
                Case "Data Final"
                    Controle = Me.Data_Ate
                    Me.Data_Ate.Mensagem_Erro = ex.Message
            End Select
            Mensagem_Erro = ex.Message

            ' The matched date control is passed in the argument slot that is Nothing in the
            ' generic error dialog below, so only validation warnings carry a control.
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", Mensagem_Erro, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.MEDIO, Nothing, Controle, Nothing, "", TextAlignment.Center, False, True, False)

        Catch ex As Exception

            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.MEDIO, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub

        End Try

    End Sub

    ''' <summary>
    ''' Marks the event handled. With an exception it shows the message, and a callback moves
    ''' keyboard focus to the next element. Otherwise it shows a circular wait animation and opens
    ''' the report from the animation's callback.
    ''' </summary>
    Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida

        e.Handled = True

        If e.Exception IsNot Nothing Then

            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", e.Exception.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.MEDIO, Nothing, Nothing,
                           New Dialogo.CallBack_Opcional(Sub()
                                                             Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
                                                         End Sub), "", TextAlignment.Center, False, True, False)

        Else

            Dim espera As New Espera_Circular

            ' Task.Run moves the callback off the UI thread, and Dispatcher.BeginInvoke queues the
            ' actual work back onto it, because setting Retorno_Foco and opening the report touch
            ' UI objects. Retorno_Foco is assigned before Abrir_Relatorio runs.
            Modulo_Animacoes.Exibir_Tela(espera, Me.Tela_Raiz, Me.Tela_Em_Si, False, 300, 0, True,
                                         Async Sub()
                                             Await Task.Run(Sub()
                                                                Me.Dispatcher.BeginInvoke(Sub()
                                                                                              Relatorio.Retorno_Foco = Me.btnImprimir
                                                                                              Me.Controlador.Abrir_Relatorio()
                                                                                          End Sub)
                                                            End Sub)
                                         End Sub, Nothing, True, Nothing)

        End If

    End Sub

#Region "Eventos da tela"

#Region "Atalhos de teclado"

    ''' <summary>
    ''' Every key starts as handled and is released again unless the screen consumes it. Only Ctrl+P
    ''' and Escape stay handled.
    ''' </summary>
    Private Sub Tela_Contas_Receber_Cliente_Atraso_Relatorio_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        e.Handled = True

        ' A bit test on the modifier flags, so Ctrl+Shift+P also counts as Ctrl+P.
        Dim Control As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key

            Case Key.P

                If Control Then

                    ' A disabled print button makes Ctrl+P do nothing, but the key is still marked
                    ' handled.
                    If Me.btnImprimir.IsEnabled Then

                        Me.btnImprimir_Click()

                    End If

                Else
                    ' Plain P is left unhandled so it keeps routing to other handlers.
                    e.Handled = False
                End If

            Case Key.Escape

                ' Escape always closes the screen through the control-button bar.
                Me.Botoes_Controle_Tela.Fechar()

            Case Else

                e.Handled = False

        End Select

    End Sub

#End Region

    Private Sub Tela_Contas_Receber_Cliente_Atraso_Relatorio_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' A Static local in an instance method persists per instance. Focus therefore goes to
        ' Filial only on the first Loaded event, and later Loaded events, such as after
        ' re-parenting, leave focus alone.
        Static Primeira_Vez As Boolean = False
        If Primeira_Vez Then Exit Sub
        Primeira_Vez = True

        Me.Filial.Focus()

    End Sub

    ''' <summary>
    ''' When the screen is not docked (Acoplado False), double-clicks on the control-button bar are
    ''' swallowed. When docked, they pass through.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick

        If Not Me.Acoplado Then

            e.Handled = True

        Else

            e.Handled = False

        End If

    End Sub

    Private Sub B_Ajuda_Margem_Superior_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Margem_Superior.MouseUp

        ' Kept per instance between clicks. A new popup is created and shown only when none exists
        ' yet or the previous one reports Fechada_Nao_Mostrar, so clicking while a popup is in any
        ' other state does nothing.
        Static Ajuda_Popup As Ajuda_Carta_Cliente_Conta_Caderno_Margem_Superior

        If Ajuda_Popup Is Nothing OrElse Ajuda_Popup.Situacao = JaltaRioPopup_Situacao.Fechada_Nao_Mostrar Then

            Ajuda_Popup = New Ajuda_Carta_Cliente_Conta_Caderno_Margem_Superior
            Ajuda_Popup.Mostrar(Me, Me.B_Ajuda_Margem_Superior, Nothing)

        End If

    End Sub

    Private Sub Data_Ate_Data_Selecionada_Changed(sender As Object, e As RoutedEventArgs) Handles Data_Ate.Data_Selecionada_Changed

        ' Choosing an end date clears both the error and the warning on the start date, but only
        ' when an error is present. A warning alone is left as is.
        If String.IsNullOrEmpty(Me.Data_De.Mensagem_Erro) = False Then

            Me.Data_De.Mensagem_Erro = ""
            Me.Data_De.Mensagem_Atencao = ""

        End If

    End Sub

#Region "Lupas"

    ''' <summary>
    ''' The predicate F.Codigo &lt;&gt; 0 keeps code-zero branches out of the list. The field's
    ''' current text is passed as the search text, and the chosen value is written into
    ''' Detalhe_Filial, the same detail the constructor preloads.
    ''' </summary>
    Private Sub Filial_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Filial.Clicou_Lupa

        Me.Controlador.Detalhe_Filial.Selecionar(Me.Tela_Raiz,
                                                 Me.Tela_Em_Si,
                                                 "Filiais - Busca",
                                                 Me.Cliente1,
                                                 Nothing,
                                                 Me.Filial.Text,
                                                 Nothing,
                                                 Function(F) F.Codigo <> 0,
                                                 Nothing,
                                                 "",
                                                 Nothing,
                                                 Nothing,
                                                 New Thickness,
                                                 Me.Filial,
                                                 False,
                                                 False,
                                                 Ambiente.Estilo_Borda_Fundo_Modulos.Telas_Raiz_Detalhes,
                                                 Nothing,
                                                 0,
                                                 True,
                                                 True,
                                                 True,
                                                 "")

    End Sub

    ''' <summary>
    ''' Same call pattern as the branch lookup, with the same Codigo &lt;&gt; 0 predicate, writing
    ''' into Detalhe_Classe_Cliente and passing Data_De where the branch lookup passes Cliente1.
    ''' </summary>
    Private Sub Classe_Cliente_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Classe_Cliente.Clicou_Lupa

        Me.Controlador.Detalhe_Classe_Cliente.Selecionar(Me.Tela_Raiz,
                                                         Me.Tela_Em_Si,
                                                         "Classes de Cliente - Busca",
                                                         Me.Data_De,
                                                         Nothing,
                                                         Me.Classe_Cliente.Text,
                                                         Nothing,
                                                         Function(F) F.Codigo <> 0,
                                                         Nothing,
                                                         "",
                                                         Nothing,
                                                         Nothing,
                                                         New Thickness,
                                                         Me.Classe_Cliente,
                                                         False,
                                                         False,
                                                         Ambiente.Estilo_Borda_Fundo_Modulos.Telas_Raiz_Detalhes,
                                                         Nothing,
                                                         0,
                                                         True,
                                                         True,
                                                         True,
                                                         "")

    End Sub

    ''' <summary>
    ''' Customer lookup built from the generic Tela_Busca_Simples with three layout names. The
    ''' screen grows to the search's minimum size, the search fades in, and on finish the screen
    ''' shrinks back and copies the chosen customer into Detalhe_Cliente.
    ''' </summary>
    Private Sub Cliente1_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Cliente1.Clicou_Lupa


        Dim Busca_CliFor As New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Clientes - Busca", {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, "Estilo_Expander_Busca_Financeiro", "Estilo_Borda_Externa_Financeiro", "Nome", New CustomerSupplierSearchFilterView(),
                                                                          Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False,
                                                                          Ambiente.Versao_Shop.Financeiro, New Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)

        ' Any template change turns photo search on and never off again, even when switching back
        ' to a simpler layout.
        AddHandler Busca_CliFor.Alterou_Template, Sub()
                                                      Busca_CliFor.Controlador.Pesquisar_Fotos = True
                                                  End Sub

        ' Assigns the result of the comparison: photos are searched at start only when the initial
        ' layout is "Busca_Completa_CliFor".
        Busca_CliFor.Controlador.Pesquisar_Fotos = Busca_CliFor.Layout_Inicial = "Busca_Completa_CliFor"

        With Busca_CliFor.Controlador.Controlador_Filtro
            ' Clears leftover filter values first, then restricts the search to active records of
            ' the customer type only, three per page.
            .Limpar_Propriedades()
            .Tipo_Cliente = True
            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = False
            .Tipo_Funcionario = False
            .Registros_Pagina = 3
            .Ativo = True

        End With

        ' The screen is animated back to the root's minimum height and width before the cancel
        ' check, so the size is restored whether or not a customer was chosen.
        AddHandler Busca_CliFor.Terminou_Pesquisa, Sub(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento)

                                                       Dim Janela As System.Windows.Window = Me.Janela_Responsavel
                                                       Dim Tela_Retorno As FrameworkElement = Me

                                                       Modulo_Animacoes.Animar_Altura(Tela_Retorno, CInt(Tela_Retorno.ActualHeight), CInt(Me.Tela_Raiz.MinHeight), 50, 100, 0,
                                                                                      Sub()
                                                                                          Tela_Retorno.Height = Me.Tela_Raiz.MinHeight
                                                                                      End Sub, True)

                                                       Modulo_Animacoes.Animar_Largura(Tela_Retorno, CInt(Tela_Retorno.ActualWidth), CInt(Me.Tela_Raiz.MinWidth), 50, 100, 0,
                                                                                       Sub()
                                                                                           Tela_Retorno.Width = Me.Tela_Raiz.MinWidth
                                                                                       End Sub, True)

                                                       ' Cancelling or finishing with no selection leaves
                                                       ' Detalhe_Cliente unchanged.
                                                       If Cancelado Or Entidade_Selecionada Is Nothing Then Exit Sub

                                                       ' Uses the same Desabilita_Buscas bracket as the
                                                       ' constructor while copying code, name and save
                                                       ' value.
                                                       Me.Controlador.Detalhe_Cliente.Desabilita_Buscas = True
                                                       Me.Controlador.Detalhe_Cliente.Valor_Chave = Entidade_Selecionada.Codigo
                                                       Me.Controlador.Detalhe_Cliente.Valor_Detalhe = Entidade_Selecionada.Nome
                                                       Me.Controlador.Detalhe_Cliente.Valor_Salvar = Entidade_Selecionada.Ordem
                                                       Me.Controlador.Detalhe_Cliente.Desabilita_Buscas = False

                                                   End Sub

        ' Captured into locals so the animation callbacks below refer to the window and element as
        ' they were when the lookup started.
        Dim Janela_Responsavel As System.Windows.Window = Me.Janela_Responsavel
        Dim Tela_Raiz_Parent As FrameworkElement = Me
        ' After the height animation ends, the height is fixed at the search's minimum height. If
        ' the hosting window is a JaltaRioJanela_Host, its width is set to the search's minimum
        ' width.
        Modulo_Animacoes.Animar_Altura(Tela_Raiz_Parent, CInt(Tela_Raiz_Parent.ActualHeight), CInt(Busca_CliFor.Altura_Minima), 50, 100, 0,
                                       Sub()
                                           Tela_Raiz_Parent.Height = Busca_CliFor.Altura_Minima
                                           If TypeOf Janela_Responsavel Is JaltaRioJanela_Host Then
                                               Janela_Responsavel.Width = Busca_CliFor.Largura_Minima
                                           End If
                                       End Sub, True)

        ' When the width animation finishes, the search is opened fully transparent and then faded
        ' in over 50 units. After that the final width is fixed and, for a JaltaRioJanela_Host,
        ' the window height is set.
        Modulo_Animacoes.Animar_Largura(Tela_Raiz_Parent, CInt(Tela_Raiz_Parent.ActualWidth), CInt(Busca_CliFor.Largura_Minima), 50, 100, 0,
                      Sub()
                          Busca_CliFor.Opacity = 0
                          Busca_CliFor.Abrir_Selecao(Me.Tela_Raiz,
                                                     Me.Tela_Em_Si,
                                                     Me.Classe_Cliente,
                                                     Me.Cliente1.Text,
                                                     New Thickness(40, 40, 40, 40),
                                                     Me.Cliente1,
                                                     False,
                                                     Me.Botoes_Controle_Tela.Mostrar_Chanfro, True, True, True)
                          JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(Busca_CliFor, 50, 0, Nothing, True)
                          Tela_Raiz_Parent.Width = Busca_CliFor.Largura_Minima
                          If TypeOf Janela_Responsavel Is JaltaRioJanela_Host Then
                              Janela_Responsavel.Height = Busca_CliFor.Altura_Minima
                          End If
                      End Sub, True)

    End Sub

    ''' <summary>
    ''' Same call shape as the other lookups but with Nothing where they pass the Codigo &lt;&gt; 0
    ''' predicate. It writes into Detalhe_Tipo and passes Combo_Endereco as the control argument.
    ''' </summary>
    Private Sub Contas_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Contas.Clicou_Lupa

        Me.Controlador.Detalhe_Tipo.Selecionar(Me.Tela_Raiz,
                                         Me.Tela_Em_Si,
                                         "Contas Bancárias - Busca",
                                         Me.Combo_Endereco,
                                         Nothing,
                                         Me.Contas.Text,
                                         Nothing,
                                         Nothing,
                                         Nothing,
                                         "",
                                         Nothing,
                                         Nothing,
                                         New Thickness,
                                         Me.Contas,
                                         False,
                                         False,
                                         Ambiente.Estilo_Borda_Fundo_Modulos.Telas_Raiz_Detalhes,
                                         Nothing,
                                         0,
                                         True,
                                         True,
                                         True,
                                         "")

    End Sub

#End Region

#Region " Caminhos e arquivos "

    ''' <summary>
    ''' Writes the controller's letter text to a file the user picks, starting in the application's
    ''' start-up folder. A cancelled dialog or an empty file name writes nothing.
    ''' </summary>
    Private Sub B_Gravar_Texto_Click(sender As Object, e As RoutedEventArgs) Handles B_Gravar_Texto.Click

        Dim O_Arq_Save As New System.Windows.Forms.SaveFileDialog
        With O_Arq_Save
            .Filter = "Texto Carta para Cliente em Atraso | *.CCC"
            .InitialDirectory = Ambiente.Sistema.StartUpPath

        End With

        If O_Arq_Save.ShowDialog <> Windows.Forms.DialogResult.Cancel Then
            If O_Arq_Save.FileName <> "" Then

                Caminho_Arquivo = O_Arq_Save.FileName

                ' This is a substring test, ignoring case, anywhere in the path. For example,
                ' "carta" becomes "carta.CCC", and a path already containing ".CCC" or ".ccc" is
                ' left unchanged.
                If Me.Caminho_Arquivo.IndexOf(".CCC", StringComparison.OrdinalIgnoreCase) < 0 Then

                    Caminho_Arquivo += ".CCC"

                End If

                ' This StreamWriter constructor overwrites an existing file and writes UTF-8.
                Dim Str_W As IO.StreamWriter = New IO.StreamWriter(Me.Caminho_Arquivo)

                Str_W.Write(Me.Controlador.Texto_Cliente)

                Str_W.Flush()
                Str_W.Close()

            End If
        End If

    End Sub

    ''' <summary>
    ''' Loads a .CCC file and replaces the controller's letter text with its whole contents. An
    ''' empty file replaces the current text with an empty string.
    ''' </summary>
    Private Sub B_Ler_Texto_Click(sender As Object, e As RoutedEventArgs) Handles B_Ler_Texto.Click

        Dim O_Arq_Open As New System.Windows.Forms.OpenFileDialog
        With O_Arq_Open
            .Filter = "Texto Carta para Cliente em Atraso | *.CCC"
            .InitialDirectory = Ambiente.Sistema.StartUpPath

        End With

        If O_Arq_Open.ShowDialog <> Windows.Forms.DialogResult.Cancel Then
            If O_Arq_Open.FileName <> "" Then
                ' This local shadows the Caminho_Arquivo field, so loading does not change the
                ' path remembered by the save handler.
                Dim Caminho_Arquivo As String = O_Arq_Open.FileName

                Dim Str_Reader As New IO.StreamReader(Caminho_Arquivo)

                Dim Texto As String = ""

                ' ReadToEnd consumes the whole stream on the first pass, so the loop body runs at
                ' most once.
                Do Until Str_Reader.EndOfStream

                    ' ReadToEnd keeps the line breaks, so the text loads as it was saved.
                    Texto += Str_Reader.ReadToEnd
                Loop

                Str_Reader.Close()

                Me.Controlador.Texto_Cliente = Texto

            End If

        End If

    End Sub

#End Region

#Region " Margens "

    ''' <summary>
    ''' Margins are not stored by this screen. The call passes False to the controller's
    ''' configuration object, which does the saving.
    ''' </summary>
    Private Sub B_Gravar_Margens_Click(sender As Object, e As RoutedEventArgs) Handles B_Gravar_Margens.Click

        Me.Controlador.Controlador_Configuracao.Salvar_Configuracoes(False)

    End Sub


#End Region

#End Region

End Class
