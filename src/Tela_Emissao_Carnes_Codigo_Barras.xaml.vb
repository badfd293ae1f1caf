' Runs a dockable WPF screen that issues carnês for a barcode report, with the controller
' `Classe_Emissao_Carne_Codigo_Barras_Relatorio` as its DataContext. The print button or Ctrl+P
' shows a wait overlay, asks the controller to search, and logs the print. The controller then
' raises `Pesquisa_Concluida`, and the screen either shows an error, shows an empty-result
' message, or hides the overlay and calls `Grava_Numero_Carne`. Required-field validation errors
' are routed back to the matching input box. The client lookup grows the screen to the search
' view's minimum size, opens the search, restores the size afterwards and writes the chosen client
' into the controller.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports JaltaRioControls
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Classe_Dados
Imports S9_Ambiente.Enumerador
Imports S9_Classes
Imports S9_Excecao.Excecoes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Public Class Tela_Emissao_Carne_Codigo_Barras
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

#Region "Variaveis"
    ''' <summary>
    ''' Wait overlay shown by the print button and hidden again in every exit path: both catch
    ''' blocks and each branch of `Controlador_Pesquisa_Concluida`.
    ''' </summary>
    Private Tela_Espera As New Espera_Circular
    ''' <summary>
    ''' Identifies this screen when F1 opens the help file.
    ''' </summary>
    Public ReadOnly Property Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs = S9_Ambiente.Enumerador.Tela_Origem_Logs.Relatorio_Contas_Receber_Emissao_Carne
    ''' <summary>
    ''' Duration passed to every size animation and to the search view's `Exibir` call.
    ''' </summary>
    Dim Tempo As Decimal = 100

