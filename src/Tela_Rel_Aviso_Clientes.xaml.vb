' A WPF screen that collects a branch, a supplier and price options, then runs a report through
' Controlador, which is also its DataContext. The branch lookup goes through
' Controlador.Detalhe_Filial. The supplier lookup builds a search panel, grows the screen to fit
' it, and when the search ends shrinks the screen back and stores the chosen record's Ordem in
' Controlador.Detalhe_Fornecedor. Printing shows Tela_Espera, which is hidden again either by the
' Pesquisa_Concluida event or by the error handlers. Ctrl+P and Escape are keyboard shortcuts for
' printing and closing.
Imports JaltaRioControls
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util.Log
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports S9_Ambiente
Imports S9_Excecao
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Recursos.Recursos
Imports System.Windows
Imports System.Windows.Input

Public Class Tela_Rel_Aviso_Clientes
    Inherits JaltaRioTela_Acoplavel
    ''' <summary>
    ''' Declared WithEvents so that Controlador_Pesquisa_Concluida can close the wait overlay once a
    ''' search finishes.
    ''' </summary>
    Private WithEvents Controlador As New Classe_Aviso_Clientes_Relatorio
    ''' <summary>
    ''' The wait overlay shown by btnImprimir_Click and hidden either by
    ''' Controlador_Pesquisa_Concluida or by the catch blocks.
    ''' </summary>
    Dim Tela_Espera As New Espera_Circular
    ''' <summary>
    ''' A new panel is built on each supplier lookup click; because the field is WithEvents, the
    ''' Terminou_Pesquisa handler always follows the instance currently assigned.
    ''' </summary>
    Dim WithEvents _Pesquisa_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)
    ''' <summary>
    ''' Duration passed to every resize animation and to the search panel's Exibir call.
    ''' </summary>
    Dim Tempo As Decimal = 100
    Sub New()
        InitializeComponent()
        ' Set after InitializeComponent so the XAML bindings resolve against the report
        ' controller.
        DataContext = Controlador
    End Sub

#Region " Eventos da Tela "

#Region " Text Box "

    Private Sub Text_Filial_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Filial.Clicou_Lupa
        ' Opens the branch search seeded with whatever is already typed in Text_Filial.
        Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Text_Fornecedor, Nothing, Text_Filial.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing,
                                              New Thickness(10, 10, 10, 10), Text_Filial, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, False, True, True, "")
    End Sub

    Private Sub Text_Fornecedor_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Fornecedor.Clicou_Lupa
        Dim Interface_Fornecedor As New CustomerSupplierSearchFilterView
        ' Save and Clear are hidden, so the filter view is used only to narrow the search.
        Interface_Fornecedor.B_Gravar.Visibility = Visibility.Hidden
        Interface_Fornecedor.B_Limpar.Visibility = Visibility.Hidden
        _Pesquisa_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Fornecedores - Busca", {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", Interface_Fornecedor, Nothing,
        Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Padrao, New Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)

        ' Photo search is on only while the full layout "Busca_Completa_CliFor" is shown, and it
        ' follows every later template change.
        AddHandler _Pesquisa_Cliente.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                           _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")
                                                       End Sub
        ' Applies the same photo rule to the layout the panel opens with.
        _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = (_Pesquisa_Cliente.Layout_Inicial = "Busca_Completa_CliFor")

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

        ' These minimums are also the targets of the grow animations below.
        _Pesquisa_Cliente.MinHeight = 532
        _Pesquisa_Cliente.MinWidth = 908

        ' Captured before the animations start so the completion callbacks work with the same
        ' window and element.
        Dim Janela As Window = Janela_Responsavel
        Dim Elemento As FrameworkElement = Me

        ' The screen grows to the search panel's minimum size. A host window is resized only when
        ' it is a JaltaRioJanela_Host.
        Animar_Altura(Elemento,
                      Elemento.ActualHeight,
                      _Pesquisa_Cliente.MinHeight,
                      Nothing,
                      Tempo, 0,
                      Sub()
                          Elemento.Height = _Pesquisa_Cliente.MinHeight
                          If TypeOf Janela Is JaltaRioJanela_Host Then
                              Janela.Width = _Pesquisa_Cliente.MinWidth
                          End If
                      End Sub, False)

        ' The search panel opens only in this callback, after the width animation ends. It starts
        ' at opacity 0 and Exibir then shows it over Tempo, so it does not appear while the screen
        ' is still resizing.
        Animar_Largura(Elemento,
                       Elemento.ActualWidth,
                       _Pesquisa_Cliente.MinWidth,
                       Nothing,
                       Tempo, 0,
                       Sub()
                           _Pesquisa_Cliente.Opacity = 0
                           _Pesquisa_Cliente.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, cboClientes, Text_Fornecedor.Text, New Thickness(30, 25, 30, 25), Text_Fornecedor, False, True, True, True, True)
                           _Pesquisa_Cliente.Exibir(Tempo, 0, Nothing, True)
                           Elemento.Width = _Pesquisa_Cliente.MinWidth
                           If TypeOf Janela Is JaltaRioJanela_Host Then
                               Janela.Height = _Pesquisa_Cliente.MinHeight
                           End If
                       End Sub, False)

    End Sub

#End Region

#Region " Parte Fixa da Tela - Botões "

    Private Sub btnImprimir_Click() Handles btnImprimir.Click
        ' Clears error marks left by an earlier attempt so that only the current validation result
        ' is shown.
        Limpa_Mensagens_Erro(Me)
        ' Without the Corporate flag the method stops before the wait overlay appears, so there is
        ' no overlay to hide on this path.
        If Not Ambiente.Seguranca.Habilita_Corporate Then
            Dialogo.Exibir(Tela_Raiz,
                           Tela_Em_Si,
                           "Atenção",
                           "Este relatório é exclusivo das versões Corporate / Corporate Plus.",
                           Nothing,
                           Nothing,
                           False,
                           "",
                           Tamanhos_Dialogo_Modal.Medio,
                           Nothing,
                           btnImprimir,
                           Nothing,
                           "",
                           TextAlignment.Center,
                           False,
                           True,
                           False)
            Exit Sub
        End If
        ' The overlay goes up before the search. On success the Pesquisa_Concluida handler removes
        ' it; each catch block removes it itself.
        Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, False, 100, 0, True, Nothing, Nothing, True, Nothing)
        ' Focus target for the error dialog. It stays on the button unless a required-field error
        ' names a field below.
        Dim Objeto_Focar As Object = btnImprimir
        Try
            Controlador.Pesquisar_Aviso()
            Dim LogMsg As String = "Imprimiu relatório"
            ' Logged only when Pesquisar_Aviso returns without throwing.
            Log.Escrever([Enum].Modulo.Vendas_Relatorios, [Enum].Telas.Rel_Aviso_Clientes, [Enum].Acao_INTERMEDIARIO.Impressao, LogMsg)
        Catch ex As Campo_Obrigatorio_Branco
            ' Only "Filial" and "Tabela" mark a field. Any other field name still shows the
            ' dialog, but no field is marked and focus returns to the print button.
            Select Case ex.Nome_Campo
                Case "Filial"
                    Text_Filial.Mensagem_Erro = ex.Message
                    Objeto_Focar = Text_Filial
                Case "Tabela"
                    cboTabela.Mensagem_Erro = ex.Message
                    Objeto_Focar = cboTabela
            End Select
            ' The dialog is passed as the hide callback, so it opens only after the overlay's
            ' 300-unit hide finishes.
            Ocultar_Tela(Tela_Espera, 300, 0, True, Sub() Dialogo.Exibir(Tela_Raiz,
                                                                         Tela_Em_Si,
                                                                         "Atenção",
                                                                         ex.Message,
                                                                         Nothing,
                                                                         Nothing,
                                                                         False,
                                                                         "",
                                                                         Tamanhos_Dialogo_Modal.Medio,
                                                                         Nothing,
                                                                         Objeto_Focar,
                                                                         Nothing,
                                                                         "",
                                                                         TextAlignment.Center,
                                                                         False,
                                                                         True,
                                                                         False), False, Nothing)
        Catch ex As Exception
            ' Any other failure gets an "Erro" dialog and sends focus back to the print button.
            Ocultar_Tela(Tela_Espera, 300, 0, True, Sub() Dialogo.Exibir(Tela_Raiz,
                                                                         Tela_Em_Si,
                                                                         "Erro",
                                                                         ex.Message,
                                                                         Nothing,
                                                                         Nothing,
                                                                         False,
                                                                         "",
                                                                         Tamanhos_Dialogo_Modal.Medio,
                                                                         Nothing,
                                                                         btnImprimir,
                                                                         Nothing,
                                                                         "",
                                                                         TextAlignment.Center,
                                                                         False,
                                                                         True,
                                                                         False), False, Nothing)
        End Try
    End Sub
#End Region

#End Region

    Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida
        ' Marks the event handled and removes the overlay that btnImprimir_Click showed.
        e.Handled = True
        Ocultar_Tela(Tela_Espera)
    End Sub

    Private Sub Imprimir_Preco_Click(sender As Object, e As RoutedEventArgs) Handles Imprimir_Preco.Click
        ' The price table and the related option are shown only while price printing is checked.
        ' Collapsed also frees their layout space.
        If Imprimir_Preco.IsChecked Then
            cboTabela.Visibility = Visibility.Visible
            Desc_Cli.Visibility = Visibility.Visible
        Else
            cboTabela.Visibility = Visibility.Collapsed
            Desc_Cli.Visibility = Visibility.Collapsed
        End If
    End Sub

    Private Sub Tela_Rel_Aviso_Clientes_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Assumed handled. Keys the screen does not use set it back to False so they continue
        ' routing; Ctrl+P is still swallowed when the print button is disabled.
        e.Handled = True
        ' Masks the current modifiers so Ctrl counts as pressed even when Shift or Alt is also
        ' held.
        Dim ctrl As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control
        Select Case e.Key
            Case Key.P          '  Imprimir
                If ctrl Then
                    If btnImprimir.IsEnabled = True Then btnImprimir_Click()
                Else
                    e.Handled = False
                End If
            Case Key.Escape
                ' Escape closes the screen through the same control used by its close button.
                Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub Tela_Rel_Aviso_Clientes_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        ' A Static local in an instance method survives across calls for this screen, so focus
        ' moves to Text_Filial only on the first Loaded event, not on later reloads.
        Static _Controle_De_Estado As Boolean = False
        If _Controle_De_Estado = True Then Exit Sub
        _Controle_De_Estado = True
        Text_Filial.Focus()
    End Sub

    Private Sub _Pesquisa_Cliente_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As S9_Classe_Dados.Cli_For_Movimento) Handles _Pesquisa_Cliente.Terminou_Pesquisa
        Dim Elemento As FrameworkElement = Me
        ' The screen shrinks back to Tela_Raiz's minimum size whether the search was cancelled or
        ' not.
        Animar_Altura(Elemento,
                      Elemento.ActualHeight,
                      Tela_Raiz.MinHeight,
                      Nothing,
                      Tempo, 0,
                      Sub()
                          Elemento.Height = Tela_Raiz.MinHeight
                      End Sub, True)
        Animar_Largura(Elemento,
                       Elemento.ActualWidth,
                       Tela_Raiz.MinWidth,
                       Nothing,
                       Tempo, 0,
                       Sub()
                           Elemento.Width = Tela_Raiz.MinWidth
                       End Sub, True)

        ' A cancelled search or an empty selection leaves the stored supplier unchanged.
        If Cancelado Or Entidade_Selecionada Is Nothing Then Exit Sub
        Controlador.Detalhe_Fornecedor.Valor_Salvar = Entidade_Selecionada.Ordem
    End Sub

#Region " Botões - Cabeçalho LEFT "

    Private Sub B_Ajuda_Aviso_Clientes_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Aviso_Clientes.MouseUp
        ' Kept across clicks, so a new help popup is created only when none exists yet or the
        ' previous one is closed, which avoids stacking duplicates.
        Static Ajuda As Ajuda_Rel_Aviso_Clientes
        If Ajuda Is Nothing OrElse Ajuda.Situacao = JaltaRioPopup_Situacao.Fechado Then
            Ajuda = New Ajuda_Rel_Aviso_Clientes
            Ajuda.Mostrar(Me, B_Ajuda_Aviso_Clientes, Nothing)
        End If
    End Sub

#End Region

    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        ' When the screen is not docked (Acoplado False), double-clicks on the control buttons are
        ' swallowed. When docked, they pass through.
        Dim Squelch As Boolean? = Not Acoplado
        If Squelch Then e.Handled = True Else e.Handled = False
    End Sub
End Class
