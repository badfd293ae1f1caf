' A WPF filter screen for the stock follow-up report that sets a
' Classe_Acompanhamento_Estoque_Relatorio controller as its DataContext, so the XAML fields bind
' to it and the chosen filter values end up in its Detalhe_* members. Most filters open a search
' through their detail object's Selecionar. Each handler passes the control that follows it,
' forming the chain Fornecedor → Produtos → Fabricante → Classe → Subclasse → Grupo → Família →
' Pesquisa 1–3 → print button. Supplier and product searches embed a search view instead: the
' screen animates up to the view's minimum size, shows it, then shrinks back to Tela_Raiz's
' minimum size and copies the selection into the controller. Ctrl+P prints and Escape closes the
' screen.
Imports System.Drawing.Printing
Imports System.Windows
Imports System.Windows.Input
Imports GrapeCity.ActiveReports.Export.Xls
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Relatorios
Imports S9_Sync_Classes
Imports S9_Utilitarios_Dados

Public Class Tela_Rel_Acompanhamento_Estoque
    ''' <summary>
    ''' Atributo para acessar o controlador
    ''' </summary>
    Public WithEvents Controlador As New Classe_Acompanhamento_Estoque_Relatorio

    ''' <summary>
    ''' WithEvents so the Terminou_Pesquisa handler below follows the field; a new instance is
    ''' assigned on every lupa click, and the handler moves to the new one.
    ''' </summary>
    Private WithEvents _Pesquisa_Fornecedor As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)
    Private WithEvents _Pesquisa_Prod_Serv As Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)

    Public Sub New()
        InitializeComponent()
        Me.DataContext = Controlador
    End Sub

    ''' <summary>
    ''' Handled is set to True up front and reset to False for keys not consumed, so ordinary typing
    ''' keeps routing to the focused control.
    ''' </summary>
    Private Sub Tela_Rel_Acompanhamento_Estoque_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        e.Handled = True
        ' The modifier state is read from the keyboard device, not from the event, and is tested
        ' with a bit mask so Ctrl+Shift+P also counts as Ctrl+P.
        Dim Apertou_Control As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control
        Select Case e.Key
            Case Key.P
                If Apertou_Control Then
                    ' When the print button is disabled, Ctrl+P is still marked handled and does
                    ' nothing.
                    If btnImprimir.IsEnabled Then Call btnImprimir_Click()
                Else
                    e.Handled = False
                End If

            Case Key.Escape
                ' Escape closes the screen only while printing is enabled; otherwise the key is
                ' swallowed without effect.
                If btnImprimir.IsEnabled Then Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False
        End Select
    End Sub

    ''' <summary>
    ''' Parameterless overload used both by the button's Click and by the Ctrl+P shortcut; it asks
    ''' for confirmation, and answering No ends the call before anything else runs.
    ''' </summary>
    Private Async Sub btnImprimir_Click() Handles btnImprimir.Click
        If MessageBox.Show("Deseja realmente imprimir o relatório?", "Atenção", MessageBoxButton.YesNo, MessageBoxImage.Information) = Windows.MessageBoxResult.No Then Exit Sub

        ' Moving focus off the filter fields first lets text boxes whose bindings update on
        ' LostFocus push their values into Controlador before printing starts.
        btnImprimir.Focus()
        ' Delegates to the (sender, e) overload of the same name with Nothing as the event args,
        ' so that overload must not depend on e.
        btnImprimir_Click(btnImprimir, Nothing)
    End Sub


#Region "Fabricante"
    ''' <summary>
    ''' Tratamento de pesquisa do Fabricante ao clicar na lupinha
    ''' </summary>
    Private Sub Text_Fabricante_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Fabricante.Clicou_Lupa
        ' The fourth argument is the control that follows in the filter chain; for Fabricante that
        ' is Text_Classe, and the box itself is passed last.
        Controlador.Detalhe_Fabricante.Selecionar(Tela_Raiz, Tela_Em_Si, "Fabricantes - Busca", Text_Classe, Nothing, Text_Fabricante.Text, , , , , , , , Text_Fabricante)
    End Sub
#End Region