#End Region

    ''' <summary>
    ''' Declared WithEvents so `Pesquisa_Concluida` is handled below; the constructor also makes it
    ''' the DataContext, so bindings and code share this one instance.
    ''' </summary>
    Public WithEvents Controlador As New Classe_Emissao_Carne_Codigo_Barras_Relatorio
    ''' <summary>
    ''' A new search view is built on each lupa click; WithEvents wires `Terminou_Pesquisa` to the
    ''' completion handler.
    ''' </summary>
    Dim WithEvents _Pesquisa_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)
    ''' <summary>
    ''' Control whose successor receives focus after a lookup; set by the lupa click and cleared by
    ''' `Move_Foco_Proximo`.
    ''' </summary>
    Dim Foco As Control

    Sub New()

        ' Esta chamada é requerida pelo designer.
        InitializeComponent()

        ' Adicione quaisquer inicializações após a chamada InitializeComponent().
        Me.DataContext = Controlador
    End Sub

    Private Sub Text_Filiais_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Filiais.Clicou_Lupa
        Dim m As Thickness
        ' `m` is never assigned, so the default Thickness is passed as the margin argument.
        Me.Controlador.Detalhe_Filial.Selecionar(Me.Tela_Raiz, Me.Tela_Em_Si, "Filiais - Busca", Me.Text_Filiais, Nothing, Me.Text_Filiais.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, m, Nothing, False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, False, True, True, "")
    End Sub

    Private Sub Tela_Emissao_Carne_Codigo_Barras_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        'Toda tecla pressionada vai ser manipulada aqui , independente de qual controle esteja com foco
        e.Handled = True
        ' Masks the Control bit, so Ctrl still counts when Shift or Alt are held too.
        Dim Valor_CTRL = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control
        Select Case e.Key
            Case Key.P
                If Valor_CTRL Then
                    If Me.btnImprimir.IsEnabled Then
                        ' Ctrl+P uses the same path as a click, but only while the button is
                        ' enabled.
                        btnImprimir_Click()
                    End If
                Else
                    ' A plain P is passed on so it can still be typed into text boxes.
                    e.Handled = False
                End If
            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Me.Tela_Enum)
            Case Key.Escape
                Me.Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False
        End Select
    End Sub
    Private Sub Tela_Emissao_Carne_Codigo_Barras_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' WPF can raise Loaded more than once for the same element; the static flag limits the
        ' initial focus to the first time.
        Static Carregado As Boolean = False
        If Carregado Then Exit Sub
        Carregado = True
        Me.Text_Filiais.Focus()
    End Sub
    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        ' Double-clicks on the control buttons are swallowed unless the screen is docked.
        If Me.Acoplado <> True Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub
    Private Sub btnImprimir_Click() Handles btnImprimir.Click

        Dim Inputbox As Object = Nothing
        Dim Mensagem = ""
        Try
            ' The overlay goes up before the search; this method does not hide it on success,
            ' `Controlador_Pesquisa_Concluida` does.
            Modulo_Animacoes.Exibir_Tela(Me.Tela_Espera, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

            ' Validation failures arrive here as exceptions; results and runtime errors reach the
            ' screen through `Pesquisa_Concluida`.
            Me.Controlador.Pesquisar_Emissao_Carne_Codigo_Barras()

            'Faz o log
            Dim Descricao = "Imprimiu relatório - " & Ex_Enumeradores.Ler_Nome(Me.Controlador.Layout)
            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.Relatorios, S9_Classe_Dados.Util.Log.[Enum].Telas.Relatar_Contas_Receber_Emitir_Carne, S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.Impressao_Relatorio, Descricao)
        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' Maps the exception's field name to its input box, which gets the message and becomes
            ' the dialog's focus target; an unmatched name leaves Inputbox as Nothing.
            Select Case ex.Nome_Campo
                Case "Data Inicial"
                    Inputbox = Me.Data_De
                    Me.Data_De.Mensagem_Erro = ex.Message
                Case "Data Final"
                    Inputbox = Me.Data_Ate
                    Me.Data_Ate.Mensagem_Erro = ex.Message
                Case "Núm. Sequência"
                    Inputbox = Me.Text_Sequencia
                    Me.Text_Sequencia.Mensagem_Erro = ex.Message
                Case "Núm. Nota"
                    Inputbox = Me.Text_Nota
                    Me.Text_Nota.Mensagem_Erro = ex.Message
            End Select

            Mensagem = ex.Message
            ' The overlay is hidden in the callback given to the dialog, not before the dialog is
            ' shown.
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Inputbox, Sub()
                                                                                                                                                           Modulo_Animacoes.Ocultar_Tela(Me.Tela_Espera, 300, 0, True, Nothing, False, Nothing)
                                                                                                                                                       End Sub, "", TextAlignment.Center, False, True, False)
        Catch ex As Exception
            ' Any other error hides the overlay first and then shows the message without a focus
            ' target.
            Modulo_Animacoes.Ocultar_Tela(Me.Tela_Espera, 300, 0, True, Nothing, False, Nothing)
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub

    Private Sub Text_Clientes_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Clientes.Clicou_Lupa

        ' Remembered so that after a selection focus moves past the client box.
        Foco = Me.Text_Clientes
        ' The search offers three templates and starts with the "Últimos Acessados" group.
        _Pesquisa_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Clientes - Busca" _
                                  , {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"} _
                                  , "Estilo_Expander_Busca_Financeiro", "Estilo_Borda_Externa_Financeiro" _
                                  , "Nome", New CustomerSupplierSearchFilterView _
                                  , Nothing, Nothing, False, False, Nothing, "" _
                                   , "Últimos Acessados", Nothing, True, Nothing, False _
                                   , S9_Ambiente.Ambiente.Versao_Shop.Financeiro, New Classe_Cli_For(False, False), Nothing _
                                   , Nothing, "", Nothing)
        ' Photos are fetched only while the complete template is active; this handler tracks
        ' template switches, and the next line sets the value for the initial layout.
        AddHandler _Pesquisa_Cliente.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                           Me._Pesquisa_Cliente.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")
                                                       End Sub
        Me._Pesquisa_Cliente.Controlador.Pesquisar_Fotos = (Me._Pesquisa_Cliente.Layout_Inicial = "Busca_Completa_CliFor")

        ' Clears earlier filter values, then limits the search to active records of the client
        ' type only, three per page.
        With Me._Pesquisa_Cliente.Controlador.Controlador_Filtro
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
        ' These minimums are the targets of both size animations below and of the host window
        ' resize.
        Me._Pesquisa_Cliente.MinHeight = 432
        Me._Pesquisa_Cliente.MinWidth = 808

#Region "Animação"
        ' Captured once so both completion callbacks resize the same host window.
        Dim Janela_Host = Me.Janela_Responsavel
        ' When the height animation completes, Height is fixed at the target and a
        ' `JaltaRioJanela_Host` host also takes the search width.
        Modulo_Animacoes.Animar_Altura(Me, Me.ActualHeight, Me._Pesquisa_Cliente.MinHeight, Nothing, Tempo, 0, Sub()
                                                                                                                  Me.Height = Me._Pesquisa_Cliente.MinHeight
                                                                                                                  If TypeOf Janela_Host Is JaltaRioJanela_Host Then
                                                                                                                      Janela_Host.Width = Me._Pesquisa_Cliente.MinWidth
                                                                                                                  End If
                                                                                                              End Sub, False)
        ' The search is opened only when the width animation completes. It starts at Opacity 0 and
        ' is shown with `Exibir` using `Tempo`, after the screen has been resized.
        Modulo_Animacoes.Animar_Largura(Me, Me.ActualWidth, Me._Pesquisa_Cliente.MinWidth, Nothing, Tempo, 0, Sub()
                                                                                                                Me._Pesquisa_Cliente.Opacity = 0
                                                                                                                Me._Pesquisa_Cliente.Abrir_Selecao(Me.Tela_Raiz, Me.Tela_Em_Si, Me.Cbo_Utiliza_Data, Me.Text_Clientes.Text, New Thickness(50, 50, 50, 50), Me.Text_Clientes, False, True, True, True, True)
                                                                                                                Me._Pesquisa_Cliente.Exibir(Me.Tempo, 0, Nothing, True)
                                                                                                                Me.Width = Me._Pesquisa_Cliente.MinWidth
                                                                                                                If TypeOf Janela_Host Is JaltaRioJanela_Host Then
                                                                                                                    Janela_Host.Height = Me._Pesquisa_Cliente.MinHeight
                                                                                                                End If
                                                                                                            End Sub, False)
