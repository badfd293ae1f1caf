' Collects filters for a report of installments paid with discounted cheques, or only of custodied
' cheques when built with the flag, and binds every field to a
' Classe_Parcelas_Cheques_Descontados_Relatorio controller used as DataContext. Lookup buttons on
' the branch, customer and supplier fields open searches; the customer and supplier searches
' enlarge the screen, write the chosen record into the controller's detail objects and shrink it
' back. Printing disables the button, checks the Corporate license, shows a wait overlay, logs and
' asks the controller to search. The button is re-enabled after a validation error, another
' exception, or the controller's Pesquisa_Concluida event, which opens the report.
Imports System.Data.SqlClient
Imports S9_Funcoes
Imports S9_Ambiente
Imports JaltaRio_Funcoes
Imports S9_Classe_Dados.Util.Log
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Excecao
Imports JaltaRioControls
Public Class Tela_Rel_Faturas_Cheques_Descontados

#Region "Objetos"
    ''' <summary>
    ''' Declared WithEvents so that Controlador_Pesquisa_Concluida receives the search result; as
    ''' the DataContext, it also holds every value the bindings read and write.
    ''' </summary>
    Public WithEvents Controlador As Classe_Parcelas_Cheques_Descontados_Relatorio
    ''' <summary>
    ''' Replaced by a new instance on each customer lookup click; WithEvents makes the Handles
    ''' clause of _Pesquisa_Cliente_Terminou_Pesquisa follow whichever instance is current.
    ''' </summary>
    Private WithEvents _Pesquisa_Cliente As Tela_Busca_Simples(Of S9Dbcontext, Cli_For, Cli_For, Classe_Cli_For,
                                                               Tela_Cli_For)
    ''' <summary>
    ''' Works like the customer search field, but is used for the supplier lookup and is handled by
    ''' _Pesquisa_Fornecedor_Terminou_Pesquisa.
    ''' </summary>
    Private WithEvents _Pesquisa_Fornecedor As Tela_Busca_Simples(Of S9Dbcontext, Cli_For, Cli_For, Classe_Cli_For,
                                                                  Tela_Cli_For)
    ''' <summary>
    ''' A single overlay shared by every print path; each path that shows it through Exibir_Tela
    ''' must hide it again through Ocultar_Tela.
    ''' </summary>
    Private Tela_Espera As New Espera_Circular
    ''' <summary>
    ''' Keeps the constructor flag for choosing the log screen; Loaded reads the controller's own
    ''' copy instead.
    ''' </summary>
    Private _Somente_Custodia_De_Cheques As Boolean

#End Region

#Region "Construtores"
    Public Sub New(Optional ByVal Somente_Custodia_De_Cheques As Boolean = False)
        InitializeComponent()
        ' The flag goes to the controller before it becomes the DataContext, so the bindings see
        ' an already configured controller.
        Controlador = New Classe_Parcelas_Cheques_Descontados_Relatorio(Somente_Custodia_De_Cheques)
        Me.DataContext = Controlador
        If Somente_Custodia_De_Cheques = True Then
            ' Only the title changes here; every other difference between the two modes comes from
            ' the controller.
            Titulo.Text = "Relatório de Cheques Custodiados"
        End If
        _Somente_Custodia_De_Cheques = Somente_Custodia_De_Cheques
    End Sub
#End Region

#Region "Teclado"

    Private Sub Tela_Faturas_Cheques_Descontados_Relatorio_KeyDown(ByVal sender As Object,
                                                                   ByVal e As System.Windows.Input.KeyEventArgs) _
        Handles Me.KeyDown
        ' The key is marked handled up front and released in Case Else, so only Ctrl+P and Escape are
        ' consumed and every other key keeps routing.
        e.Handled = True
        ' The Control state is read from the keyboard device rather than the event, so the check
        ' applies to whatever modifiers are held when P arrives.
        Dim Ctrl As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control
        Select Case e.Key
            Case Key.P
                If Ctrl Then
                    ' Calls the click handler directly; the IsEnabled check stops Ctrl+P from
                    ' starting a second print while one runs, because the handler disables the
                    ' button until it finishes.
                    If Me.btnImprimir.IsEnabled Then Me.btnImprimir_Click()
                Else
                    e.Handled = False
                End If
            Case Key.Escape
                ' Escape closes the screen only while the control buttons are enabled, so it
                ' cannot close the screen when those buttons are disabled.
                If Botoes_Controle_Tela.IsEnabled Then Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False
        End Select

    End Sub