#Region "Classes"
    ''' <summary>
    ''' Tratamento de pesquisa da classe ao clicar na lupinha
    ''' </summary>
    Private Sub Text_Classe_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Classe.Clicou_Lupa
        Controlador.Detalhe_Classe.Selecionar(Tela_Raiz, Tela_Em_Si, "Classes - Busca", Text_Subclasse, Nothing, Text_Classe.Text, , , , , , , , Text_Classe)
    End Sub
#End Region

#Region "Subclasse"
    ''' <summary>
    ''' Tratamento de pesquisa da subclasse ao clicar na lupinha
    ''' </summary>
    Private Sub Text_Subclasse_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Subclasse.Clicou_Lupa
        Controlador.Detalhe_SubClasse.Selecionar(Tela_Raiz, Tela_Em_Si, "Subclasses - Busca", Text_Grupo, Nothing, Text_Subclasse.Text, , , , , , , , Text_Subclasse)
    End Sub
#End Region

#Region "Grupo"
    ''' <summary>
    ''' Tratamento de pesquisa do Grupo ao clicar na lupinha
    ''' </summary>
    Private Sub Text_Grupo_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Grupo.Clicou_Lupa
        Controlador.Detalhe_Grupo.Selecionar(Tela_Raiz, Tela_Em_Si, "Grupos - Busca", Text_Familia, Nothing, Text_Grupo.Text, , , , , , , , Text_Grupo)
    End Sub
#End Region

#Region "Familia"
    ''' <summary>
    ''' Tratamento de pesquisa da familia ao clicar na lupinha
    ''' </summary>
    Private Sub Text_Familia_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Familia.Clicou_Lupa
        Controlador.Detalhe_Familia.Selecionar(Tela_Raiz, Tela_Em_Si, "Famílias - Busca", Text_Pesquisa1, Nothing, Text_Familia.Text, , , , , , , , Text_Familia)
    End Sub
#End Region

#Region "Pesquisa 1"
    ''' <summary>
    ''' Tratamento de pesquisa da pesquisa 1 ao clicar na lupinha
    ''' </summary>
    Private Sub Text_Pesquisa1_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Pesquisa1.Clicou_Lupa
        ' The window title comes from Controlador.Pesquisa1, so the caption follows whatever label
        ' the controller holds for this free search field; Pesquisa 2 and 3 do the same.
        Controlador.Detalhe_Pesquisa1.Selecionar(Tela_Raiz, Tela_Em_Si, Controlador.Pesquisa1 & " - Busca", Text_Pesquisa2, Nothing, Text_Pesquisa1.Text, , , , , , , , Text_Pesquisa1)
    End Sub
#End Region

#Region "Pesquisa 2"
    ''' <summary>
    ''' Tratamento de pesquisa da pesquisa 2 ao clicar na lupinha
    ''' </summary>
    Private Sub Text_Pesquisa2_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Pesquisa2.Clicou_Lupa
        Controlador.Detalhe_Pesquisa2.Selecionar(Tela_Raiz, Tela_Em_Si, Controlador.Pesquisa2 & " - Busca", Text_Pesquisa3, Nothing, Text_Pesquisa2.Text, , , , , , , , Text_Pesquisa2)
    End Sub
#End Region

#Region "Pesquisa 3"
    ''' <summary>
    ''' Tratamento de pesquisa da pesquisa 3 ao clicar na lupinha
    ''' </summary>
    Private Sub Text_Pesquisa3_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Pesquisa3.Clicou_Lupa
        ' Last link of the chain, so the print button is passed where the other handlers pass the
        ' next text box.
        Controlador.Detalhe_Pesquisa3.Selecionar(Tela_Raiz, Tela_Em_Si, Controlador.Pesquisa3 & " - Busca", btnImprimir, Nothing, Text_Pesquisa3.Text, , , , , , , , Text_Pesquisa3)
    End Sub
#End Region

#Region "Filiais"
    ''' <summary>
    ''' Tratamento de pesquisa das filiais ao clicar na lupinha
    ''' </summary>
    Private Sub Text_Filiais_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Filiais.Clicou_Lupa
        ' Filiais passes itself as the following control instead of another field.
        Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Text_Filiais, Nothing, Text_Filiais.Text, , , , , , , , Text_Filiais)
    End Sub
