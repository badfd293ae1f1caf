' A WPF screen where the user picks a product by code or through an advanced search, chooses a
' fractioned product and runs the fractioning. The lookup and the fractioning itself are done by a
' lazily created controller, which is also the screen's DataContext; the controller reports back
' through its Concluido and Produto_Sem_Fracionamento events. A dirty checker watching the screen
' container enables the Fracionar button only while it reports a change; it is started on load and
' started again after clearing and after each completed fractioning. A circular wait indicator
' appears once the controller's Fracionar returns True, and it is hidden when Concluido arrives or
' when an error is caught.
Option Explicit On
Option Strict On

Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Excecao
Imports S9_Utilitarios_Dados.Funcoes_Util_Dados
Imports System.ComponentModel
Imports S9_Funcoes
Imports JaltaRioControls
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Funcoes.Animacoes
Imports System.Windows.Media.Animation
Imports JaltaRio_Funcoes
Imports System.Windows.Threading
Imports S9_Utilitarios_Dados

Public Class Tela_Movimento_Prod_Serv_Fracionamento : Inherits JaltaRioControls.JaltaRioTela_Acoplavel

#Region "Atributos"

    ''' <summary>
    ''' Assigned only through the Controlador property; because the field is WithEvents, that
    ''' assignment also attaches the Handles clauses for Concluido and Produto_Sem_Fracionamento.
    ''' </summary>
    WithEvents _Controlador As Classe_Movimento_Prod_Serv_Fracionamento
    ''' <summary>
    ''' Its DirtyChanged event is the only thing in this screen that toggles
    ''' Button_Fracionar.IsEnabled.
    ''' </summary>
    WithEvents _DC As New S9_DirtyChecker.DirtyChecker
    ''' <summary>
    ''' Holds the wait indicator while a fractioning is running; it is Nothing when none is shown,
    ''' and each place that hides it also sets it back to Nothing.
    ''' </summary>
    Dim _Espera As Espera_Circular
    ''' <summary>
    ''' The permission is read once, when the screen is built, and it gates both options of the
    ''' settings menu.
    ''' </summary>
    Dim _Permite_Abrir_Configuracao As Boolean = Classe_Permissoes_Telas_Configuracao.FRACIONAMENTO_PRODUTOS
    ''' <summary>
    ''' True while the advanced search is open, so that the code box losing focus to the search does
    ''' not start a lookup with a half-typed code.
    ''' </summary>
    Private _Buscando_Codigo As Boolean
#End Region