#End Region

#Region "Interface"
    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(ByVal sender As Object,
                                                             ByVal e As System.Windows.Input.MouseButtonEventArgs) _
        Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        ' Marking the preview event handled keeps double-clicks from reaching the control buttons,
        ' so each click is processed once.
        e.Handled = True
    End Sub

    Private Sub Tela_Faturas_Cheques_Descontados_Relatorio_Loaded(ByVal sender As Object,
                                                                  ByVal e As System.Windows.RoutedEventArgs) _
        Handles Me.Loaded
        ' A Static local in an instance method lives per instance, so focus is set only on the
        ' first Loaded, even if the screen is loaded again.
        Static Carregado As Boolean = False
        If Carregado = True Then Exit Sub
        Carregado = True
        ' In custody mode the cursor starts on the branch field; otherwise it starts on the type
        ' combo.
        If Controlador.Somente_Custodia_De_Cheques = True Then
            Me.Text_Filial.Focus()
        Else
            Me.cbo_Tipo.Focus()
        End If
    End Sub

    Private Sub Text_Filial_Clicou_Lupa(ByVal sender As Object, ByVal e As Clicou_LupaEventArgs) Handles Text_Filial.Clicou_Lupa
        ' The branch lookup is delegated to the controller's branch detail, which receives the
        ' field's current text and the field itself.
        Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Text_Filial, Nothing, Text_Filial.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(10, 50, 10, 10), Nothing, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Modulos, Nothing, 0, False, True, True, "")
    End Sub

