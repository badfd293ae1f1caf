' Drives a WPF screen that prints an order report from filter fields bound to a
' Classe_Pedidos_Entrada_Relatorio controller. The print click shows a circular wait overlay and
' starts the controller's search. The overlay is hidden either by that click's exception handlers
' or by the Pesquisa_Concluida handler, which opens the report once the search succeeds. The
' branch, product and supplier fields each open a search screen from their magnifier button. The
' screen grows to the search screen's size while it is open, shrinks back to Tela_Raiz's minimum
' size when it closes, and copies product and supplier picks into the controller's detail objects.
Imports JaltaRioControls
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports JaltaRio_Classe_Dados
Imports S9_Excecao
Imports S9_Utilitarios_Dados
Imports S9_Excecao.Excecoes
Imports S9_Excecao.Excecoes.Validacao
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados.Util
Imports S9_Classe_Dados.Util.Log
Imports S9_Classe_Dados.Util.Log.[Enum]

Public Class Tela_Rel_Pedidos
    Inherits JaltaRioTela_Acoplavel

#Region "Atributos / Objetos"

    ''' <summary>
    ''' Wait overlay created by each print click. It is a field because
    ''' Controlador_Pesquisa_Concluida later hides this same instance.
    ''' </summary>
    Private Tela_Espera_Circular As Espera_Circular
    Private Tempo As Decimal = 100
    Private _Buscando_Codigo As Boolean

    ''' <summary>
    ''' Replaced on every supplier magnifier click. Because the field is WithEvents, assigning a new
    ''' instance moves the Terminou_Pesquisa handler from the old search screen to the new one.
    ''' </summary>
    Private WithEvents _Pesquisa_Fornecedor As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)
    ''' <summary>
    ''' Replaced on every product magnifier click. As a WithEvents field, each assignment rewires
    ''' Terminou_Pesquisa to the new instance.
    ''' </summary>
    Private WithEvents _Pesquisa_Prod_Serv As Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)
#End Region

#Region "Propriedades"
    ''' <summary>
    ''' Report controller that holds the filters and runs the search. Its Pesquisa_Concluida event
    ''' drives the second half of printing.
    ''' </summary>
    Public WithEvents Controlador As Classe_Pedidos_Entrada_Relatorio
#End Region

#Region "Construtor / Destruidor"
    Public Sub New()
        ' The controller exists before InitializeComponent runs, so the WithEvents field is
        ' populated while the markup loads. It becomes the DataContext afterwards, so the XAML
        ' bindings resolve against it.
        Me.Controlador = New Classe_Pedidos_Entrada_Relatorio
        InitializeComponent()
        Me.DataContext = Me.Controlador
    End Sub
#End Region

#Region "Inicialização"

#End Region

#Region "Finalização"

#End Region

#Region "Rotinas"

#End Region

#Region "Funções"

#End Region

#Region "Eventos"

#End Region

#Region "Loaded"
    Private Sub Tela_Rel_Livro_Ponto_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Puts the cursor in the branch field as soon as the screen is shown.
        Text_Filial.Focus()
    End Sub
#End Region

#Region "Teclas"
    Private Sub Tela_Rel_Pedidos_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Marks the key as handled up front. Only the Ctrl+P and Escape paths keep it handled;
        ' every other path sets Handled back to False so the key reaches the focused control.
        e.Handled = True

        ' Despite its name, this flag is True when Control is held, so the print shortcut is
        ' Ctrl+P and Alt is never checked.
        Dim Tecla_Alt As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control


        Select Case e.Key
            Case Key.P

                If Tecla_Alt Then
                    ' The shortcut prints only while the button is enabled, so it cannot bypass
                    ' whatever disabled the button.
                    If btnImprimir.IsEnabled Then
                        btnImprimir_Click()
                    End If
                Else

                    ' A plain P stays unhandled so it can still be typed into text fields.
                    e.Handled = False
                End If

            Case Key.Escape

                ' Escape closes the screen through the header buttons, and only while they are
                ' enabled.
                If Botoes_Controle_Tela.IsEnabled Then
                    Botoes_Controle_Tela.Fechar()
                End If

            Case Else
                e.Handled = False

        End Select
    End Sub
