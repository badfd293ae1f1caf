' Code-behind for a WPF screen that collects filters for a product movement report (branch,
' product, size, color, dates, customer, operation, edition) and prints it. Most lookups go
' through the controller's detail objects and their Selecionar method. Product and customer
' lookups instead build a Tela_Busca_Simples, grow the screen to the search's minimum size, and
' open the search when the width animation ends; the matching Terminou_Pesquisa handler shrinks
' the screen back and copies the chosen record into the controller. Printing runs the controller's
' query and maps validation exceptions to the field that caused them. The controller's
' Pesquisa_Concluida event then shows the wait screen and opens the report.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media.Animation

Imports JaltaRioControls
Imports JaltaRio_Classe_Dados
Imports S9_Funcoes
Imports S9_Funcoes.Modulo_Animacoes
Imports JaltaRio_Funcoes

Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Excecao
Imports S9_Utilitarios_Dados
Imports S9_Funcoes.Animacoes

Imports GrapeCity.ActiveReports
Imports System.Printing

Public Class Tela_Rel_Movimentacao_Produto
    Inherits JaltaRioTela_Acoplavel

    ''' <summary>
    ''' InitializeComponent runs first, then the XAML bindings resolve against Controlador. The
    ''' field initializer has already created Controlador by the time this body runs.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        Me.DataContext = Controlador
    End Sub


#Region " Variaveis "
    ''' <summary>
    ''' Declared WithEvents so Controlador_Pesquisa_Concluida is attached. Its Detalhe_* objects
    ''' hold the filter values that the lookups below fill and that the report query reads.
    ''' </summary>
    Public WithEvents Controlador As New Classe_Movimentacao_Produtos_Relatorio
    Dim _Buscando_Codigo As Boolean

    ''' <summary>
    ''' These are WithEvents because each lookup click replaces the instance, and VB then moves the
    ''' Terminou_Pesquisa handler to the new object.
    ''' </summary>
    Dim WithEvents _Pesquisa_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)
    Dim WithEvents _Pesquisa_Prod_Serv As Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)

    ''' <summary>
    ''' Shown before the report opens, and hidden again when printing fails with an unexpected
    ''' exception.
    ''' </summary>
    Dim Tela_Espera As New Espera_Circular

#End Region

#Region " Teclas "

    ''' <summary>
    ''' Every key is marked handled first and released again unless it is used here. Escape closes
    ''' the screen, and Ctrl+P prints. A plain P is released so other handlers still receive it.
    ''' </summary>
    Private Sub Tela_Relatorio_Movimentacao_Produto_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        e.Handled = True
        ' The modifiers are masked with Control, so Ctrl+Shift+P also counts as Ctrl+P.
        Dim control As Boolean = ((Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control)

        Select Case e.Key
            Case Key.Escape
                Botoes_Controle_Tela.Fechar()

            Case Key.P
                If control Then
                    ' Checking IsEnabled keeps the shortcut from printing while the button is
                    ' disabled.
                    If btnImprimir.IsEnabled Then
                        btnImprimir_Click()
                    End If
                Else
                    e.Handled = False
                End If

            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub Tela_Relatorio_Movimentacao_Produto_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Loaded can fire again when the element is re-attached. This per-instance static flag
        ' makes sure focus moves to Text_Filial only on the first load.
        Static Carregado As Boolean
        If Carregado Then Return

        Carregado = True
        Text_Filial.Focus()
    End Sub

#End Region

#Region " Cabeçalho "

    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        ' Marking the tunneling double-click as handled stops it from reaching the header's child
        ' elements and the bubbling MouseDoubleClick.
        e.Handled = True
    End Sub

#End Region

#Region " Detalhes "

    Private Sub Text_Filial_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Filial.Clicou_Lupa
        ' The branch's current text is passed as the starting search text. Text_Produto is the
        ' control that follows in the form's field order.
        Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Text_Produto, Nothing, Text_Filial.Text, , , , , , , , Text_Filial)
    End Sub

    Private Sub Text_Produto_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Produto.Clicou_Lupa
        ' A new search screen is built on every click. It offers three layout templates (simple,
        ' medium, complete), a product filter view and an extra text filter.
        _Pesquisa_Prod_Serv = New Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Prod_Serv_Busca, Classe_ProdServ, Tela_ProdServ)("Produtos - Busca", _
                                                                              New String() {"Busca_Simples_ProdServ", "Busca_Media_ProdServ", "Busca_Completa_ProdServ"}, _
                                                                              "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", , New Tela_ProdServ_Busca_Filtro, , , , , New UC_ProdServ_Filtro_Texto_Adicional, , , , , , , , New Classe_ProdServ(False, False))

        ' The filter allows edition, grid, lot, normal and serial products and turns off services.
        ' Only products can therefore be chosen.
        With _Pesquisa_Prod_Serv.Controlador.Controlador_Filtro
            .Tipo_Edicao = True
            .Tipo_Grade = True
            .Tipo_Lote = True
            .Tipo_Normal = True
            .Tipo_Serie = True
            .Tipo_Servico = False
            .Permitir_Servico = False
        End With

        ' The window and element are captured in locals so the animation callbacks use the same
        ' references after the animations finish.
        Dim Janela As Window = Me.Janela_Responsavel
        Dim Tela As FrameworkElement = Me

        ' The height animates first, to the search's minimum height. Its completion callback fixes
        ' Height as a local value at that target.
        Animar_Altura(Tela, CInt(Tela.ActualHeight), CInt(_Pesquisa_Prod_Serv.Altura_Minima), Nothing, 100, 0,
                      Sub()
                          Tela.Height = _Pesquisa_Prod_Serv.Altura_Minima
                          ' The hosting window is resized only when it is a JaltaRioJanela_Host.
                          ' Otherwise only this screen element changes size.
                          If TypeOf Janela Is JaltaRioJanela_Host Then
                              Janela.Width = _Pesquisa_Prod_Serv.Largura_Minima
                          End If
                      End Sub, False)

        ' The width animation's completion callback opens the search. Opacity is set to 0 before
        ' Abrir_Selecao and Exibir, so the search fades in instead of appearing at full opacity.
        ' Text_Produto.Text is the starting search.
        Animar_Largura(Tela, CInt(Tela.ActualWidth), CInt(_Pesquisa_Prod_Serv.Largura_Minima), Nothing, 100, 0,
                       Sub()
                           _Pesquisa_Prod_Serv.Opacity = 0
                           _Pesquisa_Prod_Serv.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Text_Tamanho, Text_Produto.Text, New Thickness(30, 25, 30, 25), Text_Produto, False, Botoes_Controle_Tela.Mostrar_Chanfro, True, True, True)
                           _Pesquisa_Prod_Serv.Exibir(100, 0, Nothing, True)
                           Tela.Width = _Pesquisa_Prod_Serv.Largura_Minima
                           If TypeOf Janela Is JaltaRioJanela_Host Then
                               Janela.Height = _Pesquisa_Prod_Serv.Altura_Minima
                           End If
                       End Sub, False)

    End Sub

    ''' <summary>
    ''' The screen is always animated back to Tela_Raiz's minimum size, even on cancel, before the
    ''' result is examined.
    ''' </summary>
    Private Sub _Pesquisa_Prod_Serv_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Prod_Serv_Busca) Handles _Pesquisa_Prod_Serv.Terminou_Pesquisa
        ' The Decimal is converted with CInt for both animations, so the duration used is 100.
        Dim Tempo As Decimal = 100
        Dim Tela As FrameworkElement = Me

        Animar_Altura(Tela, CInt(Tela.ActualHeight), CInt(Tela_Raiz.MinHeight), Nothing, CInt(Tempo), 0,
                      Sub()
                          Tela.Height = Tela_Raiz.MinHeight
                      End Sub, True)

        Animar_Largura(Tela, CInt(Tela.ActualWidth), CInt(Tela_Raiz.MinWidth), Nothing, CInt(Tempo), 0,
                       Sub()
                           Tela.Width = Tela_Raiz.MinWidth
                       End Sub, True)

        If Not Cancelado Then
            If Entidade_Selecionada Is Nothing Then Exit Sub

            ' Desabilita_Buscas is on while order, code and name are assigned together and off
            ' afterwards. For example, picking a product with Ordem 15 sets Valor_Salvar to 15,
            ' and the edition lookup then accepts input.
            Controlador.Detalhe_Produto.Desabilita_Buscas = True
            Controlador.Detalhe_Produto.Valor_Salvar = Entidade_Selecionada.Ordem
            Controlador.Detalhe_Produto.Valor_Chave = Entidade_Selecionada.Codigo
            Controlador.Detalhe_Produto.Valor_Detalhe = Entidade_Selecionada.Nome
            Controlador.Detalhe_Produto.Desabilita_Buscas = False
        End If
    End Sub


    Private Sub Text_Tamanho_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Tamanho.Clicou_Lupa
        ' Same Selecionar pattern as the branch lookup. The current size text is the starting
        ' search and Text_Cor comes next.
        Controlador.Detalhe_Tamanho.Selecionar(Tela_Raiz, Tela_Em_Si, "Tamanhos - Busca", Text_Cor, Nothing, Text_Tamanho.Text, , , {"Nome", "Codigo"}, , {"Nome", "Codigo"}, , , Text_Tamanho)
    End Sub

    Private Sub Text_Cor_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Cor.Clicou_Lupa
        ' The current color text is the starting search, and focus continues at the start date
        ' picker.
        Controlador.Detalhe_Cor.Selecionar(Tela_Raiz, Tela_Em_Si, "Cores - Busca", Dtp_Inicio, Nothing, Text_Cor.Text, , , {"Nome", "Codigo"}, , {"Nome", "Codigo"}, , , Text_Cor)
    End Sub

#End Region

#Region " Cliente "

    Private Sub Text_Cliente_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Cliente.Clicou_Lupa
        ' The save and clear buttons of the customer filter view are collapsed, so the view only
        ' filters.
        Dim Campos_Busca As New CustomerSupplierSearchFilterView
        Campos_Busca.B_Gravar.Visibility = Windows.Visibility.Collapsed
        Campos_Busca.B_Limpar.Visibility = Windows.Visibility.Collapsed

        _Pesquisa_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Clientes - Busca", _
                                                                             New String() {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, _
                                                                             "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", , Campos_Busca, , , , , , , , , , , , , New Classe_Cli_For(False, False))

        ' Photos are searched only in the complete layout. This handler keeps the flag in step
        ' when the user switches template, and the next line sets the starting value. For example,
        ' starting in Busca_Simples_CliFor gives False, and switching to Busca_Completa_CliFor
        ' turns it True.
        AddHandler _Pesquisa_Cliente.Alterou_Template, Sub(Send, Nome_Template) _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")
        _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = (_Pesquisa_Cliente.Layout_Inicial = "Busca_Completa_CliFor")

        ' These fixed sizes drive the grow animations below.
        _Pesquisa_Cliente.Altura_Minima = 510
        _Pesquisa_Cliente.Largura_Minima = 900

        With _Pesquisa_Cliente.Controlador.Controlador_Filtro
            .Limpar_Propriedades()
            .Tipo_Cliente = True
            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = False
            .Tipo_Funcionario = False
            .Todos_Ativo_Inativo = False
            .Ativo = True
            .Registros_Pagina = 3
        End With

        Dim Janela As Window = Me.Janela_Responsavel
        Dim Tela As FrameworkElement = Me

        Animar_Altura(Tela, CInt(Tela.ActualHeight), CInt(_Pesquisa_Cliente.Altura_Minima), Nothing, 100, 0,
                      Sub()
                          Tela.Height = _Pesquisa_Cliente.Altura_Minima
                          If TypeOf Janela Is JaltaRioJanela_Host Then
                              Janela.Width = _Pesquisa_Cliente.Largura_Minima
                          End If
                      End Sub, False)

        Animar_Largura(Tela, CInt(Tela.ActualWidth), CInt(_Pesquisa_Cliente.Largura_Minima), Nothing, 100, 0,
                       Sub()
                           _Pesquisa_Cliente.Opacity = 0
                           ' Operacao is passed where the product lookup passes Text_Tamanho. The
                           ' fixed True replaces the product lookup's
                           ' Botoes_Controle_Tela.Mostrar_Chanfro.
                           _Pesquisa_Cliente.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Operacao, Text_Cliente.Text, New Thickness(30, 25, 30, 25), Text_Cliente, False, True, True, True, True)
                           _Pesquisa_Cliente.Exibir(100, 0, Nothing, True)
                           Tela.Width = _Pesquisa_Cliente.Largura_Minima
                           If TypeOf Janela Is JaltaRioJanela_Host Then
                               Janela.Height = _Pesquisa_Cliente.Altura_Minima
                           End If
                       End Sub, False)
    End Sub

    Private Sub _Pesquisa_Cliente_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Cliente.Terminou_Pesquisa
        Dim Tela As FrameworkElement = Me

        Animar_Altura(Tela, CInt(Tela.ActualHeight), CInt(Tela_Raiz.MinHeight), Nothing, 100, 0,
                      Sub()
                          Tela.Height = Tela_Raiz.MinHeight
                      End Sub, True)

        Animar_Largura(Tela, CInt(Tela.ActualWidth), CInt(Tela_Raiz.MinWidth), Nothing, 100, 0,
                       Sub()
                           Tela.Width = Tela_Raiz.MinWidth
                       End Sub, True)

        ' The size is restored before these checks, so a cancelled or empty search still returns
        ' the screen to its minimum size.
        If Entidade_Selecionada Is Nothing Then Exit Sub
        If Cancelado Then Exit Sub

        ' Only the order is copied here, while the product handler also sets key and detail.
        Controlador.Detalhe_Cliente.Valor_Salvar = Entidade_Selecionada.Ordem

    End Sub


#End Region

#Region " Botoes "

    Private Sub btnImprimir_Click() Handles btnImprimir.Click

        ' Stays Nothing when the exception names a field not mapped below, so the dialog then
        ' points at no control.
        Dim Controle As Object = Nothing
        Try
            ' The log entry is written only when the query raised no exception. It names the
            ' report type through Ex_Enumeradores.Ler_Nome.
            Controlador.Pesquisar_Movimentacos()
            Dim Descricao_Log = "Imprimiu relatório - " & Ex_Enumeradores.Ler_Nome(Controlador.Tipo_Relatorio)

            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Movimento, S9_Classe_Dados.Util.Log.Enum.Telas.Tela_Relatorio_Movimentacao_Produto, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Não_Critico, Descricao_Log)

        Catch Ex_Campo_Vazio As Excecoes.Validacao.Campo_Obrigatorio_Branco
            With Ex_Campo_Vazio
                ' The field name in the exception selects the control that shows the message and
                ' receives focus from the dialog. For example, "Data Final" marks Dtp_Fim, and
                ' "Lote_Serie" marks the report type combo cbo_Tipo_Rel.
                Select Case .Nome_Campo
                    Case "Filial"
                        Controle = Text_Filial
                        Text_Filial.Mensagem_Erro = Ex_Campo_Vazio.Message

                    Case "Produto"
                        Controle = Text_Produto
                        Text_Produto.Mensagem_Erro = Ex_Campo_Vazio.Message

                    Case "Data Inicial"
                        Controle = Dtp_Inicio
                        Dtp_Inicio.Mensagem_Erro = Ex_Campo_Vazio.Message

                    Case "Data Final"
                        Controle = Dtp_Fim
                        Dtp_Fim.Mensagem_Erro = Ex_Campo_Vazio.Message

                    Case "Lote_Serie"
                        Controle = cbo_Tipo_Rel
                        cbo_Tipo_Rel.Mensagem_Erro = Ex_Campo_Vazio.Message

                End Select

                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Ex_Campo_Vazio.Message, , , , , 1, , Controle)
            End With

        Catch Ex_Campo_Incorreto As Excecoes.Validacao.Campo_Incorreto
            With Ex_Campo_Incorreto
                ' Only "Filial Acesso" maps to a control. Any other name shows the dialog with
                ' Controle still Nothing.
                Select Case .Nome_Campo
                    Case "Filial Acesso"
                        Controle = Text_Filial
                        Text_Filial.Mensagem_Erro = Ex_Campo_Incorreto.Message
                End Select

                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Ex_Campo_Incorreto.Message, , , , , 1, , Controle)
            End With

        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, , , , , 1)
            ' The wait screen is hidden here in case it is showing when the failure happens.
            Ocultar_Tela(Tela_Espera, 300, 0)
        End Try

    End Sub

    Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida
        e.Handled = True

        If e.Exception IsNot Nothing Then
            ' After the dialog closes, focus moves to the next element.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message, , , , , 1, , , Sub() Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)))
            Exit Sub
        End If

        ' The wait screen is shown first. Its completion callback hops through Task.Run, which
        ' immediately queues work back on the UI dispatcher. Abrir_Relatorio therefore runs as a
        ' later dispatcher item, not inside the callback. Retorno_Foco is set so focus returns to
        ' the print button afterwards.
        Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, False, 300, 0,, Async Sub()
                                                                         Await Task.Run(Sub()
                                                                                            Me.Dispatcher.BeginInvoke(Sub()
                                                                                                                          Relatorio.Retorno_Foco = btnImprimir
                                                                                                                          Controlador.Abrir_Relatorio()
                                                                                                                      End Sub)
                                                                                        End Sub)
                                                                     End Sub)
    End Sub

#End Region


#Region " Informações "

    Private Sub Dtp_Fim_Data_Selecionada_Changed(sender As Object, e As RoutedEventArgs) Handles Dtp_Fim.Data_Selecionada_Changed
        ' Picking a new end date clears both the error and the warning on the start date, but only
        ' when the start date has an error message.
        If Not String.IsNullOrEmpty(Dtp_Inicio.Mensagem_Erro) Then
            Dtp_Inicio.Mensagem_Erro = ""
            Dtp_Inicio.Mensagem_Atencao = ""
        End If
    End Sub

    Private Sub Operacao_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Operacao.Clicou_Lupa
        ' The description text is the starting search, and focus continues at
        ' Chk_Trocar_Ref_Interna.
        Controlador.Detalhe_Operacao.Selecionar(Tela_Raiz, Tela_Em_Si, "Operações - Busca", Chk_Trocar_Ref_Interna, Nothing, Text_Descricao.Text, , , , , , , , Operacao, , , , , , True)
    End Sub

#End Region


    Private Sub Text_Edicao_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Edicao.Clicou_Lupa
        ' An edition depends on a product. A Valor_Salvar of Nothing or 0 means no product was
        ' chosen, so the user is sent to Text_Produto.
        If Controlador.Detalhe_Produto.Valor_Salvar Is Nothing OrElse Controlador.Detalhe_Produto.Valor_Salvar = 0 Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Preencha o 'Produto' primeiro.", , , , , 1, , Text_Produto)
            Exit Sub
        End If

        ' The product order is copied into a local Integer so the filter lambda compares against a
        ' fixed number. For example, Ordem 15 lists only editions whose Ordem_Prod_Serv is 15.
        Dim OrdemProdutoServico As Integer = CInt(Controlador.Detalhe_Produto.Valor_Salvar)
        Controlador.Detalhe_Edicao.Selecionar(Tela_Raiz, Tela_Em_Si, "Edições - Busca", Dtp_Inicio, Nothing, Text_Descricao.Text, , Function(A) A.Ordem_Prod_Serv = OrdemProdutoServico, , , , , , Text_Edicao, , , , , , True)
    End Sub

    Private Sub Text_Edicao_PreviewTextInput(sender As Object, e As System.Windows.Input.TextCompositionEventArgs) Handles Text_Edicao.PreviewTextInput
        ' Typing in the edition field without a product discards the character and shows the same
        ' message as the lookup.
        If Controlador.Detalhe_Produto.Valor_Salvar Is Nothing OrElse Controlador.Detalhe_Produto.Valor_Salvar = 0 Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Preencha o 'Produto' primeiro.", , , , , 1, , Text_Produto)
            e.Handled = True
        End If
    End Sub
End Class