#Region "Cliente"

    Private Sub Text_Cliente_Clicou_Lupa(ByVal sender As Object, ByVal e As Clicou_LupaEventArgs) Handles Text_Cliente.Clicou_Lupa
        ' A new search panel is built for each click, so no filter or selection state carries over
        ' from a previous search.
        _Pesquisa_Cliente = New Tela_Busca_Simples(Of S9Dbcontext, Cli_For, Cli_For, Classe_Cli_For, Tela_Cli_For) _
            ("Clientes - Busca",
            New String() {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
            "Estilo_Expander_Busca_Financeiro", "Estilo_Borda_Externa_Financeiro", "Nome",
            New CustomerSupplierSearchFilterView(), Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados",
            Nothing, True, Nothing, False, Ambiente.Versao_Shop.Todas, New Classe_Cli_For(False, False),
            Nothing, Nothing, "", Nothing)
        ' The filter is cleared and then only the customer type is switched on, so the search
        ' lists only records flagged as customers.
        _Pesquisa_Cliente.Controlador.Controlador_Filtro.Limpar_Propriedades()
        With _Pesquisa_Cliente.Controlador.Controlador_Filtro
            .Tipo_Cliente = True
            .Tipo_Comissionado = False
            .Tipo_Fornecedor = False
            .Tipo_Funcionario = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
        End With
        ' The handler is attached to the new instance each time, because the Handles clause covers
        ' only Terminou_Pesquisa.
        AddHandler _Pesquisa_Cliente.Alterou_Template, AddressOf Alterou_Template_Cliente
        ' Photo search is on only when the panel opens in the complete layout;
        ' Alterou_Template_Cliente keeps it in step when the user switches layouts.
        _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = _Pesquisa_Cliente.Layout_Inicial = "Busca_Completa_CliFor"
        Dim Janela As Window = Janela_Responsavel
        Dim Elemento As FrameworkElement = Me
        ' The height animation runs first. The search panel is opened only in the width
        ' animation's completion, once the screen has taken the panel's minimum size. The host
        ' window is resized only when it is a JaltaRioJanela_Host.
        Animar_Altura(Elemento, CInt(Elemento.ActualHeight), CInt(_Pesquisa_Cliente.Altura_Minima), Nothing, 100, 0,
                      Sub()
                          Elemento.Height = _Pesquisa_Cliente.Altura_Minima
                          If TypeOf Janela Is JaltaRioJanela_Host Then
                              Janela.Width = _Pesquisa_Cliente.Largura_Minima
                          End If
                      End Sub, False)
        Animar_Largura(Elemento, CInt(Elemento.ActualWidth), CInt(_Pesquisa_Cliente.Largura_Minima), Nothing, 100, 0,
                       Sub()
                           _Pesquisa_Cliente.Opacity = 0
                           _Pesquisa_Cliente.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Text_Fornecedor, Text_Cliente.Text,
                                                           New Thickness(10, 50, 10, 10), Text_Cliente, False, True, True, True, True)
                           _Pesquisa_Cliente.Exibir(100, 0, Nothing, True)
                           Elemento.Width = _Pesquisa_Cliente.Largura_Minima
                           If TypeOf Janela Is JaltaRioJanela_Host Then
                               Janela.Height = _Pesquisa_Cliente.Altura_Minima
                           End If
                       End Sub, False)
    End Sub

    Private Sub Alterou_Template_Cliente(ByVal send As Object, ByVal Nome_Template As String)
        ' Example: switching to Busca_Media_CliFor sets Pesquisar_Fotos to False; switching back
        ' to Busca_Completa_CliFor sets it to True.
        _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_CliFor"
    End Sub

    Private Sub _Pesquisa_Cliente_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As Cli_For) _
        Handles _Pesquisa_Cliente.Terminou_Pesquisa
        Dim Duracao_Animacao As Decimal = 100
        Dim Elemento As FrameworkElement = Me
        ' The screen returns to Tela_Raiz's minimum size whether the search was cancelled or not.
        Animar_Altura(Elemento, CInt(Elemento.ActualHeight), CInt(Tela_Raiz.MinHeight), Nothing, CInt(Duracao_Animacao), 0,
                      Sub()
                          Elemento.Height = Tela_Raiz.MinHeight
                      End Sub, True)
        Animar_Largura(Elemento, CInt(Elemento.ActualWidth), CInt(Tela_Raiz.MinWidth), Nothing, CInt(Duracao_Animacao), 0,
                       Sub()
                           Elemento.Width = Tela_Raiz.MinWidth
                       End Sub, True)
        ' On a cancel, or on a confirm with no entity, the controller's customer detail keeps its
        ' previous values.
        If Cancelado = False Then
            If Entidade_Selecionada Is Nothing Then Exit Sub
            ' Desabilita_Buscas brackets the three assignments, so the detail takes the record
            ' with searches switched off and has them switched on again afterwards.
            Controlador.Detalhe_Cliente.Desabilita_Buscas = True
            ' Ordem is stored as the value to save, Codigo as the key, and Nome as the text shown.
            Controlador.Detalhe_Cliente.Valor_Salvar = Entidade_Selecionada.Ordem
            Controlador.Detalhe_Cliente.Valor_Chave = Entidade_Selecionada.Codigo
            Controlador.Detalhe_Cliente.Valor_Detalhe = Entidade_Selecionada.Nome
            Controlador.Detalhe_Cliente.Desabilita_Buscas = False
        End If
    End Sub

#End Region

