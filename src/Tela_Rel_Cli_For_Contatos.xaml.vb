' Dockable WPF screen that collects the filters for a contacts report (customer, employee, contact
' type and a date range) and prints it through Controlador, which is also its DataContext.
' Printing calls Controlador.Pesquisar_Contatos and turns validation exceptions into error marks
' on the date pickers. The report itself is opened from the Controlador.Pesquisa_Concluida
' handler, behind a waiting indicator. Each magnifier lookup animates this element to the size its
' search screen needs. When that search ends, the element shrinks back to Tela_Raiz's minimum size
' and the chosen record is written into one of Controlador's detail objects.
Imports System.ComponentModel
Imports JaltaRio_Classe_Dados
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util.Log
Imports S9_Classe_Dados.Util.Log.[Enum]
Imports S9_Classes
Imports S9_Ambiente
Imports S9_Funcoes
Imports S9_Recursos
Imports S9_Excecao.Excecoes.Validacao
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Markup
Imports System.Windows.Media.Animation
Imports JaltaRioControls
Imports S9_Utilitarios_Dados
Imports S9_DirtyChecker
Imports S9_Recursos.Recursos
Imports System.Windows.Media.Effects

Partial Public Class Tela_Rel_Cli_For_Contatos
    Inherits JaltaRioTela_Acoplavel
    Implements INotifyPropertyChanged

#Region "Propriedades"
    ''' <summary>
    ''' Shadows hides any PropertyChanged declared by JaltaRioTela_Acoplavel, so this event is the
    ''' one exposed through INotifyPropertyChanged.
    ''' </summary>
    Public Shadows Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Report controller shared by the XAML bindings and the handlers below. WithEvents lets
    ''' Pesquisa_Concluida be handled here. The lookups store their selections in its
    ''' Detalhe_Cli_For, Detalhe_Contato_Efetuado and Nome_Funcionario members.
    ''' </summary>
    Public WithEvents Controlador As Classe_Cli_For_Contato_Relatorio = New Classe_Cli_For_Contato_Relatorio

#End Region

#Region "Campos"

    ''' <summary>
    ''' A new customer search screen is created on every magnifier click. Because the field is
    ''' WithEvents, assigning the new instance moves the Terminou_Pesquisa handler onto it and off
    ''' the previous one.
    ''' </summary>
    Private WithEvents _Pesquisa_Clientes As Tela_Busca_Simples(Of S9DbContext, Cli_For, _
                                                                Cli_For_Movimento, Classe_Cli_For, _
                                                                Tela_Cli_For)
    ''' <summary>
    ''' Employee search screen, recreated on each click in the same way, so
    ''' _Pesquisa_Funcionario_Terminou_Pesquisa always listens to the latest instance.
    ''' </summary>
    Private WithEvents _Pesquisa_Funcionario As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios,
                                                                     Classe_Funcionarios, Tela_Funcionarios)

    ''' <summary>
    ''' One waiting indicator is reused for every print. It is shown before the report opens and
    ''' hidden right after.
    ''' </summary>
    Private Tela_Espera As Espera_Circular = New Espera_Circular()
#End Region

#Region "Construtores"
    Sub New()
        InitializeComponent()

        ' Set after InitializeComponent so that the bindings declared in XAML resolve against
        ' Controlador.
        DataContext = Controlador
    End Sub
#End Region