#Region " ENUM "

    ''' <summary>
    ''' Identifies this screen to the help files and to the log.
    ''' </summary>
    Public ReadOnly Property Tela_Enum As Tela_Origem_Logs
        Get
            Return Tela_Origem_Logs.Movimento_Prod_Serv_Fracionamento
        End Get
    End Property

#End Region

#Region "Metodos"


    ''' <summary>
    ''' Created on first access, so the events are hooked the first time any handler or the load
    ''' routine touches the controller.
    ''' </summary>
    Public ReadOnly Property Controlador() As Classe_Movimento_Prod_Serv_Fracionamento
        Get
            If _Controlador Is Nothing Then _Controlador = New Classe_Movimento_Prod_Serv_Fracionamento
            Return _Controlador
        End Get
    End Property

#End Region

#Region "      Eventos"

    Private Sub Tela_Movimento_Prod_Serv_Fracionamento_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Each key is first marked handled, and only Case Else clears the flag, so F1, F2, F5 and
        ' Escape are consumed even when their buttons are disabled and nothing runs.
        e.Handled = True

        Select Case e.Key
            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)

            Case Key.F2 'Fracionar
                If Button_Fracionar.IsEnabled Then
                    ' Focusing the button first takes focus away from whatever field had it, so
                    ' the code box's LostFocus handler can push its binding and run the lookup
                    ' before Fracionar starts.
                    Button_Fracionar.Focus()
                    Fracionar()
                End If

            Case Key.F5 'Limpar
                If Button_Limpar.IsEnabled Then
                    Button_Limpar.Focus()
                    Button_Limpar_Click(sender, e)
                End If

            Case Key.Escape
                If Botoes_Controle_Tela.IsEnabled Then Botoes_Controle_Tela.Fechar()

            Case Else
                e.Handled = False
        End Select

    End Sub

    Private Sub Tela_Fracionamento_Produto_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Loaded can be raised more than once for the same control, so this one-time setup is
        ' guarded by a static flag. The flag is set even when the branch check below closes the
        ' screen.
        Static _isLoaded As Boolean
        If Not _isLoaded Then
            _isLoaded = True

            ' A branch whose Ordem_Cli_For is 0 cannot fractionate; the dialog closes the screen
            ' when dismissed, and the return skips the binding and the dirty checker entirely.
            If CType(Ambiente.Filial_Atual.Instancia, S9_Classe_Dados.Filiais).Ordem_Cli_For = 0 Then
                Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", "Esta filial não está habilitada a efetuar fracionamento de produtos." + vbNewLine + _
                   "Crie um cliente para esta filial.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, _
                       Sub() Botoes_Controle_Tela.Fechar(), "", TextAlignment.Center, False, True, False)

                Exit Sub
            End If

            ' The controller is bound before the dirty checker is given its container and started.
            Me.DataContext = Controlador

            _DC.Container = Tela_em_Si
            _DC.Start()

            ' The first focus target depends on the Habilita_Corporate security flag: the clear
            ' button when it is off, the product code box when it is on.
            If Not Ambiente.Seguranca.Habilita_Corporate Then
                Button_Limpar.Focus()
            Else
                TextBox_Codigo_Produto.Focus()
            End If

        End If

    End Sub

#Region " Abrir_Selecao - Produto "

    Private Sub TextBox_Codigo_Produto_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles TextBox_Codigo_Produto.Clicou_Lupa

        Dim SearchScreen = New Tela_Busca_ProdServ_Avancada(Tipo_Busca_Avancada_Prod_Serv.Produto, True, _
                                                           "Estilo_Borda_Externa_Movimento", _
                                                     "Estilo_Expander_Busca_Movimento", "", True, New UC_Texto_Adicional_Busca_Avancada_2, False)
        ' Filters left from an earlier search are cleared before this screen's own filter values
        ' are applied.
        SearchScreen.Controlador.Controlador_Filtro.Limpar_Propriedades()
        With SearchScreen.Controlador.Controlador_Filtro_Busca_Avancada
            ' Only normal products that allow fractioning are offered; grid, serial, batch,
            ' service and edition items are turned off, and the quantity display mode is the one
            ' meant for fractioning.
            .Tipo_Normal = True
            .Tipo_Grade = False
            .Tipo_Serie = False
            .Tipo_Lote = False
            .Permitir_Fracionamento = True
            .Tipo_Servico = False
            .Tipo_Edicao = False
            .Quantidade_Exibicao = Classe_ProdServ_Filtros_Avancados.Quantidades_Exibicao.Todos_Fracionamento
        End With

        Dim OwnerWindow As Window = Janela_Responsavel
        Dim Host As FrameworkElement = Me
        ' Shrinks the host to the search screen's minimum size before opening it. The owner window
        ' is resized only when it is a JaltaRioJanela_Host.
        Animar_Altura(Host, CType(Host.ActualHeight, Integer), CInt(SearchScreen.Altura_Minima), Nothing, 100, 0, _
                       Sub()
                           Host.Height = SearchScreen.Altura_Minima
                           If TypeOf OwnerWindow Is JaltaRioJanela_Host Then OwnerWindow.Width = SearchScreen.Largura_Minima
                       End Sub, False)
        Animar_Largura(Host, CType(Host.ActualWidth, Integer), CInt(SearchScreen.Largura_Minima), Nothing, 100, 0, _
                        Sub()
                            ' The flag is raised only when the width animation ends, right before
                            ' the search screen opens and takes focus.
                            _Buscando_Codigo = True
                            SearchScreen.Opacity = 0

                            ' The search starts from the text already in the code box, with the
                            ' quantity box and the code box passed in as the controls it works
                            ' with.
                            SearchScreen.Abrir_Selecao(Tela_Raiz, Tela_em_Si, TextBox_Qtd_Produto, TextBox_Codigo_Produto.Text, New Thickness(10), TextBox_Codigo_Produto, False, True, True, 0)

                            SearchScreen.Exibir(100, 0, Nothing, True)

                            Host.Width = SearchScreen.Largura_Minima
                            If TypeOf OwnerWindow Is JaltaRioJanela_Host Then OwnerWindow.Height = SearchScreen.Altura_Minima

                        End Sub, False)

        ' When the search ends, the host is animated back to the root screen's minimum size,
        ' whether or not something was chosen.
        AddHandler SearchScreen.Terminou_Pesquisa, _
            Sub(Cancelado As Boolean, Entidade_Selecionada As Linha_Pesquisa_Avancada_Prod_Serv)
                _Buscando_Codigo = False

                Animar_Altura(Host, CType(Host.ActualHeight, Integer), CInt(Tela_Raiz.MinHeight), Nothing, 100, 0, _
                    Sub()
                        Host.Height = Tela_Raiz.MinHeight
                    End Sub, True)
                Animar_Largura(Host, CType(Host.ActualWidth, Integer), CInt(Tela_Raiz.MinWidth), Nothing, 100, 0, _
                        Sub()
                            Host.Width = Tela_Raiz.MinWidth
                        End Sub, True)

                ' A cancelled or empty search leaves the controller's product fields as they were.
                If Cancelado Or Entidade_Selecionada Is Nothing Then Exit Sub

                ' The chosen row fills the product order, name and code directly, without going
                ' through Consulta_Produto.
                Controlador.Ordem_Produto = Entidade_Selecionada.Linha_Banco_Dados.Ordem
                Controlador.Nome_Produto = Entidade_Selecionada.Linha_Banco_Dados.Nome
                Controlador.Codigo_Produto = Entidade_Selecionada.Linha_Banco_Dados.Codigo
            End Sub

    End Sub

#End Region

    Private Sub _Controlador_Concluido() Handles _Controlador.Concluido
        ' The work is queued on the screen's dispatcher, so the wait indicator and the dialog are
        ' touched on the UI thread, whichever thread raises the event.
        Dispatcher.BeginInvoke(Sub()
                                   If _Espera IsNot Nothing Then
                                       Modulo_Animacoes.Ocultar_Tela(_Espera, 300, 0, True, Nothing, False, Nothing)
                                       _Espera = Nothing
                                   End If

                                   ' The dirty checker is started again here, just as it is after
                                   ' loading and after clearing.
                                   _DC.Start()
                                   Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Fracionamento de Produtos", "Fracionamento efetivado com sucesso.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Button_Limpar, Nothing, "", TextAlignment.Center, False, True, False)
                               End Sub)
    End Sub

    Private Sub Produto_Sem_Fracionamento(Mensagem As String) Handles _Controlador.Produto_Sem_Fracionamento
        ' Called when the consulted product has no fractioning; the combo selection and the
        ' product fields are reset, and the dialog sends focus back to the code box.
        ComboBox_Produtos_Fracionados.SelectedIndex = -1

        Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, TextBox_Codigo_Produto, Nothing, "", TextAlignment.Center, False, True, False)

        Controlador.Ordem_Produto = 0
        Controlador.Nome_Produto = ""
        Controlador.Codigo_Produto = ""
    End Sub

    Private Sub Button_Limpar_Click(sender As Object, e As RoutedEventArgs) Handles Button_Limpar.Click
        ' The dirty checker is paused while the fields are reset in code, and started again at the
        ' end.
        _DC.Pausado = True

        Controlador.Codigo_Produto = ""
        TextBox_Qtd_Produto.Text = ""
        Controlador.Produto_Fracionado_Selecionado = Nothing
        ComboBox_Produtos_Fracionados.SelectedIndex = -1

        Funcoes.Limpa_Mensagens_Erro(Me)
        TextBox_Codigo_Produto.Focus()

        _DC.Start()
    End Sub

#Region " TECLADO "
    Private Sub TextBox_Codigo_Produto_LostFocus(sender As Object, e As RoutedEventArgs) Handles TextBox_Codigo_Produto.LostFocus
        Try
            If _Buscando_Codigo Then Exit Sub
            ' The text is pushed into the bound source first, so the controller holds the same
            ' code that is about to be consulted.
            TextBox_Codigo_Produto.GetBindingExpression(TextBox.TextProperty).UpdateSource()

            ' An empty code resets the product order to 0 and skips the lookup.
            If TextBox_Codigo_Produto.Text = "" Then
                Controlador.Ordem_Produto = 0
                Exit Sub
            End If

            Controlador.Consulta_Produto(TextBox_Codigo_Produto.Text)

        Catch ex As Excecoes.Movimento.Codigo_Incompleto_Grade
            ' An incomplete grid code is shown as an inline error on the code box; any other
            ' failure opens a dialog that then focuses the Fracionar button.
            TextBox_Codigo_Produto.Mensagem_Erro = ex.Message
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Button_Fracionar, Nothing, "", TextAlignment.Center, False, True, False)
        End Try

    End Sub

    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        ' Double-clicks on the screen's control buttons are swallowed here and go no further.
        e.Handled = True
    End Sub


#End Region

#End Region

#Region "Logs"

    Public Sub Grava_Log(Descricao As String, Tipo As Tipo_Log)
        ' The entry is written at the low level with the current branch's order; the other numeric
        ' and text arguments are passed as zero or empty.
        Gravar_Log(Modulo_Log.Servicao, _
                  Tela_Enum, _
                  Tipo, _
                  Nivel_Log.Baixo, _
                  Descricao, _
                  0, 0, "", _
                  CType(Ambiente.Filial_Atual.Instancia, S9_Classe_Dados.Filiais).Ordem, _
                  0, False)
    End Sub

#End Region

    ''' <summary>
    ''' As an Async Sub, this method has no caller that could catch its errors, so every exception
    ''' is handled here. The wait indicator is created only after the awaited call returns True;
    ''' when it returns False nothing is shown.
    ''' </summary>
    Public Async Sub Fracionar() Handles Button_Fracionar.Click
        Try
            If Await Controlador.Fracionar() Then
                _Espera = Espera_Circular.Start(Me, Tela_Raiz, Tela_em_Si, 1)
            End If
        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' Any wait indicator still on screen is hidden before the message appears, so the
            ' error dialog is not left behind it.
            If _Espera IsNot Nothing Then
                Modulo_Animacoes.Ocultar_Tela(_Espera, 300, 0, True, Nothing, False, Nothing)
                _Espera = Nothing
            End If
            ' A blank required field is reported with focus sent to the control carried by the
            ' exception, when that control is a Control.
            Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, TryCast(ex.Control, Control), Nothing, "", TextAlignment.Center, False, True, False)
        Catch ex As Exception
            If _Espera IsNot Nothing Then
                Modulo_Animacoes.Ocultar_Tela(_Espera, 300, 0, True, Nothing, False, Nothing)
                _Espera = Nothing
            End If
            Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Button_Fracionar, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub

    Private Sub _DC_DirtyChanged(sender As DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DC.DirtyChanged
        ' The button is enabled while the checker reports the screen dirty and disabled otherwise.
        Button_Fracionar.IsEnabled = e.Dirty
    End Sub

    Private Sub Menu_Opcoes_Fracionamentos_Click(sender As Object, e As RoutedEventArgs)


        ' The clicked item is turned into a string key; a key that matches neither case does
        ' nothing.
        Dim Opcao = Funcoes.Menus.Retorna_Menu_Clicado(CType(e.OriginalSource, JaltaRioControls.JaltaRioMenuItem))

        Select Case Opcao
            Case "MENU_CONFIGURAR_TELA"
                ' Without the configuration permission, a dialog names the current user's nickname
                ' and the settings screen is not opened.
                If Not _Permite_Abrir_Configuracao Then
                    Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", "O funcionário '" & CType(Ambiente.Usuario_Atual.Instancia, S9_Classe_Dados.Funcionarios).Apelido & "' não tem permissão para abrir a tela de configurações.", _
                                  Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Button_Limpar, Nothing, "", TextAlignment.Center, False, True, False)
                Else
                    Dim Tela_Configurar_Tela = New UC_Movimento_Prod_Serv_Fracionamento_Configurar_Tela
                    Modulo_Animacoes.Exibir_Tela(Tela_Configurar_Tela, Tela_Raiz, Tela_em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

                End If
            Case "MENU_OPERACOES_PADROES"
                ' The exit and entry operations the fractioning's movements take, under the same permission.
                If Not _Permite_Abrir_Configuracao Then
                    Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", "O funcionário '" & CType(Ambiente.Usuario_Atual.Instancia, S9_Classe_Dados.Funcionarios).Apelido & "' não tem permissão para abrir a tela de configurações.", _
                                  Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Button_Limpar, Nothing, "", TextAlignment.Center, False, True, False)
                Else
                    Modulo_Animacoes.Exibir_Tela(New UC_Movimento_Prod_Serv_Fracionamento_Configuracoes, Tela_Raiz, Tela_em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
                End If
        End Select

    End Sub

End Class