#Region "Fornecedor"
    Private Sub Text_Fornecedor_Clicou_Lupa(ByVal sender As Object, ByVal e As Clicou_LupaEventArgs) Handles Text_Fornecedor.Clicou_Lupa
        _Pesquisa_Fornecedor = New Tela_Busca_Simples(Of S9Dbcontext, Cli_For, Cli_For, Classe_Cli_For, Tela_Cli_For) _
            ("Fornecedores - Busca",
            New String() {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
            "Estilo_Expander_Busca_Financeiro", "Estilo_Borda_Externa_Financeiro", "Nome",
            New CustomerSupplierSearchFilterView(), Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados",
            Nothing, True, Nothing, False, Ambiente.Versao_Shop.Todas, New Classe_Cli_For(False, False),
            Nothing, Nothing, "", Nothing)
        ' Same steps as the customer lookup, except that only the supplier type is switched on in
        ' the filter.
        _Pesquisa_Fornecedor.Controlador.Controlador_Filtro.Limpar_Propriedades()
        With _Pesquisa_Fornecedor.Controlador.Controlador_Filtro
            .Tipo_Cliente = False
            .Tipo_Comissionado = False
            .Tipo_Fornecedor = True
            .Tipo_Funcionario = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
        End With
        AddHandler _Pesquisa_Fornecedor.Alterou_Template, AddressOf Alterou_Template_Fornecedor
        _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = _Pesquisa_Fornecedor.Layout_Inicial = "Busca_Completa_CliFor"

        Dim Janela As Window = Janela_Responsavel
        Dim Elemento As FrameworkElement = Me
        Animar_Altura(Elemento, CInt(Elemento.ActualHeight), CInt(_Pesquisa_Fornecedor.Altura_Minima), Nothing, 100, 0,
                      Sub()
                          Elemento.Height = _Pesquisa_Fornecedor.Altura_Minima
                          If TypeOf Janela Is JaltaRioJanela_Host Then
                              Janela.Width = _Pesquisa_Fornecedor.Largura_Minima
                          End If
                      End Sub, False)
        Animar_Largura(Elemento, CInt(Elemento.ActualWidth), CInt(_Pesquisa_Fornecedor.Largura_Minima), Nothing, 100, 0,
                       Sub()
                           _Pesquisa_Fornecedor.Opacity = 0
                           ' Unlike the customer search, this call passes cbo_Data where the
                           ' customer search passes Text_Fornecedor.
                           _Pesquisa_Fornecedor.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, cbo_Data, Text_Fornecedor.Text,
                                                              New Thickness(10, 50, 10, 10), Text_Fornecedor, False, True, True, True, True)
                           _Pesquisa_Fornecedor.Exibir(100, 0, Nothing, True)
                           Elemento.Width = _Pesquisa_Fornecedor.Largura_Minima
                           If TypeOf Janela Is JaltaRioJanela_Host Then
                               Janela.Height = _Pesquisa_Fornecedor.Altura_Minima
                           End If
                       End Sub, False)
    End Sub

    Private Sub Alterou_Template_Fornecedor(ByVal send As Object, ByVal Nome_Template As String)
        _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_CliFor"
    End Sub

    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As Cli_For) _
        Handles _Pesquisa_Fornecedor.Terminou_Pesquisa
        Dim Duracao_Animacao As Decimal = 100
        Dim Elemento As FrameworkElement = Me
        Animar_Altura(Elemento, CInt(Elemento.ActualHeight), CInt(Tela_Raiz.MinHeight), Nothing, CInt(Duracao_Animacao), 0,
                      Sub()
                          Elemento.Height = Tela_Raiz.MinHeight
                      End Sub, True)
        Animar_Largura(Elemento, CInt(Elemento.ActualWidth), CInt(Tela_Raiz.MinWidth), Nothing, CInt(Duracao_Animacao), 0,
                       Sub()
                           Elemento.Width = Tela_Raiz.MinWidth
                       End Sub, True)
        If Cancelado = False Then
            If Entidade_Selecionada Is Nothing Then Exit Sub
            Controlador.Detalhe_Fornecedor.Desabilita_Buscas = True
            ' As for the customer, Ordem, Codigo and Nome fill the supplier detail's save value,
            ' key and displayed text.
            Controlador.Detalhe_Fornecedor.Valor_Salvar = Entidade_Selecionada.Ordem
            Controlador.Detalhe_Fornecedor.Valor_Chave = Entidade_Selecionada.Codigo
            Controlador.Detalhe_Fornecedor.Valor_Detalhe = Entidade_Selecionada.Nome
            Controlador.Detalhe_Fornecedor.Desabilita_Buscas = False
        End If
    End Sub
#End Region
#End Region

