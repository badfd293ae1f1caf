' Holds a docked WPF screen that collects filters for a supplier analysis report and passes them
' to a controller bound as its DataContext. The branch lookup is handed to the controller's
' Detalhe_Filial. The supplier lookup builds a generic search screen limited to active suppliers,
' animates the host to the search's size, and writes the chosen supplier back into
' Detalhe_Fornecedor. Printing runs Controlador.Pesquisar and maps validation exceptions to the
' controls that caused them. When the controller raises Pesquisa_Concluida without an error, a
' wait overlay is shown and the report opens on the UI thread.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRio_Funcoes

Imports S9_Classes
Imports S9_Classe_Dados
Imports JaltaRio_Classe_Dados
Imports S9_Recursos
Imports S9_Excecao
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Ambiente
Imports S9_Ambiente.Ambiente
Imports S9_Funcoes
Imports S9_Classe_Dados.Util
Imports JaltaRioControls
Imports S9_Utilitarios_Dados
Imports System.Windows.Threading

Public Class Tela_Rel_Analise_Fornecedor
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

#Region "Declarações"
    ''' <summary>
    ''' Declared WithEvents so the Pesquisa_Concluida handler below can attach with Handles. It is
    ''' also the DataContext, so the XAML bindings read and write its properties.
    ''' </summary>
    Public WithEvents Controlador As New Classe_Vendas_Analise_Fornecedor_Relatorio

    ''' <summary>
    ''' Reassigned on every magnifier click. Because the field is WithEvents, each new instance gets
    ''' the Terminou_Pesquisa handler automatically.
    ''' </summary>
    Private WithEvents _Pesquisa_Fornecedor As Tela_Busca_Simples(Of S9DbContext, S9_Classe_Dados.Cli_For, View_Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)

    Dim Tempo As Decimal = 500

    ''' <summary>
    ''' The one wait overlay for the screen. It is shown before the report opens and hidden again
    ''' when Pesquisar fails validation.
    ''' </summary>
    Dim Tela_Espera As New S9_Funcoes.Espera_Circular

#End Region

#Region "Construtor"
    ''' <summary>
    ''' DataContext is set after InitializeComponent, so the bindings created by the designer
    ''' resolve against Controlador.
    ''' </summary>
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        DataContext = Controlador
    End Sub
#End Region