#Region "Funções"


    ''' <summary>
    ''' The empty parameter list is accepted by Handles through VB's relaxed delegate conversion,
    ''' which also lets the KeyDown handler call this method directly for Ctrl+P.
    ''' </summary>
    Private Sub btnImprimir_Click() Handles btnImprimir.Click
        Dim msg As String

        ' Holds the control handed to the dialog. It stays Nothing for unexpected exceptions.
        Dim Controle As Object = Nothing

        msg = ""
        Try
            Controlador.Pesquisar_Contatos()


            Dim mensagem_ As String = "Imprimiu relatório"
            ' Reached only when Pesquisar_Contatos returns without throwing, so a failed
            ' validation is never logged as a print.
            Log.Escrever(Modulo.Relatorios, Telas.Relatorios_Historico_Contatos, Acao_INTERMEDIARIO.Impresso, mensagem_)
        Catch ex As Campo_Obrigatorio_Branco
            ' The exception's Nome_Campo picks the picker to mark. "Data Inicial" goes to dtp_De
            ' and "Data Final" goes to dtp_Ate.
            If ex.Nome_Campo = "Data Inicial" Then
                Controle = dtp_De
                dtp_De.Mensagem_Erro = ex.Message
                msg = ex.Message

                Dim cha_fechamento_dialogo As New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", msg,
                                      Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Controle,
                                      False, "", True, False)
                Return
            ElseIf ex.Nome_Campo = "Data Final" Then
                Controle = dtp_Ate
                dtp_Ate.Mensagem_Erro = ex.Message
                msg = ex.Message

                Dim cha_fechamento_dialogo As New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", msg,
                                                      Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Controle,
                                                      False, "", True, False)
                Return
            End If
        Catch ex As Campo_Incorreto
            ' A Campo_Incorreto is always placed on dtp_De, whichever field it concerns.
            ' dtp_Ate_Data_Selecionada_Changed clears this mark once the end date changes.
            Controle = dtp_De
            dtp_De.Mensagem_Erro = ex.Message
            msg = ex.Message

            Dim cha_fechamento_dialogo As New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", msg,
                                  Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Controle, False, "",
                                                  True, False)
        Catch ex As Exception
            ' Any other exception gets a generic "Erro" dialog. Controle is still Nothing on this
            ' path, so no picker is attached.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si,
                           "Erro", ex.Message,
                           Nothing, Nothing, False, "",
                           Tamanhos_Dialogo_Modal.Pequeno, Nothing, Controle,
                           Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub

    ''' <summary>
    ''' Opens a customer search offering three layout templates. The filter is limited to active
    ''' customers, with three records per page. This element is then animated to the search screen's
    ''' minimum size before the search is shown.
    ''' </summary>
    Private Sub Text_Cliente_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Cliente.Clicou_Lupa

        ' Used as the animation and fade duration. Convert.ToInt32 turns 100 into 100 for each
        ' call below.
        Dim Duracao As Decimal = 100

        _Pesquisa_Clientes = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento,
                                                     Classe_Cli_For, Tela_Cli_For)("Clientes - Busca",
                         New String() _
                            {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, "", "", "Nome",
                         New CustomerSupplierSearchFilterView, Nothing, Nothing, False, False, Nothing, "",
                         "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Normal,
                         New Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)

        ' Photo search is on only for the "Busca_Completa_CliFor" layout. This handler follows the
        ' user's template switches.
        AddHandler _Pesquisa_Clientes.Alterou_Template,
            Sub(send As Object, Nome_Template As String)
                _Pesquisa_Clientes.Controlador.Pesquisar_Fotos = _
                    Nome_Template = "Busca_Completa_CliFor"
            End Sub

        ' Applies the same rule to the starting layout, which the Alterou_Template handler does
        ' not cover until a switch happens.
        _Pesquisa_Clientes.Controlador.Pesquisar_Fotos = _
            _Pesquisa_Clientes.Layout_Inicial = "Busca_Completa_CliFor"

        With _Pesquisa_Clientes.Controlador.Controlador_Filtro
            ' Filter properties are cleared first, so only the restrictions set below apply.
            .Limpar_Propriedades()
            .Tipo_Cliente = True
            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = False
            .Tipo_Funcionario = False
            .Todos_Ativo_Inativo = False
            .Registros_Pagina = 3
            .Ativo = True
        End With

        ' Captured into locals so the completion lambdas below use the same window and element
        ' after the animations end.
        Dim JanelaResponsavel As Window = Janela_Responsavel
        Dim ElementoAnimado As FrameworkElement = Me

        ' Height and width animate at the same time. Only a JaltaRioJanela_Host window has its own
        ' size changed.
        Animar_Altura(ElementoAnimado, CInt(ElementoAnimado.ActualHeight), CInt(_Pesquisa_Clientes.Altura_Minima),
                      Nothing, Convert.ToInt32(Duracao), 0,
                      Sub()
                          ElementoAnimado.Height = _Pesquisa_Clientes.Altura_Minima
                          If TypeOf JanelaResponsavel Is JaltaRioJanela_Host Then
                              JanelaResponsavel.Width = _Pesquisa_Clientes.Largura_Minima
                          End If
                      End Sub, False)

        ' The search opens in the width animation's completion. It starts transparent, is attached
        ' by Abrir_Selecao, then fades in over the same 100 duration. The height completion sets
        ' the host window's width and this one sets its height, so once both run the window
        ' matches both minimum dimensions.
        Animar_Largura(ElementoAnimado, CInt(ElementoAnimado.ActualWidth), CInt(_Pesquisa_Clientes.Largura_Minima),
                       Nothing, Convert.ToInt32(Duracao), 0,
                       Sub()
                           _Pesquisa_Clientes.Opacity = 0
                           _Pesquisa_Clientes.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Text_Cliente, Text_Cliente.Text,
                                                            New Thickness(30, 25, 30, 25), Text_Cliente,
                                                            False, True, True, True, True)
                           JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(_Pesquisa_Clientes, Convert.ToInt32(Duracao), 0,
                                                                        Nothing, True)
                           ElementoAnimado.Width = _Pesquisa_Clientes.Largura_Minima
                           If TypeOf JanelaResponsavel Is JaltaRioJanela_Host Then
                               JanelaResponsavel.Height = _Pesquisa_Clientes.Altura_Minima
                           End If
                       End Sub, False)

    End Sub


    ''' <summary>
    ''' Same flow as the customer lookup. Here the filter is not cleared, only the page size is set,
    ''' and photo search changes only through Alterou_Template.
    ''' </summary>
    Private Sub Text_Funcionario_Clicou_Lupa(sender As Object, e As RoutedEventArgs) _
        Handles Text_Funcionario.Clicou_Lupa

        _Pesquisa_Funcionario = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios,
                                                     Classe_Funcionarios, Tela_Funcionarios)("Funcionários - Busca",
                         New String() _
                            {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"},
                         "", "", "Nome",
                         New Tela_Funcionarios_Busca_Filtro, Nothing, Nothing, False, False, Nothing, "",
                         "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Normal,
                         New Classe_Funcionarios(False, False), Nothing, Nothing, "", Nothing)

        ' Registros_Pagina = 3 keeps the result list at three records per page, as in the customer
        ' lookup.
        With _Pesquisa_Funcionario.Controlador.Controlador_Filtro
            .Registros_Pagina = 3
        End With

        AddHandler _Pesquisa_Funcionario.Alterou_Template,
            Sub(send As Object, Nome_Template As String)
                _Pesquisa_Funcionario.Controlador.Pesquisar_Fotos = _
                    Nome_Template = "Busca_Completa_Funcionarios"
            End Sub

        Dim Duracao As Decimal = 100
        Dim JanelaResponsavel As Window = Janela_Responsavel
        Dim ElementoAnimado As FrameworkElement = Me

        Animar_Altura(ElementoAnimado, CInt(ElementoAnimado.ActualHeight), CInt(_Pesquisa_Funcionario.Altura_Minima),
                      Nothing, Convert.ToInt32(Duracao), 0,
                      Sub()
                          ElementoAnimado.Height = _Pesquisa_Funcionario.Altura_Minima
                          If TypeOf JanelaResponsavel Is JaltaRioJanela_Host Then
                              JanelaResponsavel.Width = _Pesquisa_Funcionario.Largura_Minima
                          End If
                      End Sub, False)

        Animar_Largura(ElementoAnimado, CInt(ElementoAnimado.ActualWidth), CInt(_Pesquisa_Funcionario.Largura_Minima),
                       Nothing, Convert.ToInt32(Duracao), 0,
                       Sub()
                           _Pesquisa_Funcionario.Opacity = 0
                           ' Zero margins are used here, unlike the 30/25 thickness of the
                           ' customer search.
                           _Pesquisa_Funcionario.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Text_Tipo, Text_Funcionario.Text,
                                                               New Thickness(), Text_Funcionario,
                                                               False, True, True, True, True)
                           JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(_Pesquisa_Funcionario, Convert.ToInt32(Duracao), 0,
                                                                        Nothing, True)
                           ElementoAnimado.Width = _Pesquisa_Funcionario.Largura_Minima
                           If TypeOf JanelaResponsavel Is JaltaRioJanela_Host Then
                               JanelaResponsavel.Height = _Pesquisa_Funcionario.Altura_Minima
                           End If
                       End Sub, False)

    End Sub
    ''' <summary>
    ''' Lets Detalhe_Tipo run its own selection, limited by the lambda to types whose Inativo is
    ''' False. It then finds the results screen that call placed in Tela_Raiz and resizes this
    ''' element around that screen's lifetime.
    ''' </summary>
    Private Sub Text_Tipo_Clicou_Lupa(sender As Object, e As RoutedEventArgs) _
