' A WPF screen that gathers filters for a CFOP report of either entries or outputs, hands them to
' a Classe_Movimentos_CFOP_Relatorio controller, and opens the report when the controller signals
' it is done. The constructor fixes the movement type and binds the controller as DataContext. The
' filial lookup goes through the controller's detail object. The customer/supplier lookup builds a
' search screen, shrinks this element to that screen's minimum size, restores it when the search
' ends and copies the choice into the controller. Printing shows a waiting overlay and starts the
' search; Pesquisa_Concluida later hides the overlay and opens the reports.
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Utilitarios_Dados
Imports System.Windows.Input
Imports JaltaRioControls

Partial Public Class Tela_Rel_Vendas_Entradas_CFOP

    ''' <summary>
    ''' Declared WithEvents so that Controlador_Pesquisa_Concluida is wired to it; it is also the
    ''' DataContext set in the constructor, so bindings and event handling refer to the same
    ''' instance.
    ''' </summary>
    Public WithEvents Controlador As Classe_Movimentos_CFOP_Relatorio
    ''' <summary>
    ''' A new search screen replaces this field on every lookup click, and WithEvents moves the
    ''' Terminou_Pesquisa handler to the newest instance.
    ''' </summary>
    Private WithEvents _Pesquisa_Fornecedor_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)
    ''' <summary>
    ''' Chooses the search title ("Fornecedores" for Entrada, otherwise "Clientes") and which screen
    ''' id the print log records.
    ''' </summary>
    Private _Tipo_Movimento As Tipo_Relatorio_Movimento_Tipo_Movimento
    ''' <summary>
    ''' A single overlay instance is shown by the print handler and hidden either by its catch
    ''' blocks or by the completion handler.
    ''' </summary>
    Private Tela_Espera As New Espera_Circular

    Public Sub New(ByVal Tipo_Movimento As Tipo_Relatorio_Movimento_Tipo_Movimento)
        InitializeComponent()
        _Tipo_Movimento = Tipo_Movimento
        Controlador = New Classe_Movimentos_CFOP_Relatorio(Tipo_Movimento)
        Me.DataContext = Controlador
    End Sub

    Private Sub Tela_Rel_Vendas_Entradas_CFOP_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Static locals in an instance method are kept per instance. Loaded can fire again when
        ' the element re-enters the visual tree, and only the first time presets the filial and
        ' moves focus.
        Static Dummy As Boolean = False
        If Dummy Then Exit Sub
        Dummy = True

        Controlador.Detalhe_Filial.Valor_Salvar = Ambiente.Filial_Atual.Instancia.Ordem
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

    Private Sub Busca_Filial_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Busca_Filial.Clicou_Lupa
        ' The detail object runs the filial search inside this screen's containers, starting from
        ' whatever text the user already typed.
        Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Busca_Cli_For, Nothing, Busca_Filial.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Busca_Filial, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Busca_Cli_For_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Busca_Cli_For.Clicou_Lupa
        _Pesquisa_Fornecedor_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)(
                IIf(_Tipo_Movimento = Tipo_Relatorio_Movimento_Tipo_Movimento.Entrada, "Fornecedores", "Clientes") & " - Busca",
                New String() {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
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
                Ambiente.Versao_Shop.Shop_Desktop,
                New Classe_Cli_For(False, False),
                Nothing,
                Nothing,
                "",
                Nothing)

        ' Photos are searched whenever the user switches template, but at start only when the
        ' initial layout is "Busca_Completa_CliFor".
        AddHandler _Pesquisa_Fornecedor_Cliente.Alterou_Template,
        Sub() _Pesquisa_Fornecedor_Cliente.Controlador.Pesquisar_Fotos = True
        _Pesquisa_Fornecedor_Cliente.Controlador.Pesquisar_Fotos = _Pesquisa_Fornecedor_Cliente.Layout_Inicial = "Busca_Completa_CliFor"

        ' The filter is reset and then set to active clients and suppliers together, whatever the
        ' movement type, with 3 records per page.
        With _Pesquisa_Fornecedor_Cliente.Controlador.Controlador_Filtro
            .Limpar_Propriedades()
            .Tipo_Cliente = True
            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = True
            .Tipo_Funcionario = False
            .Ativo = True
            .Registros_Pagina = 3
        End With

        ' Captured in locals because the lambdas below run only after each 100-unit animation
        ' finishes.
        Dim Janela_Responsavel As Window = Me.Janela_Responsavel
        Dim Elemento As FrameworkElement = Me

        ' The host window is resized only when it is a JaltaRioJanela_Host. Other windows keep
        ' their size and only this element shrinks or grows.
        Animar_Altura(Elemento, Elemento.ActualHeight, _Pesquisa_Fornecedor_Cliente.Altura_Minima, Nothing, 100, 0,
                      Sub()
                          Elemento.Height = _Pesquisa_Fornecedor_Cliente.Altura_Minima
                          If TypeOf Janela_Responsavel Is JaltaRioJanela_Host Then
                              Janela_Responsavel.Width = _Pesquisa_Fornecedor_Cliente.Largura_Minima
                          End If
                      End Sub, False)
        ' The search screen opens only after the width animation completes. It starts fully
        ' transparent and is then faded in.
        Animar_Largura(Elemento, Elemento.ActualWidth, _Pesquisa_Fornecedor_Cliente.Largura_Minima, Nothing, 100, 0,
                       Sub()
                           _Pesquisa_Fornecedor_Cliente.Opacity = 0
                           _Pesquisa_Fornecedor_Cliente.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Data_Inicial, Busca_Cli_For.Text, New Thickness(10, 40, 10, 40), Busca_Cli_For, False, Cabecalho.Mostrar_Chanfro, True, True, True)
                           JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(_Pesquisa_Fornecedor_Cliente, 100, 0, Nothing, True)
                           Elemento.Width = _Pesquisa_Fornecedor_Cliente.Largura_Minima
                           If TypeOf Janela_Responsavel Is JaltaRioJanela_Host Then
                               Janela_Responsavel.Height = _Pesquisa_Fornecedor_Cliente.Altura_Minima
                           End If
                       End Sub, False)
    End Sub

    ''' <summary>
    ''' The sizes go back to Tela_Raiz's minimum size whether the search was cancelled or not.
    ''' </summary>
    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Fornecedor_Cliente.Terminou_Pesquisa
        Dim Janela_Responsavel As Window = Me.Janela_Responsavel
        Dim Elemento As FrameworkElement = Me
        Animar_Altura(Elemento, Elemento.ActualHeight, Tela_Raiz.MinHeight, Nothing, 100, 0,
                      Sub()
                          Elemento.Height = Tela_Raiz.MinHeight
                      End Sub, True)
        Animar_Largura(Elemento, Elemento.ActualWidth, Tela_Raiz.MinWidth, Nothing, 100, 0,
                       Sub()
                           Elemento.Width = Tela_Raiz.MinWidth
                       End Sub, True)

        ' On cancel, the previously chosen customer/supplier stays in the controller unchanged.
        If Cancelado Then
            Exit Sub
        End If

        ' The code, Ordem and Nome are written while Desabilita_Buscas is True, and the flag is
        ' cleared only afterwards. Keep the assignments between these two lines.
        Controlador.Detalhe_Cli_For.Desabilita_Buscas = True
        Controlador.Detalhe_Cli_For.Valor_Chave = Entidade_Selecionada.Codigo
        Controlador.Detalhe_Cli_For.Valor_Salvar = Entidade_Selecionada.Ordem
        Controlador.Detalhe_Cli_For.Valor_Detalhe = Entidade_Selecionada.Nome
        Controlador.Detalhe_Cli_For.Desabilita_Buscas = False
    End Sub

    Private Sub Dtp_Fim_Data_Selecionada_Changed(sender As Object, e As RoutedEventArgs) Handles Data_Final.Data_Selecionada_Changed
        ' Range errors from the controller are reported on Data_Inicial (Campo_Incorreto "Data
        ' Inicial"), so changing the end date clears that error and its warning.
        If Not String.IsNullOrEmpty(Data_Inicial.Mensagem_Erro) Then
            Data_Inicial.Mensagem_Erro = ""
            Data_Inicial.Mensagem_Atencao = ""
        End If
    End Sub

    Private Sub btnImprimir_Click() Handles B_Imprimir.Click
        Dim Componente As Object
        Dim Mensagem As String

        ' Removes the marks left by the previous attempt, so only errors from this run are shown.
        Funcoes.Limpa_Mensagens_Erro(Me)

        ' On success the overlay is not hidden here; Controlador_Pesquisa_Concluida hides it when
        ' the controller raises Pesquisa_Concluida.
        Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, False, 300, 0, True, Nothing, Nothing, True, Nothing)

        ' The control passed to the error dialog. It stays B_Imprimir unless a caught exception
        ' names a known field.
        Componente = B_Imprimir
        Try
            Controlador.Pesquisar_Movimentos()

            ' The entry and output reports are logged under different screen ids with different
            ' messages.
            If _Tipo_Movimento = Tipo_Relatorio_Movimento_Tipo_Movimento.Entrada Then
                Mensagem = "Imprimiu relatório - Relatório de Entradas por CFOP"
                Log.Log.Escrever(Log.[Enum].Modulo.CONTROLE_ESTOQUE, Log.[Enum].Telas.REL_ENTRADAS_CFOP, Log.[Enum].Acao_INTERMEDIARIO.Imprimir_Relatorio, Mensagem)
            Else
                Mensagem = "Imprimiu relatório - Relatório de Saídas por CFOP"
                Log.Log.Escrever(Log.[Enum].Modulo.CONTROLE_ESTOQUE, Log.[Enum].Telas.REL_SAIDAS_CFOP, Log.[Enum].Acao_INTERMEDIARIO.Imprimir_Relatorio, Mensagem)
            End If

        Catch ex As Campo_Obrigatorio_Branco
            ' The field names must match the strings the controller throws. An unknown name still
            ' shows the dialog but marks no field.
            If ex.Nome_Campo = "Filial" Then
                Componente = Busca_Filial
                Busca_Filial.Mensagem_Erro = ex.Message

            ElseIf ex.Nome_Campo = "Data Inicial" Then
                Componente = Data_Inicial
                Data_Inicial.Mensagem_Erro = ex.Message

            ElseIf ex.Nome_Campo = "Data Final" Then
                Componente = Data_Final
                Data_Final.Mensagem_Erro = ex.Message
            End If

            ' The dialog opens only once the overlay has finished hiding.
            Ocultar_Tela(Tela_Espera, 300, 0, True,
                         Sub()
                             Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Componente, Nothing, "", TextAlignment.Center, False, True, False)
                         End Sub, False, Nothing)

        Catch ex As Campo_Incorreto
            ' "Filial Acesso" covers a filial that fails validation rather than being blank; it is
            ' marked on the same Busca_Filial box.
            Select Case ex.Nome_Campo
                Case "Data Inicial"
                    Componente = Data_Inicial
                    Data_Inicial.Mensagem_Erro = ex.Message

                Case "Filial Acesso"
                    Componente = Busca_Filial
                    Busca_Filial.Mensagem_Erro = ex.Message
            End Select

            Ocultar_Tela(Tela_Espera, 300, 0, True,
                         Sub()
                             Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Componente, Nothing, "", TextAlignment.Center, False, True, False)
                         End Sub, False, Nothing)

        Catch ex As Exception
            ' Any other failure shows an "Erro" dialog without marking a field.
            Ocultar_Tela(Tela_Espera, 300, 0, True,
                         Sub()
                             Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Componente, Nothing, "", TextAlignment.Center, False, True, False)
                         End Sub, False, Nothing)
        End Try
    End Sub

    Private Sub Tela_Rel_Vendas_Entradas_CFOP_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Handled starts as True and is reset to False for keys this screen does not consume, so
        ' those keys keep their normal processing.
        e.Handled = True

        ' Tested as a bit mask, so Ctrl+P also fires when Shift or Alt are held as well.
        Dim Ctrl As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key
            Case Key.P
                If Ctrl Then
                    ' The shortcut respects the button's enabled state, so it cannot print when
                    ' the button is disabled.
                    If B_Imprimir.IsEnabled = True Then
                        btnImprimir_Click()
                    End If
                Else
                    e.Handled = False
                End If

            Case Key.Escape
                ' Escape closes the screen through the header.
                Cabecalho.Fechar()
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub Cabecalho_PreviewMouseDoubleClick(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles Cabecalho.PreviewMouseDoubleClick
        ' Marks the double-click as handled so that it goes no further into the header.
        e.Handled = True
    End Sub

    Private Sub Controlador_Pesquisa_Concluida(Ex As Exception) Handles Controlador.Pesquisa_Concluida
        ' When the search failed, the overlay is hidden with no dialog here.
        If Not Ex Is Nothing Then
            Ocultar_Tela(Tela_Espera, 300, 0, True, Nothing, False, Nothing)
            Exit Sub
        End If

        Ocultar_Tela(Tela_Espera, 300, 0, True,
                     Sub()
                         Try

                             ' The reports open only after the overlay is gone, and a failure is
                             ' shown in a dialog tied to B_Imprimir.
                             Controlador.Abrir_Relatorios()
                         Catch Falha As Exception
                             Dialogo.Exibir(Tela_Raiz, Tela_Em_Si,
                                            "Erro",
                                            Falha.Message,
                                            Nothing,
                                            Nothing,
                                            False,
                                            "",
                                            Tamanhos_Dialogo_Modal.Media,
                                            Nothing,
                                            B_Imprimir,
                                            Nothing,
                                            "",
                                            TextAlignment.Center,
                                            False,
                                            True,
                                            False)
                         End Try
                     End Sub, False, Nothing)
    End Sub

End Class
