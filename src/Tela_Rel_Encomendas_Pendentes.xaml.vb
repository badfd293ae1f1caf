' Runs a report screen that collects a branch, a supplier, a product and a date range through
' lookup popups, and then prints the report. All filter values live on Controlador, which is the
' DataContext, so the bindings and the lookup handlers share that state. Each lookup first
' animates this screen, and the host window when it is a JaltaRioJanela_Host, up to the lookup's
' size. When the lookup closes, the screen shrinks back to Tela_Raiz's minimum size and the chosen
' entity's values are written into the matching Controlador detail. Printing calls
' Controlador.Pesquisar_Encomendas_Pendentes. The Pesquisa_Concluida handler then shows the wait
' screen and opens the report, or shows the error the event carries.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Sync_Classes.Classes
Imports S9_Ambiente
Imports S9_Ambiente.Ambiente
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util
Imports S9_Excecao.Excecoes
Imports S9_Funcoes
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports JaltaRio_Classe_Dados
Imports S9_Utilitarios_Dados
Public Class Tela_Rel_Encomendas_Pendentes
    Inherits JaltaRioTela_Acoplavel

#Region "Variáveis"

    ''' <summary>
    ''' Declared WithEvents so that its Pesquisa_Concluida event is handled by this screen. It is
    ''' also set as DataContext in the constructor.
    ''' </summary>
    Private WithEvents Controlador As New Classe_Encomendas_Pendentes_Relatorio

    ''' <summary>
    ''' Wait indicator that Controlador_Pesquisa_Concluida shows before opening the report and that
    ''' btnImprimir_Click hides when printing fails.
    ''' </summary>
    Private Tela_Espera As New Espera_Circular
    ''' <summary>
    ''' Animation value used only by the supplier lookup and its close handler. The other lookups
    ''' pass a literal 100, so changing this affects the supplier flow alone.
    ''' </summary>
    Private Tempo As Decimal = 100


#End Region

#Region "Instâncias Pesquisas"


    Private WithEvents _Pesquisa_Produtos As Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)
    Private WithEvents _Pesquisa_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)
    ''' <summary>
    ''' A new instance is created on every product lookup click. Because the field is WithEvents,
    ''' assigning it moves the Terminou_Pesquisa handler to the new instance automatically.
    ''' </summary>
    Private WithEvents _Pesquisa_Prod_Serv As Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)

    Private _Buscando_Codigo As Boolean

#End Region

    Public Sub New()
        InitializeComponent()

        Me.DataContext = Controlador

    End Sub

