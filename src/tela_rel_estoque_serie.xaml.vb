' A dockable WPF screen for a serial-number stock report that binds itself to a
' Classe_Estoque_Serie_Relatorio controller, lets the user choose a branch and a product through
' lookup screens, and prints through the controller's Emitir. Each lookup opens inside Tela_Raiz.
' While a lookup is open, this element (and the host window, when it is a JaltaRioJanela_Host) is
' animated larger to fit it, then animated back to Tela_Raiz's minimum size when it closes. The
' product lookup lives in a WithEvents field, so its Terminou_Pesquisa event can copy the chosen
' product into Controlador.Detalhe_Produto. Ctrl+P and Escape are routed to printing and closing.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports S9_Utilitarios_Dados
Imports System.Data.Entity
Imports JaltaRioControls
Imports S9_Ambiente

Public Class Tela_Rel_Estoque_Serie
    Inherits JaltaRioTela_Acoplavel

    Private _Buscando_Codigo As Boolean

    Public WithEvents Controlador As New Classe_Estoque_Serie_Relatorio
    ''' <summary>
    ''' Replaced with a new instance on every click of the product magnifier; because the field is
    ''' WithEvents, the Handles clause on Terminou_Pesquisa follows whichever instance is currently
    ''' assigned.
    ''' </summary>
    Private WithEvents _Pesquisa_Prod_Serv As Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)

    Public Sub New()
        InitializeComponent()
        ' Set after InitializeComponent, so the XAML bindings resolve against the controller
        ' rather than against this screen.
        Me.DataContext = Controlador
    End Sub

    Private Sub Text_Filial_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Filial.Clicou_Lupa
        ' Opens the branch lookup inside Tela_Raiz, passing the current Text_Filial text as the
        ' initial search term.
        Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Text_Filial, Nothing, Text_Filial.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, _
                                              New Thickness(10, 10, 10, 10), Nothing, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, False, True, True, "")

        ' The lookup is located afterwards by scanning Tela_Raiz.Children for this exact closed
        ' generic type; if no such child exists, no resizing is wired up.
        Dim Tela_Busca As Tela_Busca_Basicos(Of Filiais, Filiais) = CType((From telas As UIElement In Tela_Raiz.Children
                                                                          Where telas.GetType Is GetType(Tela_Busca_Basicos(Of Filiais, Filiais))
                                                                          Select telas).FirstOrDefault, Tela_Busca_Basicos(Of Filiais, Filiais))

        If Tela_Busca IsNot Nothing Then
            Dim Janela As Window = Janela_Responsavel
            Dim Elemento As FrameworkElement = Me
            ' The target size is a fixed 392 by 508 plus the lookup's padding; with 10 on every
            ' side, for example, Altura becomes 412 and Largura becomes 528.
            Dim Altura As Decimal = CDec(392 + (Tela_Busca.Padding.Top + Tela_Busca.Padding.Bottom))
            Dim Largura As Decimal = CDec(508 + (Tela_Busca.Padding.Right + Tela_Busca.Padding.Left))

            ' When the lookup unloads, both dimensions animate back to Tela_Raiz's minimum over
            ' 100 ms. Each callback then assigns the exact minimum, because the animation only
            ' works with CInt-rounded values.
            AddHandler Tela_Busca.Unloaded, Sub()
                                                Dim Callback_Altura As New Opacidade_CallBack(Sub() Elemento.Height = Tela_Raiz.MinHeight)
                                                Animar_Altura(Elemento, CInt(Elemento.ActualHeight), CInt(Tela_Raiz.MinHeight), Nothing, 100, 0, Callback_Altura, True)
                                                Dim Callback_Largura As New Opacidade_CallBack(Sub() Elemento.Width = Tela_Raiz.MinWidth)
                                                Animar_Largura(Elemento, CInt(Elemento.ActualWidth), CInt(Tela_Raiz.MinWidth), Nothing, 100, 0, Callback_Largura, True)
                                            End Sub

            ' The height callback sets the host window's width, and the width callback sets its
            ' height, so the host window is fully resized only after both animations have
            ' completed.
            AddHandler Tela_Busca.Loaded, Sub()
                                              Dim Callback_Altura As New Opacidade_CallBack(Sub()
                                                                                                Elemento.Height = CDbl(Altura)
                                                                                                If TypeOf Janela Is JaltaRioJanela_Host Then Janela.Width = CDbl(Largura)
                                                                                            End Sub)
                                              Animar_Altura(Elemento, CInt(Elemento.ActualHeight), CInt(Altura), Nothing, 100, 0, Callback_Altura, False)
                                              Dim Callback_Largura As New Opacidade_CallBack(Sub()
                                                                                                 Elemento.Width = CDbl(Largura)
                                                                                                 If TypeOf Janela Is JaltaRioJanela_Host Then Janela.Height = CDbl(Altura)
                                                                                             End Sub)
                                              Animar_Largura(Elemento, CInt(Elemento.ActualWidth), CInt(Largura), Nothing, 100, 0, Callback_Largura, False)
                                          End Sub
        End If
    End Sub

    Private Sub Text_Produto_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Produto.Clicou_Lupa

        ' A fresh lookup is built on every click, so filter settings from an earlier search are
        ' not carried over.
        _Pesquisa_Prod_Serv = New Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)("Produtos - Busca", _
                                                                                      New String() {"Busca_Simples_ProdServ", "Busca_Media_ProdServ", "Busca_Completa_ProdServ"}, _
                                                                                      "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", _
                                                                                      New Tela_ProdServ_Busca_Filtro(), Nothing, Nothing, False, False, _
                                                                                      New UC_ProdServ_Filtro_Texto_Adicional(), "", "Últimos Acessados", Nothing, True, Nothing, False, _
                                                                                      Ambiente.Versao_Shop.Todas, New Classe_ProdServ(False, False), Nothing, Nothing, "", Nothing)

        ' Only Tipo_Serie is left on, restricting the lookup's filter to that single product type.
        With _Pesquisa_Prod_Serv.Controlador.Controlador_Filtro
            .Tipo_Edicao = False
            .Tipo_Grade = False
            .Tipo_Lote = False
            .Tipo_Normal = False
            .Tipo_Serie = True
            .Tipo_Servico = False
        End With

        Dim Janela As Window = Janela_Responsavel
        Dim Elemento As FrameworkElement = Me

        Dim Callback_Altura As New Opacidade_CallBack(Sub()
                                                          Elemento.Height = _Pesquisa_Prod_Serv.Altura_Minima
                                                          If TypeOf Janela Is JaltaRioJanela_Host Then Janela.Width = _Pesquisa_Prod_Serv.Largura_Minima
                                                      End Sub)
        ' The height animation only resizes the screen; the lookup itself is opened later, in the
        ' width callback.
        Animar_Altura(Elemento, CInt(Elemento.ActualHeight), CInt(_Pesquisa_Prod_Serv.Altura_Minima), Nothing, 100, 0, Callback_Altura, False)

        Dim Callback_Largura As New Opacidade_CallBack(Sub()
                                                           ' Opacity is zeroed before Abrir_Selecao so that the
                                                           ' lookup appears through the 100 ms fade-in that
                                                           ' follows, not all at once after the width animation
                                                           ' finishes.
                                                           _Pesquisa_Prod_Serv.Opacity = 0
                                                           _Pesquisa_Prod_Serv.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, cbo_Tipo, Text_Produto.Text, _
                                                                                             New Thickness(30, 25, 30, 25), Text_Produto, False, Botoes_Controle_Tela.Mostrar_Chanfro, True, True, True)
                                                           JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(_Pesquisa_Prod_Serv, 100, 0, Nothing, True)
                                                           Elemento.Width = _Pesquisa_Prod_Serv.Largura_Minima
                                                           If TypeOf Janela Is JaltaRioJanela_Host Then Janela.Height = _Pesquisa_Prod_Serv.Altura_Minima
                                                       End Sub)
        Animar_Largura(Elemento, CInt(Elemento.ActualWidth), CInt(_Pesquisa_Prod_Serv.Largura_Minima), Nothing, 100, 0, Callback_Largura, False)
    End Sub

    ''' <summary>
    ''' Shrinks the screen back to Tela_Raiz's minimum whether or not the search was cancelled; the
    ''' product is copied only when something was actually selected.
    ''' </summary>
    Private Sub _Pesquisa_Prod_Serv_Terminou_Pesquisa(Cancelado As Boolean,
                                                       Entidade_Selecionada As Prod_Serv_Busca) Handles _Pesquisa_Prod_Serv.Terminou_Pesquisa

        Dim Tempo As Decimal = 100
        Dim Janela As Window = Janela_Responsavel
        Dim Elemento As FrameworkElement = Me

        Dim Opac_Callback_Altura As New Opacidade_CallBack(Sub() Elemento.Height = Tela_Raiz.MinHeight)
        Dim Opac_Callback_Largura As New Opacidade_CallBack(Sub() Elemento.Width = Tela_Raiz.MinWidth)

        Animar_Altura(Elemento, CInt(Elemento.ActualHeight), CInt(Me.Tela_Raiz.MinHeight), Nothing, CInt(Tempo), 0, Opac_Callback_Altura, True)
        Animar_Largura(Elemento, CInt(Elemento.ActualWidth), CInt(Me.Tela_Raiz.MinWidth), Nothing, CInt(Tempo), 0, Opac_Callback_Largura, True)

        If Cancelado = True Then Exit Sub

        If Entidade_Selecionada Is Nothing Then Exit Sub
        With Controlador.Detalhe_Produto
            ' The three values are assigned while Desabilita_Buscas is True and the flag is
            ' cleared afterwards. Valor_Salvar takes the product's Ordem, Valor_Chave its Codigo,
            ' and Valor_Detalhe its Nome.
            .Desabilita_Buscas = True
            .Valor_Salvar = Entidade_Selecionada.Ordem
            .Valor_Chave = Entidade_Selecionada.Codigo
            .Valor_Detalhe = Entidade_Selecionada.Nome
            .Desabilita_Buscas = False
        End With
    End Sub

    Private Sub Tela_Rel_Estoque_Serie_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Every key is marked handled up front; the branches that do not act reset it to False, so
        ' plain P and all other keys still reach the controls.
        e.Handled = True

        Dim Apertou_Control As Boolean = ((Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control)

        Select Case e.Key

            Case Key.P
                If Apertou_Control = True Then
                    ' Ctrl+P calls the click handler directly, but only while the button is
                    ' enabled, so the shortcut cannot print when the button could not.
                    If btnImprimir.IsEnabled = True Then btnImprimir_Click()
                Else
                    e.Handled = False
                End If

            Case Key.Escape
                Call Botoes_Controle_Tela.Fechar()

            Case Else
                e.Handled = False

        End Select

    End Sub

    Private Sub Text_Filial_Loaded(sender As Object, e As RoutedEventArgs) Handles Text_Filial.Loaded
        ' The Static local persists across calls for this instance, so focus is forced onto the
        ' branch field only on the first Loaded, not on later reloads.
        Static _focusSet As Boolean = False
        If _focusSet = True Then Exit Sub
        _focusSet = True
        Text_Filial.Focus()
    End Sub

    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        ' Marking the double-click handled during the tunneling preview phase keeps the control
        ' bar and its children from ever receiving it.
        e.Handled = True
    End Sub

    Private Async Sub btnImprimir_Click() Handles btnImprimir.Click

        ' Efetuar_Validacoes returns Nothing when every field is valid; otherwise its message is
        ' shown and nothing is printed.
        Dim Validacao As S9_Excecao.Excecoes.Validacao.Campo_Incorreto = Me.Controlador.Efetuar_Validacoes()
        If Validacao IsNot Nothing Then
            ' The dialog is queued on the dispatcher, so it opens only after this click handler
            ' has returned.
            Dispatcher.BeginInvoke(Sub()
                                       S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Validacao.Message, Nothing, Nothing, False, "", _
                                                                 Tamanhos_Dialogo_Modal.Medio, Nothing, btnImprimir, Nothing, "", TextAlignment.Center, False, True, False)
                                   End Sub)
            Exit Sub
        End If

        Try
            ' Because this handler is an Async Sub, an exception escaping it would be rethrown on
            ' the dispatcher, so failures from Emitir are caught here and shown to the user as a
            ' dialog instead.
            Await Controlador.Emitir()
        Catch ex As Exception
            Dispatcher.BeginInvoke(Sub()
                                       S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", _
                                                                 Tamanhos_Dialogo_Modal.Medio, Nothing, btnImprimir, Nothing, "", TextAlignment.Center, False, True, False)
                                   End Sub)
        End Try

    End Sub

End Class