#End Region

#Region "Cabeçalho"

    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        ' Marking the tunnelling preview event handled stops the double click from reaching the
        ' header controls or raising the bubbling MouseDoubleClick.
        e.Handled = True
    End Sub

#End Region

#Region "Botoes"
    ''' <summary>
    ''' Also called directly by the Ctrl+P shortcut, hence no parameters. The method only shows the
    ''' overlay and starts the search. On success the report is opened by
    ''' Controlador_Pesquisa_Concluida; on a validation exception the matching field is marked and a
    ''' dialog is shown here.
    ''' </summary>
    Private Sub btnImprimir_Click() Handles btnImprimir.Click

        Dim Ultimo_Controle As Windows.UIElement

        ' Clears error marks left by a previous attempt, so only this attempt's errors are
        ' displayed.
        Funcoes.Limpa_Mensagens_Erro(Me)

        ' Default focus target for the dialog when an exception names no field this screen
        ' recognises.
        Ultimo_Controle = btnImprimir

        Try

            Tela_Espera_Circular = New Espera_Circular
            ' The overlay must be visible before the search starts, because both the success path
            ' and every catch below hide this instance.
            Exibir_Tela(Tela_Espera_Circular, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

            ' Returning without an exception does not mean the report is ready. Completion and any
            ' later error arrive through the Pesquisa_Concluida event.
            Controlador.Pesquisar_Pedidos()

            ' Logged as soon as Pesquisar_Pedidos returns without throwing. The log text appends
            ' the code read from the controller's Tipo enumeration value.
            Dim Nome_Log As String = "Imprimiu relatório - " & Ex_Enumeradores.Ler_Codigo(Controlador.Tipo)
            Log.Escrever(Modulo.Relatorios, Telas.Tela_Rel_Pedidos, Acao_INTERMEDIARIO.Relatorio_Impresso, Nome_Log)

        Catch ex As Campo_Corporate

            Dim Campo = ex

            ' Only the field name "Trocar Codigo" is mapped, to the cbo_Trocar combo. Any other
            ' Campo_Corporate leaves the focus target on the print button and marks no field.
            If Campo.Nome_Campo = "Trocar Codigo" Then
                Ultimo_Controle = cbo_Trocar
                cbo_Trocar.Mensagem_Erro = Campo.Message
            End If

            ' The dialog is built in the callback that runs after the overlay hides. The lambda
            ' captures Campo and Ultimo_Controle, so it uses the values chosen in this catch.
            Ocultar_Tela(Tela_Espera_Circular, 300, 0, True, Sub()
                                                                 Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Campo.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, Ultimo_Controle, Nothing, "", TextAlignment.Center, False, True, False)
                                                             End Sub, False, Nothing)

        Catch ex As Campo_Obrigatorio_Branco

            Dim Campo = ex

            ' A blank start or end date marks that date picker and targets it. Any other blank
            ' field name only shows the dialog.
            Select Case Campo.Nome_Campo
                Case "Data Inicial"
                    Ultimo_Controle = Dtp_Inicio
                    Dtp_Inicio.Mensagem_Erro = Campo.Message
                Case "Data Final"
                    Ultimo_Controle = Dtp_Fim
                    Dtp_Fim.Mensagem_Erro = Campo.Message

            End Select

            Ocultar_Tela(Tela_Espera_Circular, 300, 0, True, Sub()
                                                                 Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Campo.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, Ultimo_Controle, Nothing, "", TextAlignment.Center, False, True, False)
                                                             End Sub, False, Nothing)

        Catch ex As Campo_Incorreto

            Dim Campo = ex

            ' Only "Filial Acesso" is mapped, to the branch field.
            Select Case Campo.Nome_Campo
                Case "Filial Acesso"
                    Ultimo_Controle = Text_Filial
                    Text_Filial.Mensagem_Erro = Campo.Message
            End Select

            Ocultar_Tela(Tela_Espera_Circular, 300, 0, True, Sub()
                                                                 Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Campo.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, Ultimo_Controle, Nothing, "", TextAlignment.Center, False, True, False)
                                                             End Sub, False, Nothing)

        Catch ex As Exception

            ' Last-resort catch for anything not matched by the validation catches above. The
            ' dialog is titled "Erro" instead of "Atenção", and no field is marked.
            Ocultar_Tela(Tela_Espera_Circular, 300, 0, True, Sub()
                                                                 Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, Ultimo_Controle, Nothing, "", TextAlignment.Center, False, True, False)
                                                             End Sub, False, Nothing)

        End Try
    End Sub

    ''' <summary>
    ''' Second half of printing, raised by the controller when its search ends. It either reports
    ''' the search's exception or opens the report, and in both cases hides the overlay started by
    ''' btnImprimir_Click.
    ''' </summary>
    Private Sub Controlador_Pesquisa_Concluida(sender As Object, QueryArgs As Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida
        ' Flags the event as handled for the controller that raised it.
        QueryArgs.Handled = True
        ' BeginInvoke queues the work on the screen's UI thread, so the handler can touch controls
        ' even if the event is raised from another thread.
        Dispatcher.BeginInvoke(Sub()

                                   ' A failed search keeps focus on the print button and skips
                                   ' opening the report.
                                   If QueryArgs.Exception IsNot Nothing Then

                                       Ocultar_Tela(Tela_Espera_Circular, 300, 0, True, Sub()
                                                                                            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", QueryArgs.Exception.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, btnImprimir, Nothing, "", TextAlignment.Center, False, True, False)
                                                                                        End Sub, False, Nothing)

                                       Exit Sub
                                   End If

                                   btnImprimir.Focus()

                                   ' The report opens before the overlay is hidden, so the spinner
                                   ' stays up while the report loads.
                                   Controlador.Abrir_Relatorio()

                                   Ocultar_Tela(Tela_Espera_Circular, 300, 0, True, Nothing, False, Nothing)
                               End Sub)
    End Sub
#End Region

#Region "Filial"

    ''' <summary>
    ''' Opens the branch browse screen, seeded with the text already typed. It then resizes this
    ''' screen around that browse screen, if it can be found among Tela_Raiz's children.
    ''' </summary>
    Private Sub Text_Filial_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Text_Filial.Clicou_Lupa

        Dim Tela_Filial = Controlador.Detalhe_Filial
        Tela_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Me.Text_Fornecedor, Nothing, Text_Filial.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(10, 40, 10, 10), Nothing, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, False, True, True, "")

        ' Compares exact types, so subclasses of Tela_Busca_Basicos(Of Filiais, Filiais) are not
        ' found. FirstOrDefault returns Nothing when no such screen is present.
        Dim Tela_Filial_Aberta = (From telas As UIElement In Tela_Raiz.Children
                                  Where telas.GetType Is GetType(Tela_Busca_Basicos(Of Filiais, Filiais))
                                  Select telas).FirstOrDefault

        ' If no browse screen was found, no resize handlers are attached and the screen keeps its
        ' size.
        If Tela_Filial_Aberta IsNot Nothing Then
            Dim Tela_Filial_Busca = DirectCast(Tela_Filial_Aberta, Tela_Busca_Basicos(Of Filiais, Filiais))


            Dim HostWindow = Janela_Responsavel
            Dim HostElement As FrameworkElement = Me
            ' Example: with padding Top 10 and Bottom 10, TargetHeight = 392 + 20 = 412. With Left
            ' 40 and Right 10, TargetWidth = 508 + 50 = 558.
            Dim TargetHeight As Decimal = 392 + (Tela_Filial_Busca.Padding.Top + Tela_Filial_Busca.Padding.Bottom)
            Dim TargetWidth As Decimal = 508 + (Tela_Filial_Busca.Padding.Right + Tela_Filial_Busca.Padding.Left)


            ' When the browse screen unloads, both dimensions animate back to Tela_Raiz's minimum.
            ' The final value is also assigned directly in each completion callback.
            AddHandler Tela_Filial_Busca.Unloaded, Sub()

                                                       Animar_Altura(HostElement, HostElement.ActualHeight, Tela_Raiz.MinHeight, Nothing, 100, 0, Sub()
                                                                                                                                                       HostElement.Height = Tela_Raiz.MinHeight
                                                                                                                                                   End Sub, True)

                                                       Animar_Largura(HostElement, HostElement.ActualWidth, Tela_Raiz.MinWidth, Nothing, 100, 0, Sub()
                                                                                                                                                     HostElement.Width = Tela_Raiz.MinWidth
                                                                                                                                                 End Sub, True)

                                                   End Sub

            ' When the browse screen loads, height and width animate to the padded targets. Once
            ' both finish, a JaltaRioJanela_Host window gets both values: its width from the
            ' height callback and its height from the width callback.
            AddHandler Tela_Filial_Busca.Loaded, Sub()

                                                     Animar_Altura(HostElement, HostElement.ActualHeight, TargetHeight, Nothing, 100, 0, Sub()
                                                                                                                                            HostElement.Height = TargetHeight
                                                                                                                                            If TypeOf HostWindow Is JaltaRioJanela_Host Then
                                                                                                                                                HostWindow.Width = TargetWidth
                                                                                                                                            End If
                                                                                                                                        End Sub, False)
                                                     Animar_Largura(HostElement, HostElement.ActualWidth, TargetWidth, Nothing, 100, 0, Sub()
                                                                                                                                           HostElement.Width = TargetWidth
                                                                                                                                           If TypeOf HostWindow Is JaltaRioJanela_Host Then
                                                                                                                                               HostWindow.Height = TargetHeight
                                                                                                                                           End If
                                                                                                                                       End Sub, False)

                                                 End Sub

        End If

    End Sub

#End Region

#Region "Produto"
    ''' <summary>
    ''' Builds a new product search screen on every click, grows this screen to that search screen's
    ''' minimum size, and only then shows the search.
    ''' </summary>
    Private Sub Text_Produto_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Text_Produto.Clicou_Lupa

        Me._Pesquisa_Prod_Serv = New Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)("Produtos - Busca", {"Busca_Simples_ProdServ", "Busca_Media_ProdServ", "Busca_Completa_ProdServ"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New Tela_ProdServ_Busca_Filtro, Nothing, Nothing, False, False, New UC_ProdServ_Filtro_Texto_Adicional, "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Padrao, New Classe_ProdServ(False, False), Nothing, Nothing, "", Nothing)

        ' Restricts the search to edition, grid, lot, normal and serial products, with services
        ' excluded.
        With Me._Pesquisa_Prod_Serv.Controlador.Controlador_Filtro
            .Tipo_Edicao = True
            .Tipo_Grade = True
            .Tipo_Lote = True
            .Tipo_Normal = True
            .Tipo_Serie = True
            .Tipo_Servico = False

        End With

        Dim HostWindow = Janela_Responsavel
        Dim HostElement As FrameworkElement = Me

        ' Height and width animate separately, each over 100. The host window's width is set when
        ' the height animation completes.
        Animar_Altura(HostElement, HostElement.ActualHeight, Me._Pesquisa_Prod_Serv.Altura_Minima, Nothing, 100, 0, Sub()
                                                                                                                        HostElement.Height = _Pesquisa_Prod_Serv.Altura_Minima
                                                                                                                        If TypeOf HostWindow Is JaltaRioJanela_Host Then
                                                                                                                            HostWindow.Width = _Pesquisa_Prod_Serv.Largura_Minima
                                                                                                                        End If
                                                                                                                    End Sub, False)
        ' Once the width animation completes, the search screen is opened fully transparent,
        ' seeded with Text_Produto's text, and then faded in. The host window's height is set
        ' here.
        Animar_Largura(HostElement, HostElement.ActualWidth, Me._Pesquisa_Prod_Serv.Largura_Minima, Nothing, 100, 0, Sub()
                                                                                                                         _Pesquisa_Prod_Serv.Opacity = 0
                                                                                                                         _Pesquisa_Prod_Serv.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Dtp_Inicio, Text_Produto.Text, New Thickness(30, 40, 30, 25), Text_Produto, False, Botoes_Controle_Tela.Mostrar_Chanfro, True, True, True)
                                                                                                                         Extensoes_Opacidade.Exibir(_Pesquisa_Prod_Serv, 100, 0, Nothing, True)
                                                                                                                         HostElement.Width = _Pesquisa_Prod_Serv.Largura_Minima
                                                                                                                         If TypeOf HostWindow Is JaltaRioJanela_Host Then
                                                                                                                             HostWindow.Height = _Pesquisa_Prod_Serv.Altura_Minima
                                                                                                                         End If
                                                                                                                     End Sub, False)


    End Sub
    ''' <summary>
    ''' Runs when the product search closes. The screen always shrinks back to Tela_Raiz's minimum
    ''' first, whether or not anything was picked.
    ''' </summary>
    Private Sub _Pesquisa_Prod_Serv_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Prod_Serv_Busca) Handles _Pesquisa_Prod_Serv.Terminou_Pesquisa



        Dim Janela_Master = Janela_Responsavel
        Dim Intervalo As Decimal = 100
        Dim HostElement As FrameworkElement = Me


        Animar_Altura(HostElement, HostElement.ActualHeight, Tela_Raiz.MinHeight, Nothing, Intervalo, 0, Sub()
                                                                                                             HostElement.Height = Tela_Raiz.MinHeight
                                                                                                         End Sub, True)

        Animar_Largura(HostElement, HostElement.ActualWidth, Tela_Raiz.MinWidth, Nothing, Intervalo, 0, Sub()
                                                                                                            HostElement.Width = Tela_Raiz.MinWidth
                                                                                                        End Sub, True)

        ' Neither a cancel nor an empty selection changes the product field.
        If Cancelado Then
            Exit Sub
        End If

        If Entidade_Selecionada Is Nothing Then
            Exit Sub
        End If

        ' The three values are assigned while Desabilita_Buscas is True, and the flag is cleared
        ' only after all three are set. Valor_Salvar is set first, from the selection's Ordem.
        Controlador.Detalhe_Prod_Serv.Desabilita_Buscas = True
        Controlador.Detalhe_Prod_Serv.Valor_Salvar = Entidade_Selecionada.Ordem
        Controlador.Detalhe_Prod_Serv.Valor_Chave = Entidade_Selecionada.Codigo
        Controlador.Detalhe_Prod_Serv.Valor_Detalhe = Entidade_Selecionada.Nome
        Controlador.Detalhe_Prod_Serv.Desabilita_Buscas = False

    End Sub

#End Region


#Region "Fornecedor"

    ''' <summary>
    ''' Builds a new supplier search screen on every click, configures its filter, grows this screen
    ''' to the search screen's minimum size, and only then opens the search.
    ''' </summary>
    Private Sub Text_Fornecedor_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Fornecedor.Clicou_Lupa

        Me._Pesquisa_Fornecedor = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Fornecedores - Busca", {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New CustomerSupplierSearchFilterView, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Padrao, New Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)

        ' Photo loading is turned on only while the "Busca_Completa_CliFor" template is active,
        ' and it follows every later template change.
        AddHandler Me._Pesquisa_Fornecedor.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                                  _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_CliFor"
                                                              End Sub

        ' Applies the same photo rule to the layout the search opens with, because the handler
        ' above only reacts to later changes.
        Me._Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = Me._Pesquisa_Fornecedor.Layout_Inicial = "Busca_Completa_CliFor"

        With Me._Pesquisa_Fornecedor.Controlador.Controlador_Filtro

            ' Filter properties are cleared before the flags are set, so only the values below
            ' apply.
            .Limpar_Propriedades()

            .Tipo_Cliente = False
            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = True
            .Tipo_Funcionario = False
            .Todos_Ativo_Inativo = False
            .Ativo = True

            ' Shows three records per page.
            .Registros_Pagina = 3
        End With
        Dim Janela_Master = Janela_Responsavel
        Dim HostElement As FrameworkElement = Me

        ' The host window's width is set when the height animation completes, as in the product
        ' search.
        Animar_Altura(HostElement, HostElement.ActualHeight, Me._Pesquisa_Fornecedor.Altura_Minima, Nothing, 100, 0, Sub()
                                                                                                                         HostElement.Height = _Pesquisa_Fornecedor.Altura_Minima
                                                                                                                         If TypeOf Janela_Master Is JaltaRioJanela_Host Then
                                                                                                                             Janela_Master.Width = _Pesquisa_Fornecedor.Largura_Minima
                                                                                                                         End If
                                                                                                                     End Sub, False)
        ' After the width animation completes, the search opens transparent, seeded with
        ' Text_Fornecedor's text, and fades in.
        Animar_Largura(HostElement, HostElement.ActualWidth, Me._Pesquisa_Fornecedor.Largura_Minima, Nothing, 100, 0, Sub()
                                                                                                                          _Pesquisa_Fornecedor.Opacity = 0
                                                                                                                          _Pesquisa_Fornecedor.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Text_Produto, Text_Fornecedor.Text, New Thickness(30, 45, 30, 25), Text_Fornecedor, False, Botoes_Controle_Tela.Mostrar_Chanfro, True, True, True)
                                                                                                                          Extensoes_Opacidade.Exibir(_Pesquisa_Fornecedor, 100, 0, Nothing, True)
                                                                                                                          HostElement.Width = _Pesquisa_Fornecedor.Largura_Minima
                                                                                                                          If TypeOf Janela_Master Is JaltaRioJanela_Host Then
                                                                                                                              Janela_Master.Height = _Pesquisa_Fornecedor.Altura_Minima
                                                                                                                          End If
                                                                                                                      End Sub, False)

    End Sub

    ''' <summary>
    ''' Runs when the supplier search closes. The screen always shrinks back to Tela_Raiz's minimum
    ''' before the selection is checked.
    ''' </summary>
    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Fornecedor.Terminou_Pesquisa

        Dim Janela_Master = Janela_Responsavel
        Dim HostElement As FrameworkElement = Me

        Animar_Altura(HostElement, HostElement.ActualHeight, Tela_Raiz.MinHeight, Nothing, 100, 0, Sub()
                                                                                                       HostElement.Height = Tela_Raiz.MinHeight
                                                                                                   End Sub, True)
        Animar_Largura(HostElement, HostElement.ActualWidth, Tela_Raiz.MinWidth, Nothing, 100, 0, Sub()
                                                                                                      HostElement.Width = Tela_Raiz.MinWidth
                                                                                                  End Sub, True)

        ' An empty selection or a cancel leaves the supplier field unchanged; both checks lead to
        ' the same exit.
        If Entidade_Selecionada Is Nothing Then
            Exit Sub
        End If

        If Cancelado Then
            Exit Sub
        End If

        ' Unlike the product handler, these assignments are not wrapped in Desabilita_Buscas, and
        ' Valor_Salvar is set last.
        Controlador.Detalhe_Fornecedor.Valor_Chave = Entidade_Selecionada.Codigo
        Controlador.Detalhe_Fornecedor.Valor_Detalhe = Entidade_Selecionada.Nome
        Controlador.Detalhe_Fornecedor.Valor_Salvar = Entidade_Selecionada.Ordem

    End Sub

#End Region


End Class