#Region "Clicou Lupa Filtros Textbox"

    ''' <summary>
    ''' Opens the branch lookup through Detalhe_Filial.Selecionar. It then looks for the popup in
    ''' Tela_Raiz so that its Loaded and Unloaded events can resize this screen.
    ''' </summary>
    Private Sub Text_Filial_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Filial.Clicou_Lupa

        Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Text_Fornecedor, Nothing, Text_Filial.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(10, 40, 10, 10), Text_Filial, False, False, Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, False, True, True, "")

        ' Takes the first child whose type is exactly Tela_Busca_Basicos(Of Filiais, Filiais). A
        ' subclass would not match, and if no child matches, no resizing happens at all.
        Dim _Busca = CType((From telas In Tela_Raiz.Children.Cast(Of Object)()
                            Let Tela = CType(telas, UIElement)
                            Where Tela.GetType = GetType(Tela_Busca_Basicos(Of Filiais, Filiais))
                            Select Tela).FirstOrDefault, Tela_Busca_Basicos(Of Filiais, Filiais))

        If _Busca IsNot Nothing Then

            Dim _Janela = Janela_Responsavel

            ' The target size is a fixed base plus the popup's padding. With a top padding of 40
            ' and a bottom of 10 the height is 370 + 50 = 420, and with left and right paddings of
            ' 10 the width is 430 + 20 = 450.
            Dim _Altura_Busca As Decimal = CDec(370 + (_Busca.Padding.Top + _Busca.Padding.Bottom))

            Dim _Largura_Busca As Decimal = CDec(430 + (_Busca.Padding.Right + _Busca.Padding.Left))

            With _Busca

                ' When the popup leaves the tree, the screen animates back to Tela_Raiz's minimum
                ' size, and the end value is set explicitly once each animation completes.
                AddHandler _Busca.Unloaded, Sub(sen As Object, ev As RoutedEventArgs)

                                                Animar_Altura(Me, Me.ActualHeight, Tela_Raiz.MinHeight, Nothing, 100, 0, Sub() Me.Height = Tela_Raiz.MinHeight, True)

                                                Animar_Largura(Me, Me.ActualWidth, Tela_Raiz.MinWidth, Nothing, 100, 0, Sub() Me.Width = Tela_Raiz.MinWidth, True)
                                            End Sub

                ' The height animation's completion sets the host window's width and the width
                ' animation's completion sets its height. The window therefore reaches both
                ' dimensions only after both animations have finished.
                AddHandler _Busca.Loaded, Sub(sen As Object, ev As RoutedEventArgs)

                                              Animar_Altura(Me, Me.ActualHeight, CInt(_Altura_Busca), Nothing, 100, 0, Sub()
                                                                                                                          Me.Height = CDbl(_Altura_Busca)

                                                                                                                          ' The host window is resized only when it is a
                                                                                                                          ' JaltaRioJanela_Host. Otherwise only this screen
                                                                                                                          ' changes size.
                                                                                                                          If TypeOf _Janela Is JaltaRioJanela_Host Then
                                                                                                                              _Janela.Width = CDbl(_Largura_Busca)
                                                                                                                          End If
                                                                                                                      End Sub, False)

                                              Animar_Largura(Me, Me.ActualWidth, CInt(_Largura_Busca), Nothing, 100, 0, Sub()
                                                                                                                           Me.Width = CDbl(_Largura_Busca)

                                                                                                                           If TypeOf _Janela Is JaltaRioJanela_Host Then
                                                                                                                               _Janela.Height = CDbl(_Altura_Busca)
                                                                                                                           End If
                                                                                                                       End Sub, False)
                                          End Sub

            End With

        End If

    End Sub

    ''' <summary>
    ''' Builds a fresh supplier lookup on each click. Its filter view has the save and clear buttons
    ''' hidden, so only searching is offered.
    ''' </summary>
    Private Sub Text_Fornecedor_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Fornecedor.Clicou_Lupa

        Dim _Detalhe As New CustomerSupplierSearchFilterView

        _Detalhe.B_Gravar.Visibility = Windows.Visibility.Hidden
        _Detalhe.B_Limpar.Visibility = Windows.Visibility.Hidden

        _Pesquisa_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Fornecedores - Busca", New String() {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", _Detalhe, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Versao_Shop.BS,
                                                      New Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)

        ' Photo search is on only while the complete template is shown. The next line sets the
        ' same flag for the starting layout, so the flag is right before any template change.
        AddHandler _Pesquisa_Cliente.Alterou_Template, Sub(send, Nome_Template) _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_CliFor"

        _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = _Pesquisa_Cliente.Layout_Inicial = "Busca_Completa_CliFor"

        ' Clears any previous filter state, then restricts the search to active suppliers only,
        ' with 3 records per page.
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

            .Registros_Pagina = 3

        End With

        ' These minimums are the targets of the resize animations and are also copied onto the
        ' host window.
        _Pesquisa_Cliente.MinHeight = 532
        _Pesquisa_Cliente.MinWidth = 908

        Dim _Janela = Janela_Responsavel

        Animar_Altura(Me, Me.ActualHeight, _Pesquisa_Cliente.MinHeight, Nothing, Tempo, 0, Sub()
                                                                                                Me.Height = _Pesquisa_Cliente.MinHeight

                                                                                                If TypeOf _Janela Is JaltaRioJanela_Host Then
                                                                                                    _Janela.Width = _Pesquisa_Cliente.MinWidth
                                                                                                End If
                                                                                            End Sub, False)

        ' The lookup is opened only when the width animation completes, so it is laid out at the
        ' enlarged size. Its opacity is set to 0 first, so it becomes visible only through Exibir.
        Animar_Largura(Me, Me.ActualWidth, _Pesquisa_Cliente.MinWidth, Nothing, Tempo, 0, Sub()
                                                                                              _Pesquisa_Cliente.Opacity = 0

                                                                                              _Pesquisa_Cliente.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Text_Produto, Text_Fornecedor.Text, New Thickness(10, 40, 10, 10), Text_Fornecedor, False, True, True, True, True)

                                                                                              _Pesquisa_Cliente.Exibir(Tempo, 0, Nothing, True)

                                                                                              Me.Width = _Pesquisa_Cliente.MinWidth

                                                                                              If TypeOf _Janela Is JaltaRioJanela_Host Then

                                                                                                  _Janela.Height = _Pesquisa_Cliente.MinHeight

                                                                                              End If
                                                                                          End Sub, False)

    End Sub

    ''' <summary>
    ''' Product lookup that includes edition, grid, lot, normal and serial items but excludes
    ''' services. Its target size comes from the lookup's own Altura_Minima and Largura_Minima.
    ''' </summary>
    Private Sub Text_Produto_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Produto.Clicou_Lupa
        _Pesquisa_Prod_Serv = New Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)("Produtos - Busca", New String() {"Busca_Simples_ProdServ", "Busca_Media_ProdServ", "Busca_Completa_ProdServ"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New Tela_ProdServ_Busca_Filtro, Nothing, Nothing, False, False, New UC_ProdServ_Filtro_Texto_Adicional, "", "Últimos Acessados", Nothing, True, Nothing, False, Versao_Shop.BS, New Classe_ProdServ(False, False), Nothing, Nothing, "", Nothing)

        With _Pesquisa_Prod_Serv.Controlador.Controlador_Filtro

            .Tipo_Edicao = True
            .Tipo_Grade = True
            .Tipo_Lote = True
            .Tipo_Normal = True
            .Tipo_Serie = True
            .Tipo_Servico = False

        End With

        Dim _Janela = Janela_Responsavel

        Animar_Altura(Me, Me.ActualHeight, _Pesquisa_Prod_Serv.Altura_Minima, Nothing, 100, 0, Sub()
                                                                                                   Me.Height = _Pesquisa_Prod_Serv.Altura_Minima
                                                                                                   If TypeOf _Janela Is JaltaRioJanela_Host Then
                                                                                                       _Janela.Width = _Pesquisa_Prod_Serv.Largura_Minima
                                                                                                   End If
                                                                                               End Sub, False)

        Animar_Largura(Me, Me.ActualWidth, _Pesquisa_Prod_Serv.Largura_Minima, Nothing, 100, 0, Sub()
                                                                                                    _Pesquisa_Prod_Serv.Opacity = 0
                                                                                                    _Pesquisa_Prod_Serv.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Dtp_Data_De, Text_Produto.Text, New Thickness(10, 40, 10, 10), Text_Produto, False, Botoes_Controle_Tela.Mostrar_Chanfro, True, True, True)
                                                                                                    _Pesquisa_Prod_Serv.Exibir(100, 0, Nothing, True)
                                                                                                    Me.Width = _Pesquisa_Prod_Serv.Largura_Minima
                                                                                                    If TypeOf _Janela Is JaltaRioJanela_Host Then
                                                                                                        _Janela.Height = _Pesquisa_Prod_Serv.Altura_Minima
                                                                                                    End If
                                                                                                End Sub, False)

    End Sub

    ''' <summary>
    ''' The size is restored whether the lookup was cancelled or not. On a confirmed selection,
    ''' Ordem, Codigo and Nome go into Detalhe_Prod_Serv while Desabilita_Buscas is True, and the
    ''' flag is cleared only after all three are set.
    ''' </summary>
    Private Sub _Pesquisa_Prod_Serv_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Prod_Serv_Busca) Handles _Pesquisa_Prod_Serv.Terminou_Pesquisa
        Dim Resolucao As Decimal = 100
        Dim _Janela = Janela_Responsavel
        Animar_Altura(Me, Me.ActualHeight, Tela_Raiz.MinHeight, Nothing, Resolucao, 0, Sub() Me.Height = Tela_Raiz.MinHeight, True)
        Animar_Largura(Me, Me.ActualWidth, Tela_Raiz.MinWidth, Nothing, Resolucao, 0, Sub() Me.Width = Tela_Raiz.MinWidth, True)
        If Cancelado = False Then
            ' A confirmed close with no entity writes nothing, but the screen has already started
            ' shrinking back.
            If Entidade_Selecionada Is Nothing Then Return
            Controlador.Detalhe_Prod_Serv.Desabilita_Buscas = True
            Controlador.Detalhe_Prod_Serv.Valor_Salvar = Entidade_Selecionada.Ordem
            Controlador.Detalhe_Prod_Serv.Valor_Chave = Entidade_Selecionada.Codigo
            Controlador.Detalhe_Prod_Serv.Valor_Detalhe = Entidade_Selecionada.Nome
            Controlador.Detalhe_Prod_Serv.Desabilita_Buscas = False
        End If
    End Sub

#End Region

#Region "Geral"

    ''' <summary>
    ''' Every key is marked handled up front and released again for anything other than Ctrl+P and
    ''' Escape. Ctrl+P prints only while btnImprimir is enabled, and Escape closes the screen.
    ''' </summary>
    Private Sub Tela_Rel_Encomendas_Pendentes_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        e.Handled = True
        Dim _CTRL As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key

            Case Key.P
                If _CTRL = True Then
                    If btnImprimir.IsEnabled Then btnImprimir_Click()
                Else
                    e.Handled = False
                End If

            Case Key.Escape
                Botoes_Controle_Tela.Fechar()

            Case Else
                e.Handled = False

        End Select
    End Sub

    Private Sub Tela_Rel_Encomendas_Pendentes_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method keeps its value per instance, so focus moves to the
        ' branch field only on the first Loaded, not when the screen is loaded again.
        Static Carregada As Boolean

        If Carregada Then Exit Sub
        Carregada = True

        Text_Filial.Focus()
    End Sub

    Private Sub btnImprimir_Click() Handles btnImprimir.Click

        ' Without the Corporate flag, the user sees a notice with focus returned to btnImprimir,
        ' and no search or log entry happens.
        If Ambiente.Seguranca.Habilita_Corporate = False Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Este relatório é exclusivo das versões Corporate / Corporate Plus.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.G, Nothing, btnImprimir, Nothing, "", TextAlignment.Center, False, True, False)
            Return
        End If

        Dim _Element_Erro As Object = Nothing

        Try

            ' A successful call is logged as a print action. Any exception skips the log entry.
            Controlador.Pesquisar_Encomendas_Pendentes()

            Dim Mensagem = "Imprimiu relatório"

            Log.Log.Escrever(Log.[Enum].Modulo.Corporativo, Log.[Enum].Telas.Rel_Encomendas_Pendentes, Log.[Enum].Acao_INTERMEDIARIO.Imprimir, Mensagem)

        Catch ex As Validacao.Campo_Obrigatorio_Branco

            ' Only the "Data Inicial" and "Data Final" field names map to a date picker. Any other
            ' name leaves _Element_Erro as Nothing, so the dialog gets no element to return focus
            ' to.
            Select Case ex.Nome_Campo

                Case "Data Inicial"
                    _Element_Erro = Dtp_Data_De
                    Dtp_Data_De.Mensagem_Erro = ex.Message

                Case "Data Final"
                    Dtp_Data_Ate.Mensagem_Erro = ex.Message
                    _Element_Erro = Dtp_Data_Ate

            End Select

            ' The dialog is shown in the completion callback, so it appears only after the wait
            ' screen has been hidden.
            Ocultar_Tela(Tela_Espera, 300, 0, True, Sub() Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.G, Nothing, CType(_Element_Erro, UIElement), Nothing, "", TextAlignment.Center, False, True, False), False, Nothing)

        Catch ex As Exception

            ' Unlike the validation branch, the dialog is shown first and the wait screen is
            ' hidden afterwards, and focus goes back to btnImprimir.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.G, Nothing, btnImprimir, Nothing, "", TextAlignment.Center, False, True, False)

            Ocultar_Tela(Tela_Espera, 300, 0, True, Nothing, False, Nothing)

        End Try
    End Sub

    ''' <summary>
    ''' If the event carries an exception, a dialog shows its message and moves focus to the next
    ''' element when closed, and the report is not opened.
    ''' </summary>
    Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida
        e.Handled = True
        If e.Exception IsNot Nothing Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.G, Nothing, Nothing, Sub() Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)), "", TextAlignment.Center, False, True, False)
            Return
        End If

        ' Once the wait screen is shown, Pesquisando is cleared and the logo is read on a worker
        ' thread. The report is then opened through Dispatcher.BeginInvoke, because btnImprimir
        ' and the report work must run on the UI thread.
        Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, False, 100, 0, True, Async Sub()
                                                                               Pesquisando = False

                                                                               Await Task.Run(Sub()
                                                                                                  Dim _Logotipo As String = ""
                                                                                                  _Logotipo = Filial_Atual.Instancia.Logotipo_Pequena
                                                                                                  Dispatcher.BeginInvoke(Sub()
                                                                                                                             Relatorio.Retorno_Foco = btnImprimir
                                                                                                                             Controlador.Abrir_Relatorio()
                                                                                                                         End Sub)
                                                                                              End Sub)
                                                                           End Sub, Nothing, True, Nothing)

    End Sub

#End Region

    ''' <summary>
    ''' The size is restored before the selection is checked, so a cancelled lookup also shrinks the
    ''' screen. Only the supplier's Ordem is stored, into Detalhe_Fornecedor.Valor_Salvar.
    ''' </summary>
    Private Sub _Pesquisa_Cliente_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Cliente.Terminou_Pesquisa
        Dim _Janela = Janela_Responsavel

        Animar_Altura(Me, Me.ActualHeight, Tela_Raiz.MinHeight, Nothing, Tempo, 0, Sub() Me.Height = Tela_Raiz.MinHeight, True)

        Animar_Largura(Me, Me.ActualWidth, Tela_Raiz.MinWidth, Nothing, Tempo, 0, Sub() Me.Width = Tela_Raiz.MinWidth, True)

        ' Or evaluates both sides, which is harmless here because neither side has side effects.
        If Cancelado Or Entidade_Selecionada Is Nothing Then Exit Sub

        Controlador.Detalhe_Fornecedor.Valor_Salvar = Entidade_Selecionada.Ordem

    End Sub

    ''' <summary>
    ''' Swallowing the double-click in the preview phase keeps it from reaching the control buttons
    ''' or anything inside them.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Picking an end date clears the start date's error and warning, but only when the start date
    ''' has an error. A warning on its own is left in place.
    ''' </summary>
    Private Sub Dtp_Data_Ate_Data_Selecionada_Changed(sender As Object, e As RoutedEventArgs) Handles Dtp_Data_Ate.Data_Selecionada_Changed
        If Not String.IsNullOrEmpty(Dtp_Data_De.Mensagem_Erro) Then
            Dtp_Data_De.Mensagem_Erro = ""
            Dtp_Data_De.Mensagem_Atencao = ""
        End If
    End Sub
End Class