#End Region

#Region "Fornecedor"
    Private Sub Text_Fornecedor_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Fornecedor.Clicou_Lupa
        ' A fresh search view is built on every click, with three layout templates (simple,
        ' medium, complete) and a Classe_Cli_For controller that carries this report's title.
        _Pesquisa_Fornecedor = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Fornecedores - Busca", New String() {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New CustomerSupplierSearchFilterView, , , False, False, , , "Últimos Acessados", Versao_Shop:=Ambiente.Versao_Shop.Movimento, Controlador:=New Classe_Cli_For(False, True, "Relatório de Acampanhamento de Estoque"))
        ' Photos are loaded only while the complete template is shown; switching templates toggles
        ' the flag on the current instance.
        AddHandler _Pesquisa_Fornecedor.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                              _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")
                                                          End Sub
        ' Applies the same rule to the starting layout, since Alterou_Template fires only on later
        ' changes.
        _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = (_Pesquisa_Fornecedor.Layout_Inicial = "Busca_Completa_CliFor")

        ' These minimums are the targets of the grow animations below and the final sizes of the
        ' screen and host window.
        _Pesquisa_Fornecedor.MinHeight = 532
        _Pesquisa_Fornecedor.MinWidth = 908

        Dim OwnerWindow As Window = Janela_Responsavel
        Dim Target As FrameworkElement = Me

        ' Height and width animate separately: the height callback fixes Height and, for a host
        ' window, its Width; the width callback opens the search, fixes Width and sets the host
        ' window's Height.
        Modulo_Animacoes.Animar_Altura(Target, Target.ActualHeight, _Pesquisa_Fornecedor.MinHeight, ,
                                       , , Sub()
                                               Target.Height = _Pesquisa_Fornecedor.MinHeight

                                               If TypeOf OwnerWindow Is JaltaRioJanela_Host Then
                                                   OwnerWindow.Width = _Pesquisa_Fornecedor.MinWidth
                                               End If
                                           End Sub)

        Modulo_Animacoes.Animar_Largura(Target, Target.ActualWidth, _Pesquisa_Fornecedor.MinWidth, ,
                                        , , Sub()
                                                ' The view is made transparent before Abrir_Selecao
                                                ' inserts it, then Exibir fades it in, so it doesn't
                                                ' flash at full opacity while the screen is still
                                                ' resizing.
                                                _Pesquisa_Fornecedor.Opacity = 0
                                                _Pesquisa_Fornecedor.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Text_Produtos, Text_Fornecedor.Text, New Thickness(10, 10, 10, 10), Text_Fornecedor, False, True, True, True, True)
                                                JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(_Pesquisa_Fornecedor, 100, 0, Nothing, True)

                                                Target.Width = _Pesquisa_Fornecedor.MinWidth

                                                If TypeOf OwnerWindow Is JaltaRioJanela_Host Then
                                                    OwnerWindow.Height = _Pesquisa_Fornecedor.MinHeight
                                                End If
                                            End Sub)
    End Sub

    ''' <summary>
    ''' The screen shrinks back to Tela_Raiz's minimum size before the result is checked, so
    ''' cancelling also restores the original layout.
    ''' </summary>
    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Fornecedor.Terminou_Pesquisa
        Dim Target As FrameworkElement = Me

        Modulo_Animacoes.Animar_Altura(Target, Target.ActualHeight, Tela_Raiz.MinHeight, ,
                                       100, , Sub()
                                                  Target.Height = Tela_Raiz.MinHeight
                                              End Sub, True)

        Modulo_Animacoes.Animar_Largura(Target, Target.ActualWidth, Tela_Raiz.MinWidth, ,
                                        100, , Sub()
                                                   Target.Width = Tela_Raiz.MinWidth
                                               End Sub, True)

        ' A cancelled search or an empty selection leaves the supplier filter unchanged.
        If Cancelado Or Entidade_Selecionada Is Nothing Then Exit Sub

        ' Desabilita_Buscas is raised around the three writes and lowered after them, so the
        ' values are assigned while the flag is set.
        With Controlador.Detalhe_Fornecedor
            .Desabilita_Buscas = True
            ' The selected Cli_For_Movimento must really be a Cli_For, otherwise DirectCast
            ' throws; Ordem is what gets saved, Codigo is the key and Nome is the displayed
            ' detail.
            .Valor_Salvar = DirectCast(Entidade_Selecionada, Cli_For).Ordem
            .Valor_Chave = DirectCast(Entidade_Selecionada, Cli_For).Codigo
            .Valor_Detalhe = DirectCast(Entidade_Selecionada, Cli_For).Nome
            .Desabilita_Buscas = False
        End With
    End Sub