#Region "Método Navegação"
    ''' <summary>
    ''' Every key is first marked handled, then released again on each path that does not use it, so
    ''' other keys keep routing to the focused control.
    ''' </summary>
    Private Sub Me_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        e.Handled = True

        ' The modifier mask is tested bitwise, so Ctrl+Shift+P still counts as Ctrl+P.
        Dim Float As Boolean = (System.Windows.Input.Keyboard.PrimaryDevice.Modifiers And System.Windows.Input.ModifierKeys.Control) = System.Windows.Input.ModifierKeys.Control

        Select Case e.Key
            Case Key.P
                If Float Then
                    ' The shortcut only prints when the button itself could be clicked, so a
                    ' disabled print button also blocks Ctrl+P.
                    If B_Imprimir.IsEnabled Then
                        B_Imprimir_Click()
                    End If
                Else
                    ' A plain P is not consumed, so typing the letter into the text boxes still
                    ' works.
                    e.Handled = False
                End If

            Case Key.Escape
                Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False
        End Select
    End Sub

    ''' <summary>
    ''' Stops the double-click route at the preview stage, so a double-click on the control buttons
    ''' does not reach them or their parents.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        e.Handled = True
    End Sub
#End Region

#Region "Método controle de telas de busca"

#Region "Filial Filtro"
    Private Sub Text_Filial_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Filial.Clicou_Lupa
        Dim Margem As New Thickness()
        ' The text already typed in Text_Filial is passed as the starting search term, and results
        ' are looked up by "Nome". The empty Thickness gives the search panel no margin.
        Me.Controlador.Detalhe_Filial.Selecionar(Me.Tela_Raiz, Me.Tela_Em_Si, "Filiais - Busca",
                                           Me.Text_Fornecedor,
                                           Nothing,
                                           Me.Text_Filial.Text,
                                           Nothing,
                                           Nothing,
                                           Nothing,
                                           "Nome",
                                           Nothing,
                                           Nothing,
                                           Margem,
                                           Me.Text_Filial,
                                           True,
                                           False,
                                           S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Movimento,
                                           Nothing,
                                           0,
                                           True,
                                           True,
                                           True,
                                           "")
    End Sub

#End Region

#Region "Fornecedor"
    Private Sub Text_Fornecedor_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Fornecedor.Clicou_Lupa
        ' The three template names are the layouts the search can switch between.
        ' "Busca_Completa_CliFor" is the only one treated specially below.
        Me._Pesquisa_Fornecedor = New Tela_Busca_Simples(Of S9DbContext, S9_Classe_Dados.Cli_For, View_Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Fornecedores - Busca",
                                                                             {"Busca_Simples_CliFor",
                                                                              "Busca_Media_CliFor",
                                                                              "Busca_Completa_CliFor"},
                                                                             "Estilo_Expander_Busca_Movimento",
                                                                             "Estilo_Borda_Externa_Movimento",
                                                                             "Nome",
                                                                             New CustomerSupplierSearchFilterView(),
                                                                             Nothing,
                                                                             Nothing,
                                                                             False,
                                                                             False,
                                                                             Nothing,
                                                                             "",
                                                                             "Últimos Acessados",
                                                                             Nothing,
                                                                             True,
                                                                             Nothing,
                                                                             False,
                                                                             S9_Ambiente.Ambiente.Versao_Shop.Corporate,
                                                                             New Classe_Cli_For_Movimento(),
                                                                             Nothing,
                                                                             Nothing,
                                                                             "",
                                                                             Nothing)

        Me._Pesquisa_Fornecedor.Controlador.Controlador_Filtro = New Classe_Configuracoes_Filtros_Cli_For(False, "Cli_For")
        With Me._Pesquisa_Fornecedor.Controlador.Controlador_Filtro
            .Tipo_Cliente = False
            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = True
            .Tipo_Funcionario = False

            .Todos_Ativo_Inativo = False
            .Ativo = True
        End With

        ' Keeps photo searching tied to the layout: it is on only while "Busca_Completa_CliFor" is
        ' the active template, and it is recomputed on each template change.
        AddHandler Me._Pesquisa_Fornecedor.Alterou_Template, Sub(send, Nome_Template) Me._Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")


        ' Sets the same flag for the layout the search opens with, which the Alterou_Template
        ' handler does not cover.
        Me._Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = If(Me._Pesquisa_Fornecedor.Layout_Inicial = "Busca_Completa_CliFor", True, False)

        ' The window and element are captured once, so both animation callbacks resize the same
        ' objects.
        Dim Janela As System.Windows.Window = Me.Janela_Responsavel
        Dim From As FrameworkElement = Me

        ' Animates the height to the search's minimum over 100 ms. Height is then fixed to the
        ' final value, so the size stays when the animation ends.
        S9_Funcoes.Modulo_Animacoes.Animar_Altura(From, From.ActualHeight, Me._Pesquisa_Fornecedor.Altura_Minima, Nothing, 100, 0,
                                                  Sub()
                                                      From.Height = Me._Pesquisa_Fornecedor.Altura_Minima
                                                      If TypeOf Janela Is JaltaRioControls.JaltaRioJanela_Host Then
                                                          Janela.Width = Me._Pesquisa_Fornecedor.Largura_Minima
                                                      End If
                                                  End Sub, False)

        ' The search is opened only after the width animation ends. It starts at opacity 0 and
        ' Exibir fades it in over 100 ms. The host window is resized only when it is a
        ' JaltaRioJanela_Host.
        S9_Funcoes.Modulo_Animacoes.Animar_Largura(From, From.ActualWidth, Me._Pesquisa_Fornecedor.Largura_Minima, Nothing, 100, 0,
                                                   Sub()
                                                       ' The search is added fully transparent before
                                                       ' Abrir_Selecao, so it is never seen at full opacity
                                                       ' before the fade starts.
                                                       Me._Pesquisa_Fornecedor.Opacity = 0
                                                       Me._Pesquisa_Fornecedor.Abrir_Selecao(Me.Tela_Raiz, Me.Tela_Em_Si, Me.Data_Inicial, Me.Text_Fornecedor.Text, New Thickness(10, 40, 10, 10), Me.Text_Fornecedor, False, True, True, True, True)
                                                       Me._Pesquisa_Fornecedor.Exibir(100, 0, Nothing, True)
                                                       From.Width = Me._Pesquisa_Fornecedor.Largura_Minima
                                                       If TypeOf Janela Is JaltaRioControls.JaltaRioJanela_Host Then
                                                           Janela.Height = Me._Pesquisa_Fornecedor.Altura_Minima
                                                       End If
                                                   End Sub, False)

    End Sub

    ''' <summary>
    ''' Runs whether or not the search was cancelled, first shrinking the screen back to Tela_Raiz's
    ''' minimum size with 100 ms animations.
    ''' </summary>
    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As View_Cli_For_Movimento) Handles _Pesquisa_Fornecedor.Terminou_Pesquisa
        ' This local 100 ms value shadows the 500 ms Tempo field inside this handler.
        Dim Tempo As Decimal = 100
        Dim Janela As System.Windows.Window = Me.Janela_Responsavel
        Dim From As FrameworkElement = Me

        S9_Funcoes.Modulo_Animacoes.Animar_Altura(From, From.ActualHeight, Me.Tela_Raiz.MinHeight, Nothing, Tempo, 0,
                                                  Sub()
                                                      From.Height = Me.Tela_Raiz.MinHeight
                                                  End Sub, True)
        S9_Funcoes.Modulo_Animacoes.Animar_Largura(From, From.ActualWidth, Me.Tela_Raiz.MinWidth, Nothing, Tempo, 0,
                                                   Sub()
                                                       From.Width = Me.Tela_Raiz.MinWidth
                                                   End Sub, True)

        ' A selection counts only when the search was not cancelled and returned an entity.
        ' Otherwise the previous supplier values stay untouched.
        If Cancelado = False Then
            If Entidade_Selecionada Is Nothing Then Exit Sub
            ' The three values below are assigned while Desabilita_Buscas is True, and the flag is
            ' reset right after them.
            Controlador.Detalhe_Fornecedor.Desabilita_Buscas = True

            ' Ordem is stored as the value to save, Codigo as the key and Nome as the text shown
            ' to the user.
            Controlador.Detalhe_Fornecedor.Valor_Salvar = Entidade_Selecionada.Ordem
            Controlador.Detalhe_Fornecedor.Valor_Chave = Entidade_Selecionada.Codigo
            Controlador.Detalhe_Fornecedor.Valor_Detalhe = Entidade_Selecionada.Nome

            Controlador.Detalhe_Fornecedor.Desabilita_Buscas = False
        End If
    End Sub
#End Region

#End Region

#Region "Métodos"

#End Region

#Region "Evento Click"
    ''' <summary>
    ''' Loaded can fire again, for example when the element is re-added to the visual tree. The
    ''' Static flag belongs to this instance in VB, so focus and the default table are set only on
    ''' the first load.
    ''' </summary>
    Private Sub Tela_Rel_Analise_Fornecedor_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Static _hasLoaded As Boolean = False
        If _hasLoaded Then Exit Sub
        _hasLoaded = True

        Text_Filial.Focus()

        ' Expects Controlador_Tabelas to hold at least one entry, and the first one becomes the
        ' selected table.
        Controlador.Ordem_Tabela = Controlador.Controlador_Tabelas.FirstOrDefault.Ordem
    End Sub

    ''' <summary>
    ''' Raised by the controller after Pesquisar. If it carries an exception, only the dialog is
    ''' shown and the report is not opened.
    ''' </summary>
    Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida
        e.Handled = True

        If e.Exception IsNot Nothing Then
            ' Closing the dialog moves focus to the next control instead of leaving it on the
            ' dialog's origin.
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", e.Exception.Message, Tamanho_Modal:=S9_Funcoes.Tamanhos_Dialogo_Modal.Tamanho_350, CallBack_OK:=Sub()
                                                                                                                                                                Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
                                                                                                                                                            End Sub)

            Exit Sub
        End If

        ' The wait overlay is shown first. When it finishes appearing, the work is posted back to
        ' the Dispatcher, because Abrir_Relatorio and the focus assignment touch UI objects.
        ' Task.Run only frees the overlay callback from doing that work.
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, Callback_Finalizou:=Async Sub()
                                                                                                 Await Task.Run(Sub()
                                                                                                                    Me.Dispatcher.BeginInvoke(Sub()
                                                                                                                                                  ' Records B_Imprimir as the Relatorio's Retorno_Foco
                                                                                                                                                  ' before the report opens.
                                                                                                                                                  S9_Classes.Relatorio.Retorno_Foco = Me.B_Imprimir
                                                                                                                                                  Me.Controlador.Abrir_Relatorio()
                                                                                                                                              End Sub)
                                                                                                                End Sub)
                                                                                             End Sub)
    End Sub

    ''' <summary>
    ''' Takes no parameters, which VB's relaxed delegates allow for Click, so Ctrl+P can call it
    ''' directly.
    ''' </summary>
    Private Sub B_Imprimir_Click() Handles B_Imprimir.Click
        Dim Controle As Control = Nothing

        Dim Log As String

        ' Without the Corporate flag, only the explanatory dialog is shown, with focus sent back
        ' to the print button.
        If Not Ambiente.Seguranca.Habilita_Corporate Then
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "Este relatório é exclusivo das versões Corporate / Corporate Plus.",
                                      Tamanho_Modal:=S9_Funcoes.Tamanhos_Dialogo_Modal.Tamanho_350, Control_Foco:=Me.B_Imprimir)
        Else
            Try
                ' Pesquisar raises a typed exception when a field fails validation. The log entry
                ' is written only if it returns without throwing.
                Me.Controlador.Pesquisar()

                Log = "Imprimiu relatório"
                Util.Log.Log.Escrever(Util.Log.Enum.Modulo.Movimento,
                                      Util.Log.Enum.Telas.Tela_Rel_Analise_Fornecedor,
                                      Util.Log.Enum.Acao_INTERMEDIARIO.Imprimir,
                                      Log)
            Catch ex As Campo_Obrigatorio_Branco
                ' Matches the exception's field name to its control. That control receives the
                ' error message and is focused after the dialog. An unknown name leaves Controle
                ' as Nothing, so the dialog focuses nothing.
                Select Case ex.Nome_Campo
                    Case "Data Inicial"
                        Controle = Me.Data_Inicial
                        Me.Data_Inicial.Mensagem_Erro = ex.Message
                    Case "Data Final"
                        Controle = Me.Data_Final
                        Me.Data_Final.Mensagem_Erro = ex.Message
                    Case "Tabela"
                        Controle = Me.Combo_Tabela
                        Me.Combo_Tabela.Mensagem_Erro = ex.Message
                End Select
                S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, titulo:="Atenção", Mensagem:=ex.Message, Tamanho_Modal:=S9_Funcoes.Tamanhos_Dialogo_Modal.Tamanho_350, Control_Foco:=Controle)

                ' Hides the overlay so the screen is usable again after the validation dialog.
                S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Tela_Espera)
            Catch ex As Campo_Incorreto
                Select Case ex.Nome_Campo
                    ' Only "Filial Acesso" is mapped here, and it points back to the branch box.
                    Case "Filial Acesso"
                        Controle = Me.Text_Filial
                        Me.Text_Filial.Mensagem_Erro = ex.Message
                End Select

                S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, titulo:="Atenção", Mensagem:=ex.Message, Tamanho_Modal:=S9_Funcoes.Tamanhos_Dialogo_Modal.Tamanho_350, Control_Foco:=Controle)

                S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Tela_Espera)
            Catch ex As Campo_Corporate
                Select Case ex.Nome_Campo
                    ' "Preço Custo Médio" only moves focus to Medio_Momento_Venda. Unlike the
                    ' other cases, no Mensagem_Erro is set on that control.
                    Case "Preço Custo Médio"
                        Controle = Me.Medio_Momento_Venda
                End Select

                S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, titulo:="Atenção", Mensagem:=ex.Message, Tamanho_Modal:=S9_Funcoes.Tamanhos_Dialogo_Modal.Tamanho_350, Control_Foco:=Controle)

                S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Tela_Espera)
            Catch ex As Exception
                ' Any other failure gets a different title and no focus target.
                S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, titulo:="Não foi possível imprimir", Mensagem:=ex.Message)
            End Try
        End If
    End Sub
#End Region

End Class