#Region "Relatorio"
    Private Sub btnImprimir_Click() Handles btnImprimir.Click
        ' Disabled at once. It is re-enabled on the license check's early exit, inside each
        ' catch's hide callback, or in Controlador_Pesquisa_Concluida.
        Me.btnImprimir.IsEnabled = False
        ' Focus goes back to the print button unless a catch below points it at the field in
        ' error, where the dialog then returns focus.
        Dim Ctrl_Foco As Object = Me.btnImprimir
        ' Without Corporate enabled, the dialog appears before the wait overlay is shown, so this
        ' exit has no overlay to hide.
        If Not Ambiente.Seguranca.Habilita_Corporate Then
            Dim Alerta As New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", "Este relatório é exclusivo das versões Corporate / Corporate Plus.",
                                      Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Text_Filial, False, "", True, False)
            Me.btnImprimir.IsEnabled = True
            Exit Sub
        End If
        Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
        Try
            Dim Texto_Log As String = "Imprimiu relatório"
            ' The screen logged is Cheques in custody mode and Faturas otherwise. The log is
            ' written before the search, so a print attempt is recorded even if validation then
            ' fails.
            Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.Financeiro,
                         If(_Somente_Custodia_De_Cheques, S9_Classe_Dados.Util.Log.[Enum].Telas.Cheques, S9_Classe_Dados.Util.Log.[Enum].Telas.Faturas),
                         S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.Imprimiu, Texto_Log)
            Me.Controlador.Pesquisar_Parcelas_Cheques()
        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' Only these three field names are mapped to controls; any other name shows the dialog
            ' with focus on the print button.
            Select Case ex.Nome_Campo
                Case "Data Inicial"
                    Ctrl_Foco = Data_De
                    Data_De.Mensagem_Erro = ex.Message
                Case "Data Final"
                    Ctrl_Foco = Data_Ate
                    Data_Ate.Mensagem_Erro = ex.Message
                Case "Filial"
                    Ctrl_Foco = Text_Filial
                    Text_Filial.Mensagem_Erro = ex.Message
            End Select
            ' The dialog opens and the button is re-enabled only in the overlay's hide callback,
            ' after the overlay has gone.
            Ocultar_Tela(Tela_Espera, 300, 0, True,
                         Sub()
                             Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "",
                                            Tamanhos_Dialogo_Modal.Medio, Nothing, Ctrl_Foco, Nothing, "", TextAlignment.Center, False, True, False)
                             Me.btnImprimir.IsEnabled = True
                         End Sub, False, Nothing)
        Catch ex As Excecoes.Validacao.Campo_Incorreto
            Select Case ex.Nome_Campo
                ' The controller reports a branch access problem under this name; it marks the
                ' branch field and moves focus there.
                Case "Filial Acesso"
                    Ctrl_Foco = Text_Filial
                    Text_Filial.Mensagem_Erro = ex.Message
            End Select
            Ocultar_Tela(Tela_Espera, 300, 0, True,
                         Sub()
                             Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "",
                                            Tamanhos_Dialogo_Modal.Medio, Nothing, Ctrl_Foco, Nothing, "", TextAlignment.Center, False, True, False)
                             Me.btnImprimir.IsEnabled = True
                         End Sub, False, Nothing)
        Catch Ex As Exception
            ' Any other exception shows only its message, with focus left on the print button.
            Ocultar_Tela(Tela_Espera, 300, 0, True,
                         Sub()
                             Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Ex.Message, Nothing, Nothing, False, "",
                                            Tamanhos_Dialogo_Modal.Medio, Nothing, Ctrl_Foco, Nothing, "", TextAlignment.Center, False, True, False)
                             Me.btnImprimir.IsEnabled = True
                         End Sub, False, Nothing)
        End Try

    End Sub

    Private Sub Controlador_Pesquisa_Concluida(ByVal sender As Object, ByVal e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs) _
        Handles Controlador.Pesquisa_Concluida
        ' Marking the event handled stops other handling of the result.
        e.Handled = True
        ' A failed search shows the error and re-enables the button. A successful one sets the
        ' report's return focus to the print button, then opens the report.
        If Not e.Exception Is Nothing Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message, Nothing, Nothing, False, "",
                           Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing,
                           Sub() MoveFocus(New System.Windows.Input.TraversalRequest(FocusNavigationDirection.Next)),
                           "", TextAlignment.Center, False, True, False)
            Me.btnImprimir.IsEnabled = True
        Else
            Relatorio.Retorno_Foco = Me.btnImprimir
            Controlador.Abrir_Relatorio()
            Me.btnImprimir.IsEnabled = True
        End If
        ' The overlay is hidden on both paths, and focus then moves to the next control.
        Ocultar_Tela(Tela_Espera, 300, 0, True, Sub() MoveFocus(New System.Windows.Input.TraversalRequest(FocusNavigationDirection.Next)), False, Nothing)
    End Sub

    Private Sub cbo_Data_SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs) Handles cbo_Data.SelectionChanged
        ' Any change of the date combo resets the order combo to its second item (index 1, counted
        ' from zero), whatever order was chosen before.
        Me.cbo_Ordem.SelectedIndex = 1
    End Sub

#End Region

End Class