Handles Text_Tipo.Clicou_Lupa

        Dim Detalhe As Detalhes_Sub_Tabela(Of Tipo_Contato_Efetuado) = Controlador.Detalhe_Tipo

        Detalhe.Selecionar(Tela_Raiz, Tela_Em_Si, "Tipos de Contatos Efetuados - Busca", Text_Tipo,
                           Nothing, Text_Tipo.Text, Function(A) A.Inativo = False, Nothing, Nothing, "",
                           Nothing, Nothing, New Thickness(30, 30, 30, 30), Nothing, False, False,
                           Ambiente.Estilo_Borda_Fundo_Modulos.Nenhum, Nothing, 0, True, True, True, "")

        'Precisa pegar a tela de resultado da pesquisa selecionar
        Dim Tela_Resultado_Busca As Tela_Busca_Basicos(Of Tipo_Contato_Efetuado, Tipo_Contato_Efetuado) = _
            (From telas As UIElement In Tela_Raiz.Children Where _
        telas.GetType() Is GetType(Tela_Busca_Basicos(Of Tipo_Contato_Efetuado, _
        Tipo_Contato_Efetuado)) Select telas).FirstOrDefault()

        If Tela_Resultado_Busca IsNot Nothing Then
            Dim JanelaResponsavel As Window = Janela_Responsavel
            Dim ElementoAnimado As FrameworkElement = Me
            ' Target size is a fixed 392 by 508 plus the result screen's padding. With a padding
            ' of 30 on every side, that gives 452 high by 568 wide.
            Dim AlturaFinal As Decimal = 392 + (Tela_Resultado_Busca.Padding.Top + Tela_Resultado_Busca.Padding.Bottom)
            Dim LarguraFinal As Decimal = 508 + (Tela_Resultado_Busca.Padding.Right + Tela_Resultado_Busca.Padding.Left)

            ' When the header buttons unload, i.e. the result screen leaves, the element shrinks
            ' back to Tela_Raiz's minimum size.
            AddHandler Tela_Resultado_Busca.Botoes_Cabecalho.Unloaded, _
                Sub()
                    Animar_Altura(ElementoAnimado, CInt(ElementoAnimado.ActualHeight), CInt(Tela_Raiz.MinHeight),
                                  Nothing, 100, 0,
                                  Sub()
                                      ElementoAnimado.Height = Tela_Raiz.MinHeight
                                  End Sub, True)
                    Animar_Largura(ElementoAnimado, CInt(ElementoAnimado.ActualWidth), CInt(Tela_Raiz.MinWidth),
                                   Nothing, 100, 0,
                                   Sub()
                                       ElementoAnimado.Width = Tela_Raiz.MinWidth
                                   End Sub, True)
                End Sub

            ' Growth waits for Loaded, so it starts only once the result screen is in the visual
            ' tree. Only a JaltaRioJanela_Host window is also resized.
            AddHandler Tela_Resultado_Busca.Loaded, _
                Sub()
                    Animar_Altura(ElementoAnimado, CInt(ElementoAnimado.ActualHeight), Convert.ToInt32(AlturaFinal),
                                  Nothing, 100, 0,
                                  Sub()
                                      ElementoAnimado.Height = CDbl(AlturaFinal)
                                      If TypeOf JanelaResponsavel Is JaltaRioJanela_Host Then
                                          JanelaResponsavel.Width = CDbl(LarguraFinal)
                                      End If
                                  End Sub, False)
                    Animar_Largura(ElementoAnimado, CInt(ElementoAnimado.ActualWidth), Convert.ToInt32(LarguraFinal),
                                   Nothing, 100, 0,
                                   Sub()
                                       ElementoAnimado.Width = CDbl(LarguraFinal)
                                       If TypeOf JanelaResponsavel Is JaltaRioJanela_Host Then
                                           JanelaResponsavel.Height = CDbl(AlturaFinal)
                                       End If
                                   End Sub, False)
                End Sub
        End If

    End Sub

    ''' <summary>
    ''' Handled is set up front and reset to False for every key not consumed, so other keys keep
    ''' flowing to the rest of the UI.
    ''' </summary>
    Private Sub Tela_Rel_Cli_For_Contatos_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        e.Handled = True

        ' The And mask tests only the Control bit, so Ctrl+Shift+P also prints.
        Dim Control_Key As Boolean = ((Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = _
            ModifierKeys.Control)

        Select Case e.Key
            Case Key.P
                If Control_Key Then
                    ' Checking IsEnabled makes the shortcut obey the same condition as clicking
                    ' the button.
                    If btnImprimir.IsEnabled Then
                        btnImprimir_Click()
                    End If
                Else
                    e.Handled = False
                End If
            ' Escape is always consumed and closes the screen through its control buttons.
            Case Key.Escape
                Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub Tela_Rel_Cli_For_Contatos_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method keeps its value per instance. Loaded can fire again
        ' when the element re-enters the tree, but focus moves to Text_Cliente only the first
        ' time.
        Static _loadedOnce As Boolean = False

        If _loadedOnce Then Exit Sub
        _loadedOnce = True

        Text_Cliente.Focus()
    End Sub
    ''' <summary>
    ''' The element shrinks back even when the search was cancelled. The selection is stored only
    ''' when a record was actually chosen.
    ''' </summary>
    Private Sub _Pesquisa_Clientes_Terminou_Pesquisa(Cancelado As Boolean,
                                         Entidade_Selecionada As Cli_For_Movimento) _
                                        Handles _Pesquisa_Clientes.Terminou_Pesquisa

        ' Its value, 100, is passed as the duration of both shrink animations.
        Dim Altura_Original_Tela As Decimal = 100

        Dim Janela As Window = Janela_Responsavel
        Dim ElementoAnimado As FrameworkElement = Me
        Animar_Altura(ElementoAnimado, CInt(ElementoAnimado.ActualHeight), CInt(Tela_Raiz.MinHeight), Nothing,
                      Convert.ToInt32(Altura_Original_Tela), 0,
                      Sub()
                          ElementoAnimado.Height = Tela_Raiz.MinHeight
                      End Sub, True)
        Animar_Largura(ElementoAnimado, CInt(ElementoAnimado.ActualWidth), CInt(Tela_Raiz.MinWidth), Nothing,
                       Convert.ToInt32(Altura_Original_Tela), 0,
                       Sub()
                           ElementoAnimado.Width = Tela_Raiz.MinWidth
                       End Sub, True)


        ' Or evaluates both operands. Both are plain reads, so nothing depends on
        ' short-circuiting.
        If Cancelado Or Entidade_Selecionada Is Nothing Then Exit Sub

        ' For a customer, only the record's Ordem is written, into Detalhe_Cli_For.Valor_Salvar.
        Controlador.Detalhe_Cli_For.Valor_Salvar = Entidade_Selecionada.Ordem

    End Sub


    Private Sub Controlador_Pesquisa_Concluida(ByVal sender As Object,
                                                       ByVal e As Pesquisa_ConcluidaEventArgs) _
                                                           Handles Controlador.Pesquisa_Concluida
        ' Marked handled before branching, so neither the error path nor the report path leaves
        ' the event unhandled.
        e.Handled = True

        ' On a search error, the message is shown and focus moves to the next element when the
        ' dialog's callback runs. No report is opened.
        If e.Exception IsNot Nothing Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message, Nothing,
                                           Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing,
                                           Sub()
                                               MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next))
                                           End Sub, "", TextAlignment.Center, False, True, False)
            Return
        End If



        Dim LogotipoAmbiente As String = Filial_Atual.Instancia.Logotipo_Pequena
        ' The report opens only after the waiting indicator is shown. The 100 ms delay plus
        ' BeginInvoke queues the report call behind the dispatcher work that renders the
        ' indicator. The indicator is hidden in the same queued call, after
        ' Chamada_Abrir_Relatorio_Contato returns.
        Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, False, 100, 0, True,
                    Async Sub()
                        Await Task.Delay(100)
                        Dispatcher.BeginInvoke(
                            Sub()
                                Controlador.Chamada_Abrir_Relatorio_Contato()
                                Ocultar_Tela(Tela_Espera)
                            End Sub)

                    End Sub, Nothing, True, Nothing)
    End Sub

    ''' <summary>
    ''' Only a JaltaRioJanela_Host window is locked against resizing before docking. The screen
    ''' manages its own size through the animations.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_Antes_Acoplar(sender As Object, e As ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Acoplar
        Dim Janela = Janela_Responsavel
        If TypeOf Janela Is JaltaRioJanela_Host Then
            Janela.ResizeMode = ResizeMode.NoResize
        End If
    End Sub

    ''' <summary>
    ''' Changing the end date clears both the error and warning texts on dtp_De. This applies only
    ''' when dtp_De has an error, such as the one set for Campo_Incorreto.
    ''' </summary>
    Private Sub dtp_Ate_Data_Selecionada_Changed(sender As Object, e As RoutedEventArgs) _
        Handles dtp_Ate.Data_Selecionada_Changed
        If Not String.IsNullOrEmpty(dtp_De.Mensagem_Erro) Then
            dtp_De.Mensagem_Erro = ""
            dtp_De.Mensagem_Atencao = ""
        End If
    End Sub

    ''' <summary>
    ''' Same shrink-back as the customer search. On a confirmed, non-null selection, the employee's
    ''' Ordem, Codigo and Apelido fill Detalhe_Contato_Efetuado, and Apelido also fills
    ''' Nome_Funcionario.
    ''' </summary>
    Private Sub _Pesquisa_Funcionario_Terminou_Pesquisa(Cancelado As Boolean,
                                         Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Funcionario.Terminou_Pesquisa
        Dim Altura_Original_Tela As Decimal = 100

        Dim Janela As Window = Janela_Responsavel
        Dim ElementoAnimado As FrameworkElement = Me
        Animar_Altura(ElementoAnimado, CInt(ElementoAnimado.ActualHeight), CInt(Tela_Raiz.MinHeight), Nothing,
                      Convert.ToInt32(Altura_Original_Tela), 0,
                      Sub()
                          ElementoAnimado.Height = Tela_Raiz.MinHeight
                      End Sub, True)
        Animar_Largura(ElementoAnimado, CInt(ElementoAnimado.ActualWidth), CInt(Tela_Raiz.MinWidth), Nothing,
                       Convert.ToInt32(Altura_Original_Tela), 0,
                       Sub()
                           ElementoAnimado.Width = Tela_Raiz.MinWidth
                       End Sub, True)

        If Cancelado = False Then
            If Entidade_Selecionada Is Nothing Then Exit Sub

            ' Desabilita_Buscas is raised before the detail values are written and lowered after
            ' them. New writes to this detail belong inside that bracket.
            Controlador.Detalhe_Contato_Efetuado.Desabilita_Buscas = True
            Controlador.Detalhe_Contato_Efetuado.Valor_Salvar = Entidade_Selecionada.Ordem
            Controlador.Detalhe_Contato_Efetuado.Valor_Chave = Entidade_Selecionada.Codigo
            Controlador.Detalhe_Contato_Efetuado.Valor_Detalhe = Entidade_Selecionada.Apelido
            Controlador.Nome_Funcionario = Entidade_Selecionada.Apelido
            Controlador.Detalhe_Contato_Efetuado.Desabilita_Buscas = False
        End If
    End Sub

#End Region


End Class