#End Region

    End Sub
    ''' <summary>
    ''' Returns the screen to `Tela_Raiz`'s minimum size on every outcome, cancelled or not, before
    ''' looking at the selection.
    ''' </summary>
    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For) Handles _Pesquisa_Cliente.Terminou_Pesquisa

        Dim Janela_Host = Janela_Responsavel
        Modulo_Animacoes.Animar_Altura(Me, Me.ActualHeight, Me.Tela_Raiz.MinHeight, Nothing, Tempo, 0, Sub()
                                                                                                           Me.Height = Me.Tela_Raiz.MinHeight
                                                                                                       End Sub, True)

        Modulo_Animacoes.Animar_Largura(Me, Me.ActualWidth, Me.Tela_Raiz.MinWidth, Nothing, Tempo, 0, Sub()
                                                                                                         Me.Width = Me.Tela_Raiz.MinWidth
                                                                                                     End Sub, True)


        ' A cancel or an empty selection leaves the controller's client fields and focus
        ' unchanged.
        If Cancelado = True Or Entidade_Selecionada Is Nothing Then Exit Sub

        ' Codigo is the key, Nome the displayed text and Ordem the value stored with the detail.
        Me._Controlador.Detalhe_Cliente.Valor_Chave = Entidade_Selecionada.Codigo
        Me._Controlador.Detalhe_Cliente.Valor_Detalhe = Entidade_Selecionada.Nome
        Me._Controlador.Detalhe_Cliente.Valor_Salvar = Entidade_Selecionada.Ordem
        Move_Foco_Proximo()
    End Sub
    Public Sub Move_Foco_Proximo()
        ' Nothing to do unless a lookup set `Foco`; clearing it afterwards makes a repeat call a
        ' no-op.
        If Foco Is Nothing Then Exit Sub
        Foco.MoveFocus(New System.Windows.Input.TraversalRequest(Input.FocusNavigationDirection.Next))
        Foco = Nothing
    End Sub

#Region "Controlador "
    Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida
        ' Marked handled so the event does not fall through to other listeners.
        e.Handled = True
        ' A controller error shows its message, moves focus on from the screen in the dialog
        ' callback, and hides the overlay.
        If e.Exception IsNot Nothing Then
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", e.Exception.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, Sub()
                                                                                                                                                                         Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
                                                                                                                                                                     End Sub, "", TextAlignment.Center, False, True, False)
            Modulo_Animacoes.Ocultar_Tela(Me.Tela_Espera, 300, 0, True, Nothing, False, Nothing)
            Exit Sub
        End If


        ' An empty result keeps the print button as the dialog's focus target and skips
        ' `Grava_Numero_Carne`.
        If Me.Controlador.Lista.Count = 0 Then
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "Não existem carnês a serem impressos para os filtros selecionados.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Me.btnImprimir, Nothing, "", TextAlignment.Center, False, True, False)
            Modulo_Animacoes.Ocultar_Tela(Me.Tela_Espera, 300, 0, True, Nothing, False, Nothing)
            Exit Sub
        End If

        ' `Retorno_Foco` is set to the print button and `Grava_Numero_Carne` is called only after
        ' the overlay has been hidden.
        Modulo_Animacoes.Ocultar_Tela(Me.Tela_Espera, 300, 0, True, Sub()
                                                                        Relatorio.Retorno_Foco = Me.btnImprimir
                                                                        Me.Controlador.Grava_Numero_Carne()
                                                                    End Sub, False, Nothing)
    End Sub
#End Region

    Private Sub Data_Ate_Data_Selecionada_Changed(sender As Object, e As RoutedEventArgs) Handles Data_Ate.Data_Selecionada_Changed
        ' Picking a final date clears a pending error on the initial date, for example the "Data
        ' Inicial" blank-field message set by the print handler; the attention text is cleared
        ' along with it.
        If String.IsNullOrEmpty(Me.Data_De.Mensagem_Erro) = False Then
            Me.Data_De.Mensagem_Erro = ""
            Me.Data_De.Mensagem_Atencao = ""
        End If
    End Sub
End Class
