' Collects a branch and a customer as filters for a receivables collection report, then opens the
' report through the controller that the constructor sets as the screen's DataContext. The branch
' and customer lookups open search panels over Tela_Raiz. Before a panel appears, the screen is
' animated to the panel's minimum size, and when a search ends it is animated back to Tela_Raiz's
' minimum size. A chosen branch is written into the controller's Detalhe_Filial and a chosen
' customer into Detalhe_Cli_For. Ctrl+P or the print button runs Abrir_Relatorio off the UI
' thread, and any exception it raises is shown in a dialog.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao
Imports GrapeCity.ActiveReports
Imports System.Windows.Controls.Primitives

Partial Public Class Tela_Rel_Contas_Receber_Cobranca
    ''' <summary>
    ''' Holds the values the report is built from, so every lookup result below is stored here and
    ''' not on the controls; it is also the DataContext, so bindings read from this same instance.
    ''' </summary>
    Public WithEvents _Controlador As Classe_Cobranca_Relatorio = New Classe_Cobranca_Relatorio()

    ''' <summary>
    ''' Raises Fechou_Janela and Selecionou_Entidade, which the branch handlers below react to.
    ''' </summary>
    Private WithEvents _Busca_Basico_Filiais As Tela_Busca_Basicos(Of Filiais, Filiais)

    ''' <summary>
    ''' Rebuilt on each customer lookup click, so its Terminou_Pesquisa handler always refers to the
    ''' latest search panel.
    ''' </summary>
    Private WithEvents _Pesquisa_Clientes As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)


    'Variaveis GERAIS
    Dim Tempo As Decimal = 1000
    Dim Tela_Espera As New Espera_Circular

    Public Sub New()
        ' Esta chamada é requerida pelo designer.
        InitializeComponent()
        ' Adicione qualquer inicialização após a chamada InitializeComponent().

        DataContext = _Controlador

    End Sub

#Region "Filial Codigo"

    ''' <summary>
    ''' Lets Detalhe_Filial run the branch search with Tela_Raiz as host, then finds that panel
    ''' among Tela_Raiz children so the screen size can follow it as it opens and closes.
    ''' </summary>
    Private Sub Filial_Codigo_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Filial_Codigo.Clicou_Lupa

        _Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Cliente_Codigo, , Filial_Codigo.Text, , , , , , , , Filial_Codigo)


        ' Only the first child whose exact runtime type matches is taken; if none is found, no
        ' resize handlers are attached.
        Dim _Janela As Tela_Busca_Basicos(Of Filiais, Filiais) = CType((From Telas As UIElement In Tela_Raiz.Children Where Telas.GetType Is GetType(Tela_Busca_Basicos(Of Filiais, Filiais)) Select Telas).FirstOrDefault, Tela_Busca_Basicos(Of Filiais, Filiais))

        If _Janela IsNot Nothing Then
            With _Janela

                Dim HostWindow As Window = Janela_Responsavel
                Dim Target As FrameworkElement = Me
                ' With zero padding, the Loaded handler animates the screen's height to 392 and
                ' its width to 508, and a JaltaRioJanela_Host window is given width 508 and height
                ' 392.
                Dim TargetWidth = CDec(392 + (.Padding.Top + .Padding.Bottom))
                Dim TargetHeight = CDec(508 + (.Padding.Right + .Padding.Left))

                ' When the panel leaves the tree, the screen shrinks back to Tela_Raiz's minimum
                ' over 100 ms.
                AddHandler _Janela.Unloaded, Sub()
                                                 Modulo_Animacoes.Animar_Altura(Target, CInt(Target.ActualHeight), CInt(Tela_Raiz.MinHeight), Nothing, 100, 0, Sub() Target.Height = Tela_Raiz.MinHeight, True)
                                                 Modulo_Animacoes.Animar_Largura(Target, CInt(Target.ActualWidth), CInt(Tela_Raiz.MinWidth), Nothing, 100, 0, Sub() Target.Width = Tela_Raiz.MinWidth, True)
                                             End Sub

                AddHandler _Janela.Loaded, Sub()
                                               Modulo_Animacoes.Animar_Altura(Target, CInt(Target.ActualHeight), CInt(TargetWidth), Nothing, 100, 0,
                                                                              Sub()
                                                                                  Target.Height = CDbl(TargetWidth)
                                                                                  If TypeOf HostWindow Is JaltaRioJanela_Host Then
                                                                                      HostWindow.Width = CDbl(TargetHeight)
                                                                                  End If
                                                                              End Sub, False)
                                               Modulo_Animacoes.Animar_Largura(Target, CInt(Target.ActualWidth), CInt(TargetHeight), Nothing, 100, 0,
                                                                               Sub()
                                                                                   Target.Width = CDbl(TargetHeight)
                                                                                   If TypeOf HostWindow Is JaltaRioJanela_Host Then
                                                                                       HostWindow.Height = CDbl(TargetWidth)
                                                                                   End If
                                                                               End Sub, False)
                                           End Sub

            End With
        End If

    End Sub

    ''' <summary>
    ''' Whether or not a branch was chosen, the panel's minimum is fixed at 480 by 310 and the
    ''' screen is animated to that size using the 1000 ms field value.
    ''' </summary>
    Private Sub _Busca_Basico_Filiais_Fechou_Janela() Handles _Busca_Basico_Filiais.Fechou_Janela

        With _Busca_Basico_Filiais

            .MinHeight = 310
            .MinWidth = 480

        End With

        Dim Owner As Window = Janela_Responsavel
        Dim Target As FrameworkElement = Me

        Modulo_Animacoes.Animar_Altura(Target, CInt(Target.ActualHeight), CInt(_Busca_Basico_Filiais.MinHeight), Nothing, CInt(Tempo), 0,
                                       Sub()
                                           Target.Height = _Busca_Basico_Filiais.MinHeight
                                           If TypeOf Owner Is JaltaRioJanela_Host Then
                                               Owner.Width = _Busca_Basico_Filiais.MinWidth
                                           End If
                                       End Sub, False)

        ' Only after the width animation completes is the panel made transparent and faded in, so
        ' it does not show at full opacity while the screen is still resizing.
        Modulo_Animacoes.Animar_Largura(Target, CInt(Target.ActualWidth), CInt(_Busca_Basico_Filiais.MinWidth), Nothing, CInt(Tempo), 0,
                                        Sub()
                                            _Busca_Basico_Filiais.Opacity = 0
                                            JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(_Busca_Basico_Filiais, CInt(Tempo), 0, Nothing, True)
                                            Target.Width = _Busca_Basico_Filiais.MinWidth
                                            If TypeOf Owner Is JaltaRioJanela_Host Then
                                                Owner.Height = _Busca_Basico_Filiais.MinHeight
                                            End If
                                        End Sub, False)

    End Sub

    ''' <summary>
    ''' Only the first item of the list is used, so a list that is not Nothing must hold at least
    ''' one item, since First throws on an empty list; Nothing skips the write but still resizes.
    ''' </summary>
    Private Sub _Busca_Basico_Filiais_Selecionou_Entidade(Entidades_Selecionada As List(Of Filiais)) Handles _Busca_Basico_Filiais.Selecionou_Entidade

        If Entidades_Selecionada IsNot Nothing Then

            ' Desabilita_Buscas is true while Ordem, Codigo and Nome are written and is cleared
            ' afterward, so the three assignments happen with searches turned off.
            With _Controlador.Detalhe_Filial
                .Desabilita_Buscas = True
                .Valor_Salvar = Entidades_Selecionada.First.Ordem
                .Valor_Chave = Entidades_Selecionada.First.Codigo
                .Valor_Detalhe = Entidades_Selecionada.First.Nome
                .Desabilita_Buscas = False
            End With

        End If

        ' Uses the same resize and fade sequence as the close handler, so the screen ends at 480
        ' by 310 in both cases.
        With _Busca_Basico_Filiais

            .MinHeight = 310
            .MinWidth = 480

        End With

        Dim Owner As Window = Janela_Responsavel
        Dim Target As FrameworkElement = Me

        Modulo_Animacoes.Animar_Altura(Target, CInt(Target.ActualHeight), CInt(_Busca_Basico_Filiais.MinHeight), Nothing, CInt(Tempo), 0,
                                       Sub()
                                           Target.Height = _Busca_Basico_Filiais.MinHeight
                                           If TypeOf Owner Is JaltaRioJanela_Host Then
                                               Owner.Width = _Busca_Basico_Filiais.MinWidth
                                           End If
                                       End Sub, False)

        Modulo_Animacoes.Animar_Largura(Target, CInt(Target.ActualWidth), CInt(_Busca_Basico_Filiais.MinWidth), Nothing, CInt(Tempo), 0,
                                        Sub()
                                            _Busca_Basico_Filiais.Opacity = 0
                                            JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(_Busca_Basico_Filiais, CInt(Tempo), 0, Nothing, True)
                                            Target.Width = _Busca_Basico_Filiais.MinWidth
                                            If TypeOf Owner Is JaltaRioJanela_Host Then
                                                Owner.Height = _Busca_Basico_Filiais.MinHeight
                                            End If
                                        End Sub, False)

    End Sub

#End Region

#Region "Cliente Codigo"

    ''' <summary>
    ''' Builds a new customer search panel, presets its filter, resizes the screen to the panel's
    ''' minimum and opens the panel once the width animation finishes.
    ''' </summary>
    Private Sub Cliente_Codigo_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Cliente_Codigo.Clicou_Lupa

        Dim Tempo = CDec(100)

        _Pesquisa_Clientes = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Clientes - Busca", {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
                                                                                                                                "Estilo_Expander_Busca_Financeiro", "Estilo_Borda_Externa_Financeiro", "Nome", New CustomerSupplierSearchFilterView, Nothing, , , , , , , , , , , , New Classe_Cli_For(False, False))
        ' Photos are searched only while the full template is active, and this is re-evaluated on
        ' each template switch.
        AddHandler _Pesquisa_Clientes.Alterou_Template, Sub(send, Nome_Template) _Pesquisa_Clientes.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")
        ' Sets the same flag for the starting layout, because the handler above fires only on a
        ' later change.
        _Pesquisa_Clientes.Controlador.Pesquisar_Fotos = (_Pesquisa_Clientes.Layout_Inicial = "Busca_Completa_CliFor")

        'Limpa as propriedades do filtro
        With _Pesquisa_Clientes.Controlador.Controlador_Filtro
            ' Clearing runs first so the flags set below are not mixed with values left from an
            ' earlier search.
            .Limpar_Propriedades()

            'Tipos
            .Tipo_Cliente = True
            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = False
            .Tipo_Funcionario = False
            ' With only Tipo_Cliente true and Ativo true, the search lists active customers only,
            ' three per page.
            .Todos_Ativo_Inativo = False

            'Outros

            .Registros_Pagina = 3
            .Ativo = True

        End With

        'Exibição
        Dim Owner As Window = Janela_Responsavel
        Dim Target As FrameworkElement = Me

        Modulo_Animacoes.Animar_Altura(Target, CInt(Target.ActualHeight), CInt(_Pesquisa_Clientes.Altura_Minima), Nothing, CInt(Tempo), 0,
                                       Sub()
                                           Target.Height = _Pesquisa_Clientes.Altura_Minima
                                           If TypeOf Owner Is JaltaRioJanela_Host Then
                                               Owner.Width = _Pesquisa_Clientes.Largura_Minima
                                           End If
                                       End Sub, False)

        Modulo_Animacoes.Animar_Largura(Target, CInt(Target.ActualWidth), CInt(_Pesquisa_Clientes.Largura_Minima), Nothing, CInt(Tempo), 0,
                                        Sub()
                                            _Pesquisa_Clientes.Opacity = 0
                                            ' The panel is opened inside Tela_Raiz with a 40-unit
                                            ' margin on every side and starts fully transparent,
                                            ' and Exibir then fades it in over the 100 ms local
                                            ' Tempo.
                                            _Pesquisa_Clientes.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, ComboBox_Filtro_Data, Cliente_Codigo.Text, New Thickness(40, 40, 40, 40), Cliente_Codigo, False, True, True, True, True)
                                            JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(_Pesquisa_Clientes, CInt(Tempo), 0, Nothing, True)
                                            Target.Width = _Pesquisa_Clientes.Largura_Minima
                                            If TypeOf Owner Is JaltaRioJanela_Host Then
                                                Owner.Height = _Pesquisa_Clientes.Altura_Minima
                                            End If
                                        End Sub, False)


    End Sub

    ''' <summary>
    ''' Restores the screen to Tela_Raiz's minimum size before checking the outcome, so the size is
    ''' reset even when the search is cancelled.
    ''' </summary>
    Private Sub _Pesquisa_Clientes_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Clientes.Terminou_Pesquisa

        Dim Tempo = CDec(100)

        Dim Target As FrameworkElement = Me

        Modulo_Animacoes.Animar_Altura(Target, CInt(Target.ActualHeight), CInt(Tela_Raiz.MinHeight), Nothing, CInt(Tempo), 0, Sub() Target.Height = Tela_Raiz.MinHeight, True)
        Modulo_Animacoes.Animar_Largura(Target, CInt(Target.ActualWidth), CInt(Tela_Raiz.MinWidth), Nothing, CInt(Tempo), 0, Sub() Target.Width = Tela_Raiz.MinWidth, True)

        ' A cancelled search or an empty selection leaves Detalhe_Cli_For unchanged and returns
        ' focus to the code field.
        If Cancelado = True Or Entidade_Selecionada Is Nothing Then

            Cliente_Codigo.Focus()

            Exit Sub

        End If

        With _Controlador

            ' The cast requires the selected Cli_For_Movimento to be convertible to Cli_For; only
            ' its Ordem is stored.
            .Detalhe_Cli_For.Valor_Salvar = CType(Entidade_Selecionada, Cli_For).Ordem

        End With

    End Sub

#End Region

#Region "Controle da Tela"

    Private Sub Tela_Rel_Contas_Receber_Cobranca_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Handled is set first and cleared only in Case Else, so Ctrl+P and
        ' Escape never reach other handlers, even when printing is skipped.
        e.Handled = True

        Select Case e.Key
            Case Key.P

                If (System.Windows.Input.Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control Then

                    ' Ctrl+P follows the same enabled state as the print button, so the shortcut
                    ' cannot print while the button is disabled.
                    If btnImprimir.IsEnabled = True Then

                        Imprimir()

                    End If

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

    ''' <summary>
    ''' Sets the default branch and the first focus once for each instance.
    ''' </summary>
    Private Sub Tela_Rel_Contas_Receber_Cobranca_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        'Para  não carregar mais de uma vez
        Static Carregamento_Completo As Boolean = False
        ' In WPF, Loaded can fire again when the control is re-added to the tree; the Static flag
        ' is kept per instance, so later Loaded events leave user edits unchanged.
        If Carregamento_Completo Then Exit Sub
        Carregamento_Completo = True

        With _Controlador

            ' Defaults the branch to the current environment branch, writing its Codigo into
            ' Valor_Salvar.
            .Detalhe_Filial.Valor_Salvar = Ambiente.Filial_Atual.Instancia.Codigo

            'Foca no primeiro campo da tela
            Filial_Codigo.Focus()

        End With

    End Sub

    Private Sub btnImprimir_Click(sender As Object, e As RoutedEventArgs) Handles btnImprimir.Click
        Imprimir()
    End Sub

    ''' <summary>
    ''' Async Sub so the click and key handlers can call it without waiting; all errors are caught
    ''' here because nothing can observe them otherwise.
    ''' </summary>
    Private Async Sub Imprimir()

        Try

            ' Runs report generation on a pool thread to keep the UI responsive; exceptions thrown
            ' there surface at Await, back on the UI thread, where the dialogs can use Tela_Raiz.
            Await Task.Run(Sub() _Controlador.Abrir_Relatorio())

        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco

            ' Both validation exception types show their message under the title "Atenção"; these
            ' Catch blocks must stay before the general Exception block, or that block would
            ' receive them first.
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, , , , , , , , , , TextAlignment.Center)

        Catch ex As Excecoes.Validacao.Campo_Incorreto

            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, , , , , , , , , , TextAlignment.Center)

        Catch ex As Exception

            ' Any other failure shows its message under the title "Erro", and the screen stays
            ' open.
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, , , , , , , , , , TextAlignment.Center)

        End Try

    End Sub

#End Region

End Class