#End Region

#Region "Produtos"
    Private Sub Text_Produtos_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Produtos.Clicou_Lupa
        ' Same pattern as the supplier search, with a product filter view, an extra text-filter
        ' control and a Classe_ProdServ controller.
        _Pesquisa_Prod_Serv = New Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)("Produtos - Busca", New String() {"Busca_Simples_ProdServ", "Busca_Media_ProdServ", "Busca_Completa_ProdServ"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New Tela_ProdServ_Busca_Filtro, , , False, False, New UC_ProdServ_Filtro_Texto_Adicional, , "Últimos Acessados", Versao_Shop:=Ambiente.Versao_Shop.Movimento, Controlador:=New Classe_ProdServ(False))

        ' Every product kind is enabled in the filter except services, so the search lists only
        ' stock items.
        With _Pesquisa_Prod_Serv.Controlador.Controlador_Filtro
            .Tipo_Edicao = True 'item 31.h
            .Tipo_Grade = True 'item 31.h
            .Tipo_Lote = True 'iten 31.k
            .Tipo_Normal = True 'item 31.a
            .Tipo_Serie = True 'item 31.i
            .Tipo_Servico = False 'item 31.j
        End With

        Dim OwnerWindow As Window = Janela_Responsavel
        Dim Target As FrameworkElement = Me

        ' The product view exposes its own Altura_Minima/Largura_Minima, which are used here
        ' instead of MinHeight/MinWidth.
        Modulo_Animacoes.Animar_Altura(Target, Target.ActualHeight, _Pesquisa_Prod_Serv.Altura_Minima, ,
                                       , , Sub()
                                               Target.Height = _Pesquisa_Prod_Serv.Altura_Minima

                                               If TypeOf OwnerWindow Is JaltaRioJanela_Host Then
                                                   OwnerWindow.Width = _Pesquisa_Prod_Serv.Largura_Minima
                                               End If
                                           End Sub)

        Modulo_Animacoes.Animar_Largura(Target, Target.ActualWidth, _Pesquisa_Prod_Serv.Largura_Minima, ,
                                        , , Sub()
                                                _Pesquisa_Prod_Serv.Opacity = 0
                                                ' Wider margins than the supplier view, and the
                                                ' chamfer option is copied from
                                                ' Botoes_Controle_Tela.
                                                _Pesquisa_Prod_Serv.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Text_Fabricante, Text_Produtos.Text, New Thickness(30, 25, 30, 25), Text_Produtos, False, Botoes_Controle_Tela.Mostrar_Chanfro, True, True, True)
                                                JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(_Pesquisa_Prod_Serv, 100, 0, Nothing, True)

                                                Target.Width = _Pesquisa_Prod_Serv.Largura_Minima

                                                If TypeOf OwnerWindow Is JaltaRioJanela_Host Then
                                                    OwnerWindow.Height = _Pesquisa_Prod_Serv.Altura_Minima
                                                End If
                                            End Sub)
    End Sub

    ''' <summary>
    ''' Mirrors the supplier handler: restore the size at speed 100, then copy the selection only
    ''' when one was made.
    ''' </summary>
    Private Sub _Pesquisa_Prod_Serv_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Prod_Serv_Busca) Handles _Pesquisa_Prod_Serv.Terminou_Pesquisa
        Dim Velocidade_Animacao As Decimal = 100

        Dim Target As FrameworkElement = Me

        Modulo_Animacoes.Animar_Altura(Target, Target.ActualHeight, Tela_Raiz.MinHeight, ,
                                       Velocidade_Animacao, , Sub()
                                                                  Target.Height = Tela_Raiz.MinHeight
                                                              End Sub, True)

        Modulo_Animacoes.Animar_Largura(Target, Target.ActualWidth, Tela_Raiz.MinWidth, ,
                                        Velocidade_Animacao, , Sub()
                                                                   Target.Width = Tela_Raiz.MinWidth
                                                               End Sub, True)

        If Cancelado Then Exit Sub
        If Entidade_Selecionada Is Nothing Then Exit Sub

        With Controlador.Detalhe_Produto
            .Desabilita_Buscas = True
            ' Requires the Prod_Serv_Busca result to be a Prod_Serv instance, otherwise DirectCast
            ' throws.
            .Valor_Salvar = DirectCast(Entidade_Selecionada, Prod_Serv).Ordem
            .Valor_Chave = DirectCast(Entidade_Selecionada, Prod_Serv).Codigo
            .Valor_Detalhe = DirectCast(Entidade_Selecionada, Prod_Serv).Nome
            .Desabilita_Buscas = False
        End With
    End Sub
