' Collects report filters (branch, serial-type product, serial and a date range) through controls
' bound to a Classe_Movimentacao_Produto_Serie_Relatorio controller. When the user prints, it
' shows a circular wait overlay and calls the controller's search; the controller's
' Terminou_Pesquisa event then hides the overlay and opens the report. Validation exceptions from
' the search are matched to a field by name: the field gets an error message and a warning dialog
' is shown. Clicking the magnifier on the branch or product field opens a search overlay inside
' Tela_Raiz. The screen, and a JaltaRioJanela_Host window, is animated to the overlay's minimum
' size and back to Tela_Raiz's minimum size when that search ends.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util
Imports S9_Classes
Imports S9_Classes.Relatorio
Imports S9_Excecao.Excecoes
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Dialogo
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Utilitarios_Dados

Public Class Tela_Rel_Movimentacao_Produto_Serie

#Region "Variáveis"

    ' Classes Controladoras da Tela
    Private WithEvents _Controlador As Classe_Movimentacao_Produto_Serie_Relatorio
    ''' <summary>
    ''' Declared WithEvents because a new instance is assigned on every product magnifier click, and
    ''' VB moves the Terminou_Pesquisa handler to whichever instance the field holds.
    ''' </summary>
    Private WithEvents _Pesquisa_Produto As Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)
    ' Variável que Administra a Tela de Espera Circular
    Private Tela_Espera As New Espera_Circular

#End Region

    Public Sub New()
        InitializeComponent()

        _Controlador = New Classe_Movimentacao_Produto_Serie_Relatorio()
        ' Making the controller the DataContext lets this screen's XAML bindings resolve against
        ' its properties, so the filter values live in the controller rather than in the controls.
        Me.DataContext = _Controlador
    End Sub

#Region "Eventos"

    Private Sub Tela_Rel_Movimentacao_Produto_Serie_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local keeps its value between calls, so focus is set only on the first Loaded
        ' event even if Loaded fires again when the screen is re-added to the visual tree.
        Static Jah_Foi_Carregado As Boolean = False

        If Not Jah_Foi_Carregado Then
            Jah_Foi_Carregado = True
            Busca_Filial.Focus()
        End If
    End Sub

    Private Sub Tela_Rel_Movimentacao_Produto_Serie_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' The bitwise test counts Ctrl as pressed even when Shift or Alt is held with it.
        Dim Controle_Pressionado As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key
            Case Key.P
                If Controle_Pressionado Then
                    ' Calls the click handler directly, so the shortcut obeys the same IsEnabled
                    ' state as the button. Ctrl+P with a disabled button does nothing.
                    If B_Imprimir.IsEnabled Then B_Imprimir_Click()
                Else
                    ' Plain P is left unhandled so the key can still reach the focused input.
                    e.Handled = False
                End If
            Case Key.Escape
                ' Escape is marked handled before closing so no other element also reacts to it.
                e.Handled = True
                Botoes_Controle_Tela.Fechar()
        End Select
    End Sub

#End Region

#Region "Metódos Interface"

#Region "Metódos Botoes"

    ''' <summary>
    ''' Manipula o evento onde o usuário clicou no botão Imprimir.
    ''' </summary>
    Private Sub B_Imprimir_Click() Handles B_Imprimir.Click
        ' Clears error messages left by a previous attempt, so only the field from the current
        ' failure shows one.
        Funcoes.Limpa_Mensagens_Erro(Me)
        ' Default focus target for the dialogs below, kept when the exception names no mapped
        ' field.
        Dim Controle_Focado As Control = B_Imprimir

        Try
            ' The overlay is not hidden on the success path of this method;
            ' _Controlador_Terminou_Pesquisa hides it when the controller reports the search
            ' finished.
            Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, False, 100, 0, True, Nothing, Nothing, True, Nothing)
            _Controlador.Pesquisar_Vendas()

            ' The log entry is written only when Pesquisar_Vendas returns without throwing.
            Dim Mensagem_Log As String = "Imprimiu relatório"
            Log.Log.Escrever(Log.Enum.Modulo.Relatorio, Log.Enum.Telas.RelMovimentacaoProdutoSerie, Log.Enum.Acao_INTERMEDIARIO.Imprimir, Mensagem_Log)

        Catch ex As Validacao.Campo_Obrigatorio_Branco
            Dim Mensagem_Erro As String = ex.Message

            ' The case strings must match the field names carried by the exception exactly. An
            ' unmatched name leaves focus on B_Imprimir and sets no field message, though the
            ' dialog still shows.
            Select Case ex.Nome_Campo
                Case "Produto"
                    Controle_Focado = Busca_Produto
                    Busca_Produto.Mensagem_Erro = ex.Message
                Case "Série"
                    Controle_Focado = Informa_Serie
                    Informa_Serie.Mensagem_Erro = ex.Message
                Case "Data Inicial"
                    Controle_Focado = DatePicker_Data_Inicial
                    DatePicker_Data_Inicial.Mensagem_Erro = ex.Message
                Case "Data Final"
                    Controle_Focado = DatePicker_Data_Final
                    DatePicker_Data_Final.Mensagem_Erro = ex.Message
            End Select

            ' The dialog is opened inside the hide callback, so it appears only after the wait
            ' overlay has gone. Controle_Focado, the failing field or B_Imprimir, is handed to it.
            Ocultar_Tela(Tela_Espera, 300, 0, True, Sub()
                                                        Dialogo.Exibir(Tela_Raiz,
                                                                       Tela_Em_Si,
                                                                       "Atenção",
                                                                       Mensagem_Erro,
                                                                       Nothing,
                                                                       Nothing,
                                                                       False,
                                                                       "",
                                                                       Tamanhos_Dialogo_Modal.Padrao,
                                                                       Nothing,
                                                                       Controle_Focado,
                                                                       Nothing,
                                                                       "",
                                                                       TextAlignment.Center,
                                                                       False,
                                                                       True,
                                                                       False)
                                                    End Sub, False, Nothing)
        Catch ex As Validacao.Campo_Incorreto
            Dim Mensagem_Erro As String = ex.Message

            ' Only the branch field is mapped for incorrect-value errors. Any other name keeps
            ' B_Imprimir as the focus target.
            Select Case ex.Nome_Campo
                Case "Filial Acesso"
                    Controle_Focado = Busca_Filial
                    Busca_Filial.Mensagem_Erro = ex.Message
            End Select

            Ocultar_Tela(Tela_Espera, 300, 0, True, Sub()
                                                        Dialogo.Exibir(Tela_Raiz,
                                                                       Tela_Em_Si,
                                                                       "Atenção",
                                                                       Mensagem_Erro,
                                                                       Nothing,
                                                                       Nothing,
                                                                       False,
                                                                       "",
                                                                       Tamanhos_Dialogo_Modal.Padrao,
                                                                       Nothing,
                                                                       Controle_Focado,
                                                                       Nothing,
                                                                       "",
                                                                       TextAlignment.Center,
                                                                       False,
                                                                       True,
                                                                       False)

                                                    End Sub, False, Nothing)
        Catch ex As Exception
            ' Any other failure gets a dialog titled "Erro" with the exception message, and the
            ' focus target stays B_Imprimir.
            Dim Incidencia_Erro = ex
            Ocultar_Tela(Tela_Espera, 300, 0, True, Sub()
                                                        Dialogo.Exibir(Tela_Raiz,
                                                                       Tela_Em_Si,
                                                                       "Erro",
                                                                       Incidencia_Erro.Message,
                                                                       Nothing,
                                                                       Nothing,
                                                                       False,
                                                                       "",
                                                                       Tamanhos_Dialogo_Modal.Padrao,
                                                                       Nothing,
                                                                       Controle_Focado,
                                                                       Nothing,
                                                                       "",
                                                                       TextAlignment.Center,
                                                                       False,
                                                                       True,
                                                                       False)
                                                    End Sub, False, Nothing)

        End Try
    End Sub

    ''' <summary>
    ''' Success path of printing. Relatorio.Retorno_Foco is set to B_Imprimir before Abrir_Relatorio
    ''' runs, and both steps wait until the wait overlay has finished hiding.
    ''' </summary>
    Private Sub _Controlador_Terminou_Pesquisa() Handles _Controlador.Terminou_Pesquisa

        Ocultar_Tela(Tela_Espera, 300, 0, True, Sub()
                                                    Relatorio.Retorno_Foco = B_Imprimir
                                                    _Controlador.Abrir_Relatorio()
                                                End Sub, False, Nothing)

    End Sub

#End Region

#Region "Metódos Buscas"

    ''' <summary>
    ''' Manipula o evento onde o usuário clicou na lupa do campo de Busca de Filial.
    ''' </summary>
    Private Sub Busca_Filial_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Filial.Clicou_Lupa

        ' The branch search is opened through the controller's Detalhe_Filial, receiving the
        ' current Busca_Filial text and both search fields among its arguments.
        _Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca",
                                               Busca_Produto, Nothing, Busca_Filial.Text,
                                               Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing,
                                               Busca_Filial, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento,
                                               Nothing, 0, False, True, True, "")

        ' Finds the search overlay just added to Tela_Raiz by exact runtime type. A subclass would
        ' not match. If none is found, the screen is not resized.
        Dim Tela_Aberta As Tela_Busca_Basicos(Of Filiais, Filiais) = Me.Tela_Raiz.Children.Cast(Of Object).Select(Function(telas) DirectCast(telas, UIElement)).Where(Function(telas) telas.GetType() Is GetType(Tela_Busca_Basicos(Of Filiais, Filiais))).Select(Function(telas) telas).FirstOrDefault

        If Tela_Aberta Is Nothing Then Exit Sub

        Dim Janela As Window = Janela_Responsavel
        Dim Elemento As FrameworkElement = Me

        ' Minimum sizes are fixed sizes plus the overlay's padding. For example, a top and bottom
        ' padding of 10 each gives 392 + 20 = 412 for the height.
        Dim Altura_Minima As Decimal = 392 + (Tela_Aberta.Padding.Top + Tela_Aberta.Padding.Bottom)

        Dim Largura_Minima As Decimal = 508 + (Tela_Aberta.Padding.Right + Tela_Aberta.Padding.Left)


        ' When the branch search overlay unloads, the screen shrinks back to Tela_Raiz's minimums.
        ' Each callback assigns the final size so it stays after the animation.
        AddHandler Tela_Aberta.Unloaded, Sub()
                                             Animar_Altura(Elemento, Elemento.ActualHeight, Tela_Raiz.MinHeight, Nothing, 100, 0, Sub() Elemento.Height = Tela_Raiz.MinHeight, True)
                                             Animar_Largura(Elemento, Elemento.ActualWidth, Tela_Raiz.MinWidth, Nothing, 100, 0, Sub() Elemento.Width = Tela_Raiz.MinWidth, True)
                                         End Sub

        ' Final Height and Width are assigned in the completion callbacks so the sizes stay after
        ' the animations end. The window itself is resized only when it is a JaltaRioJanela_Host.
        AddHandler Tela_Aberta.Loaded, Sub()
                                           ' The height animation's callback sets the window's
                                           ' Width and the width animation's callback sets its
                                           ' Height, each from the matching minimum computed
                                           ' above.
                                           Animar_Altura(Elemento, Elemento.ActualHeight, Altura_Minima, Nothing, 100, 0, Sub()
                                                                                                                          Elemento.Height = Altura_Minima
                                                                                                                          If TypeOf Janela Is JaltaRioJanela_Host Then Janela.Width = Largura_Minima
                                                                                                                      End Sub, False)
                                           Animar_Largura(Elemento, Elemento.ActualWidth, Largura_Minima, Nothing, 100, 0, Sub()
                                                                                                                           Elemento.Width = Largura_Minima
                                                                                                                           If TypeOf Janela Is JaltaRioJanela_Host Then Janela.Height = Altura_Minima
                                                                                                                       End Sub, False)
                                       End Sub

    End Sub

    ''' <summary>
    ''' Manipula o evento onde o usuário clicou na lupa do campo de Busca de Produto.
    ''' </summary>
    Private Sub Busca_Produto_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Produto.Clicou_Lupa

        ' A fresh search screen is built on every click. Assigning it to the WithEvents field
        ' detaches the previous instance's handler.
        _Pesquisa_Produto = New Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)("Produtos - Busca",
                                                                                                                               {"Busca_Simples_ProdServ",
                                                                                                                               "Busca_Media_ProdServ",
                                                                                                                               "Busca_Completa_ProdServ"},
                                                                                                                               "Estilo_Expander_Busca_Movimento",
                                                                                                                               "Estilo_Borda_Externa_Movimento",
                                                                                                                               "Nome",
                                                                                                                               New Tela_ProdServ_Busca_Filtro(),
                                                                                                                               Nothing,
                                                                                                                               Nothing,
                                                                                                                               False,
                                                                                                                               False,
                                                                                                                               New UC_ProdServ_Filtro_Texto_Adicional(),
                                                                                                                               "",
                                                                                                                               "Últimos Acessados",
                                                                                                                               Nothing,
                                                                                                                               True,
                                                                                                                               Nothing,
                                                                                                                               False,
                                                                                                                               Ambiente.Versao_Shop.Completa,
                                                                                                                               New Classe_ProdServ(False, False),
                                                                                                                               Nothing,
                                                                                                                               Nothing,
                                                                                                                               "",
                                                                                                                               Nothing)

        ' The filter is reset first, so after the With block Tipo_Serie is the only one of these
        ' type flags left True.
        _Pesquisa_Produto.Controlador.Controlador_Filtro.Limpar_Propriedades()

        With _Pesquisa_Produto.Controlador.Controlador_Filtro
            .Tipo_Grade = False
            .Tipo_Normal = False
            .Tipo_Edicao = False
            .Tipo_Lote = False
            .Tipo_Servico = False
            .Tipo_Serie = True
        End With

        Dim Janela As Window = Janela_Responsavel
        Dim Elemento As FrameworkElement = Me

        ' The search overlay is not opened here. It is added only in the width animation's
        ' callback, starting at Opacity 0 and faded in, so it appears after the screen has grown.
        Animar_Altura(Elemento, Elemento.ActualHeight, _Pesquisa_Produto.Altura_Minima, Nothing, 100, 0, Sub()
                                                                                                             Elemento.Height = _Pesquisa_Produto.Altura_Minima
                                                                                                             If TypeOf Janela Is JaltaRioJanela_Host Then Janela.Width = _Pesquisa_Produto.Largura_Minima
                                                                                                         End Sub, False)
        Animar_Largura(Elemento, Elemento.ActualWidth, _Pesquisa_Produto.Largura_Minima, Nothing, 100, 0, Sub()
                                                                                                              _Pesquisa_Produto.Opacity = 0
                                                                                                              ' Informa_Serie and Busca_Produto are both passed to
                                                                                                              ' the selection, with margins of 10 left and right
                                                                                                              ' and 40 top and bottom.
                                                                                                              _Pesquisa_Produto.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Informa_Serie, Busca_Produto.Text, New Thickness(10, 40, 10, 40), Busca_Produto, False, Botoes_Controle_Tela.Mostrar_Chanfro, True, True, True)
                                                                                                              JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(_Pesquisa_Produto, 100, 0, Nothing, True)
                                                                                                              Elemento.Width = _Pesquisa_Produto.Largura_Minima
                                                                                                              If TypeOf Janela Is JaltaRioJanela_Host Then Janela.Height = _Pesquisa_Produto.Altura_Minima
                                                                                                          End Sub, False)
    End Sub

    ''' <summary>
    ''' The screen is shrunk back to Tela_Raiz's minimums before the result is checked, so this
    ''' happens even when the search was cancelled.
    ''' </summary>
    Private Sub _Pesquisa_Produto_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As S9_Classe_Dados.Prod_Serv_Busca) Handles _Pesquisa_Produto.Terminou_Pesquisa
        Dim Tempo_Animacao As Decimal = 100

        Dim Janela As Window = Janela_Responsavel
        Dim Elemento As FrameworkElement = Me

        Animar_Altura(Elemento, Elemento.ActualHeight, Tela_Raiz.MinHeight, Nothing, Tempo_Animacao, 0, Sub() Elemento.Height = Tela_Raiz.MinHeight, True)
        Animar_Largura(Elemento, Elemento.ActualWidth, Tela_Raiz.MinWidth, Nothing, Tempo_Animacao, 0, Sub() Elemento.Width = Tela_Raiz.MinWidth, True)

        ' A cancelled search, or one that returns no entity, leaves the product fields as they
        ' were.
        If Cancelado = True OrElse Entidade_Selecionada Is Nothing Then Exit Sub

        With _Controlador

            ' Desabilita_Buscas is True while the three values are written and set back to False
            ' afterwards. There is no Finally, so an exception in an assignment would leave it
            ' True.
            .Detalhe_Produto.Desabilita_Buscas = True

            ' Ordem is stored as the value to save, Codigo as the key and Nome as the detail text.
            .Detalhe_Produto.Valor_Salvar = Entidade_Selecionada.Ordem
            .Detalhe_Produto.Valor_Chave = Entidade_Selecionada.Codigo
            .Detalhe_Produto.Valor_Detalhe = Entidade_Selecionada.Nome

            .Detalhe_Produto.Desabilita_Buscas = False

        End With

    End Sub

#End Region
#End Region


End Class