#End Region

#Region "Loaded"
    ''' <summary>
    ''' Loaded can fire again when the screen is re-attached to the visual tree; the Static flag
    ''' keeps focus from jumping back to Filiais after the first time.
    ''' </summary>
    Private Sub Tela_Rel_Acompanhamento_Estoque_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        '' usei para dar focus no 1° control
        Static _loadedOnce As Boolean = False
        If Not _loadedOnce Then
            _loadedOnce = True
            Text_Filiais.Focus()
        End If
    End Sub
#End Region

#Region "Janela Ajuda"
    '' (Item 1) Mostrar Ajuda
    Private Sub B_Ajuda_Acompanhamento_Estoque_Click(sender As Object, e As RoutedEventArgs) Handles B_Ajuda_Acompanhamento_Estoque.Click
        ' The Static popup reference lives as long as this screen; a new popup is created only
        ' when none exists or the last one is closed, so repeated clicks don't stack copies.
        Static _helpPopup As Ajuda_Acompanhamento_Estoque
        If _helpPopup Is Nothing OrElse _helpPopup.Situacao = JaltaRioPopup_Situacao.Fechada Then
            _helpPopup = New Ajuda_Acompanhamento_Estoque()
            _helpPopup.Mostrar(Me, B_Ajuda_Acompanhamento_Estoque)
        End If
    End Sub
#End Region

#Region "Duplo Clique"
    ''' <summary>
    ''' Marking the preview event handled stops a double-click on the control bar from reaching the
    ''' controls inside it.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        e.Handled = True
    End Sub
#End Region

#Region "Saldo em Estoque"
    ''' <summary>
    ''' A character is rejected when Verifica_Tecla_Integer returns an empty string, so only the
    ''' characters it accepts can be typed into the stock value.
    ''' </summary>
    Private Sub Text_Valor_Estoque_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Text_Valor_Estoque.PreviewTextInput
        If Funcoes.Verifica_Tecla_Integer(e.Text) = "" Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Ticking the "saldo menor" option sends the user straight to the value it compares against.
    ''' </summary>
    Private Sub Chk_Saldo_Menor_Checked() Handles Chk_Saldo_Menor.After_Checked
        Text_Valor_Estoque.Focus()
    End Sub
#End Region

#Region "Datas"
    ''' <summary>
    ''' Changing the end date clears Data_De's error and warning, but only when an error is present;
    ''' a warning on its own stays.
    ''' </summary>
    Private Sub Data_Fim_Data_Selecionada_Changed(sender As Object, e As RoutedEventArgs) Handles Data_Fim.Data_Selecionada_Changed
        '' Essa rotina vai limpar a mensagem de erro das datas 'de' e 'ate'
        If Not String.IsNullOrEmpty(Data_De.Mensagem_Erro) Then
            Data_De.Mensagem_Erro = ""
            Data_De.Mensagem_Atencao = ""
        End If
    End Sub
#End Region

End Class
