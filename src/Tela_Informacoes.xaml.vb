' Shows the information screen for one client/supplier record and swaps detail panels into a
' single host grid. The constructor loads the record through the controller by its order number,
' then sets up the border, the type icon and the photo. Buttons and F-keys call
' Exibir_UserControl_Informacoes, and each panel except the general one is gated first by a
' permission flag on the controller. The screen either sits in its parent and hides itself with an
' animation, or it is moved into a detachable window by Desacoplar; B_Voltar chooses between the
' two by whether _Tela_Desacoplada exists. The spreadsheet export writes the lists behind the
' panels' grids into one workbook, one grid call per panel.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classes

Public Class Tela_Informacoes

    ''' <summary>
    ''' Tipo configurado para salvar relatorios.
    ''' </summary>
    Public ReadOnly Property Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs = S9_Ambiente.Enumerador.Tela_Origem_Logs.Cadastro_Cli_For_Informacoes

    ''' <summary>
    ''' Backing field for Controlador. It is created the first time the property is read, so every
    ''' later read returns this same instance.
    ''' </summary>
    Private WithEvents _Controlador As Classe_Cli_For_Informacoes

    ''' <summary>
    ''' Instancia da classe controladora.
    ''' </summary>
    Public ReadOnly Property Controlador As Classe_Cli_For_Informacoes
        Get
            ' The constructor's DataContext assignment is the first read, so bindings and all
            ' later code share the instance created here.
            If IsNothing(_Controlador) Then

                _Controlador = New Classe_Cli_For_Informacoes

            End If

            Return _Controlador
        End Get

    End Property

    ''' <summary>
    ''' Tela de clientes/fornecedores que contem esta tela.
    ''' </summary>
    Public ReadOnly Property Tela_Pai As Tela_Cli_For
        Get
            ' A Static local keeps its value for this instance between calls. The lookup result is
            ' cached only once it is not Nothing, so a failed search is repeated on every later
            ' read.
            Static _telaPaiCache As Tela_Cli_For

            If IsNothing(_telaPaiCache) Then

                _telaPaiCache = JaltaRio_Funcoes.Arvore_Logica.Localiza_Logical_Parent(Of Tela_Cli_For)(Me, Nothing)

            End If

            Return _telaPaiCache
        End Get
    End Property

    ''' <summary>
    ''' These panels are created together with the screen and reused on each switch, so each keeps
    ''' its state while other panels are shown. Because they are never Nothing, the export writes
    ''' their grids every time.
    ''' </summary>
    Private _UC_Informacoes_Geral As New UC_Informacoes_Geral

    Private _UC_Informacoes_Contatos As New UC_Informacoes_Contatos

    Private _UC_Informacoes_Conta_Cliente As New UC_Informacoes_Conta_Cliente

    Private _UC_Informacoes_Pagar As New UC_Informacoes_Pagar

    Private _UC_Informacoes_Receber As New UC_Informacoes_Receber

    Private _UC_Informacoes_Vendas_Entradas As New UC_Informacoes_Vendas_Entradas

    Private _UC_Informacoes_OS As New UC_Informacoes_OS

    ''' <summary>
    ''' The credits panel is left Nothing until B_Creditos_Click first opens it. Until then the
    ''' export skips it.
    ''' </summary>
    Private _UC_Informacoes_Creditos As UC_Informacoes_Creditos

    ' Instancia do objeto que recebera o foco apos a tela de alterar itens fechar.
    Private _Retorno_Foco As FrameworkElement

    'Salva dia da ultima verificacao do popup para data de cadastro.
    Private _Ultima_Verificacao_Data_Cadastro As Nullable(Of Date)

    'Salva dia da ultima verificacao do popup para datas de ultima compra.
    Private _Ultima_Verificacao_Ultima_Compra As Nullable(Of Date)

    ''' <summary>
    ''' Acha1 must run before Trocou_Tipo and the photo lookup, because both read Controlador.Linha,
    ''' which Acha1 fills.
    ''' </summary>
    Public Sub New(Ordem_Cli_For As Integer, Retorno_Foco As System.Windows.FrameworkElement, Optional Borda_Fundo_Modulo As S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos = S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Azul_Escuro)

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Binds the screen to the controller right after InitializeComponent, so the named
        ' elements exist before the record is loaded.
        DataContext = Controlador

        'Formatacao visual.
        Dim Borda As Style = CType(Dicionario_Recursos("/S9_Recursos;component/Bordas_Shapes.xaml", JaltaRio_Funcoes.Ex_Enumeradores.Ler_Nome(Borda_Fundo_Modulo)),  _
                                   Style)

        ' The style key is the enum value's name as returned by Ler_Nome. If the dictionary has no
        ' such key, the XAML border style stays in place.
        If Not IsNothing(Borda) Then Borda_Externa.Style = Borda

        _Retorno_Foco = Retorno_Foco

        'Não valida, jamais poŕa permitir que um cliente entre nesta tela.
        Controlador.Nao_Validar_Permissoes = True

        ' Loads the record whose Ordem equals Ordem_Cli_For into the controller, which fills
        ' Controlador.Linha.
        Controlador.Acha1(Ordem_Cli_For, True, False)

        'Controlador limite de crédito.
        Controlador.Controlador_Crediario.Acha1(Function(F As S9_Classe_Dados.Cli_For_Limite_Credito) F.Ordem_Cli_For = Ordem_Cli_For, Nothing, True)

        'Configura visual
        Trocou_Tipo()

        'Carrega foto do cliente se tiver.
        Me._UC_Informacoes_Geral.Foto_Cabecalho.Source = Controlador.Controlador_Fotos.Acha_Foto_CliFor(Controlador.Linha.Ordem)

        ' The default picture is collapsed only when a photo was found. With no photo, both the
        ' empty header image and the default picture stay as they are.
        If Not IsNothing(Me._UC_Informacoes_Geral.Foto_Cabecalho.Source) Then Me._UC_Informacoes_Geral.Foto_Padrao.Visibility = Windows.Visibility.Collapsed

    End Sub

    ''' <summary>
    ''' Stays Nothing while the screen is hosted inline. B_Voltar_Click uses that to choose between
    ''' the hide animation and closing the detached window.
    ''' </summary>
    Private _Tela_Desacoplada As JaltaRioControls.JaltaRioTela_Acoplavel

    ''' <summary>
    ''' An existing detached host is reused, so repeated calls configure the same window again.
    ''' Content, the fixed minimum size of 958 by 542 and the disabled resize are all set before
    ''' Desacoplar is called.
    ''' </summary>
    Public Sub Desacoplar(Menu_Pai As JaltaRioControls.JaltaRioMenu_Principal, Item_Anterior As JaltaRioControls.JaltaRioMenu_Principal_Item, Titulo As String)

        If IsNothing(_Tela_Desacoplada) Then _Tela_Desacoplada = New JaltaRioControls.JaltaRioTela_Acoplavel

        _Tela_Desacoplada.Configurar(Menu_Pai, Item_Anterior, Titulo, False)

        _Tela_Desacoplada.Content = Me

        _Tela_Desacoplada.Exibir_Resize = False

        _Tela_Desacoplada.Altura_Minima = 542

        _Tela_Desacoplada.Largura_Minima = 958

        _Tela_Desacoplada.Desacoplar()

    End Sub

    ''' <summary>
    ''' Loads the resource dictionary at the relative URI on every call and returns the entry stored
    ''' under the key. The return type is Object, so callers cast it. A key that is not present
    ''' gives Nothing, which is why the constructor checks the cast style.
    ''' </summary>
    Private Function Dicionario_Recursos(url As String, item As String)

        Dim uriShapes As New Uri(url, UriKind.Relative)
        Dim recurso_Shapes = CType(Application.LoadComponent(uriShapes), ResourceDictionary)
        Dim texto_Resource As New Object()
        texto_Resource = recurso_Shapes(item)
        Return texto_Resource

    End Function

    ''' <summary>
    ''' Objeto_Foco, when given, receives focus in the fade-in callback. Otherwise focus moves to
    ''' the next element in tab order from the panel.
    ''' </summary>
    Private Sub Exibir_UserControl_Informacoes(UserControl As UserControl, Optional Objeto_Foco As UIElement = Nothing)

        'Host.
        Grid_Host.Children.Clear()
        ' Clearing first keeps exactly one panel in Grid_Host. The cached instance is re-added, so
        ' it keeps its earlier state.
        Grid_Host.Children.Add(UserControl)

        ' Retira ou poe icones de mensagem do cliente
        If UserControl.GetType = GetType(UC_Informacoes_Geral) Then

            ' The post-it icons appear only for the general panel, and this is an exact type
            ' match. Every other panel hides them.
            Coloca_PostIts()

        Else

            Retira_PostIts()

        End If

        ' Fades the panel in with JaltaRio_Funcoes.Extensoes_Opacidade.Exibir. The lambda passed
        ' to it does the focus handling.
        JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(UserControl, 100, 0, Sub()

                                                                              If Not IsNothing(Objeto_Foco) Then

                                                                                  Objeto_Foco.Focus()

                                                                              Else

                                                                                  UserControl.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

                                                                              End If

                                                                          End Sub, True)

    End Sub

    ''' <summary>
    ''' Maps the one-letter Linha.Tipo to the icon style, letter and tooltip on the general panel.
    ''' For example, "S" gives style Icone_Cli_For_Comissionado, text "S" and tooltip
    ''' "Comissionado". A code outside C, F, R, T, O, S and U leaves the icon as the XAML defines
    ''' it. If a style resource is missing, the text and tooltip are still set.
    ''' </summary>
    Private Sub Trocou_Tipo()

        Dim estilo As Style

        If Controlador.Linha.Tipo = "C" Then
            estilo = Me._UC_Informacoes_Geral.TryFindResource("Icone_Cli_For_Cliente")
            Me._UC_Informacoes_Geral.Texto_Icone_Cliente.Text = "C"
            If Not IsNothing(estilo) Then
                Me._UC_Informacoes_Geral.Icone_Cliente.Style = estilo
            End If
            Me._UC_Informacoes_Geral.Icone_Cliente.ToolTip = "Cliente"
        End If
        If Controlador.Linha.Tipo = "F" Then
            estilo = Me._UC_Informacoes_Geral.TryFindResource("Icone_Cli_For_Fornecedor")
            Me._UC_Informacoes_Geral.Texto_Icone_Cliente.Text = "F"
            If Not IsNothing(estilo) Then
                Me._UC_Informacoes_Geral.Icone_Cliente.Style = estilo
            End If
            Me._UC_Informacoes_Geral.Icone_Cliente.ToolTip = "Fornecedor"
        End If
        If Controlador.Linha.Tipo = "R" Then
            estilo = Me._UC_Informacoes_Geral.TryFindResource("Icone_Cli_For_Revendedor")
            Me._UC_Informacoes_Geral.Texto_Icone_Cliente.Text = "R"
            If Not IsNothing(estilo) Then
                Me._UC_Informacoes_Geral.Icone_Cliente.Style = estilo
            End If
            Me._UC_Informacoes_Geral.Icone_Cliente.ToolTip = "Revendedor"
        End If
        If Controlador.Linha.Tipo = "T" Then
            estilo = Me._UC_Informacoes_Geral.TryFindResource("Icone_Cli_For_Transportadora")
            Me._UC_Informacoes_Geral.Texto_Icone_Cliente.Text = "T"
            If Not IsNothing(estilo) Then
                Me._UC_Informacoes_Geral.Icone_Cliente.Style = estilo
            End If
            Me._UC_Informacoes_Geral.Icone_Cliente.ToolTip = "Transportadora"
        End If
        If Controlador.Linha.Tipo = "O" Then
            estilo = Me._UC_Informacoes_Geral.TryFindResource("Icone_Cli_For_Outros")
            Me._UC_Informacoes_Geral.Texto_Icone_Cliente.Text = "O"
            If Not IsNothing(estilo) Then
                Me._UC_Informacoes_Geral.Icone_Cliente.Style = estilo
            End If
            Me._UC_Informacoes_Geral.Icone_Cliente.ToolTip = "Outros"
        End If
        If Controlador.Linha.Tipo = "S" Then
            estilo = Me._UC_Informacoes_Geral.TryFindResource("Icone_Cli_For_Comissionado")
            Me._UC_Informacoes_Geral.Texto_Icone_Cliente.Text = "S"
            If Not IsNothing(estilo) Then
                Me._UC_Informacoes_Geral.Icone_Cliente.Style = estilo
            End If
            Me._UC_Informacoes_Geral.Icone_Cliente.ToolTip = "Comissionado"
        End If
        If Controlador.Linha.Tipo = "U" Then
            estilo = Me._UC_Informacoes_Geral.TryFindResource("Icone_Cli_For_Funcionario")
            Me._UC_Informacoes_Geral.Texto_Icone_Cliente.Text = "U"
            If Not IsNothing(estilo) Then
                Me._UC_Informacoes_Geral.Icone_Cliente.Style = estilo
            End If
            Me._UC_Informacoes_Geral.Icone_Cliente.ToolTip = "Funcionário"
        End If

    End Sub
    ''' <summary>
    ''' Each icon is made visible before its opacity animation starts, because an animation on a
    ''' collapsed element would not show.
    ''' </summary>
    Public Sub Coloca_PostIts()

        'Última compra
        Me.Icone_Ultima_Compra.Visibility = Windows.Visibility.Visible
        JaltaRio_Funcoes.Opacidade.Animar_Opacidade(Icone_Ultima_Compra, -1, 1, 50, 50, Nothing, True)

        'Data Cadastro
        Me.Icone_Data_Cadastro.Visibility = Windows.Visibility.Visible
        JaltaRio_Funcoes.Opacidade.Animar_Opacidade(Icone_Data_Cadastro, -1, 1, 50, 50, Nothing, True)

        'Limite de crédito
        Me.Icone_Limite_Credito.Visibility = Windows.Visibility.Visible
        JaltaRio_Funcoes.Opacidade.Animar_Opacidade(Icone_Limite_Credito, -1, 1, 50, 50, Nothing, True)

    End Sub

    ''' <summary>
    ''' Collapsed icons leave the layout and receive no mouse events. This means
    ''' Icone_Ultima_Compra_MouseEnter cannot fire while another panel is shown.
    ''' </summary>
    Public Sub Retira_PostIts()

        'Última compra
        JaltaRio_Funcoes.Opacidade.Animar_Opacidade(Icone_Ultima_Compra, -1, 0, 50, 0, Nothing, True)
        Me.Icone_Ultima_Compra.Visibility = Windows.Visibility.Collapsed


        'Data Cadastro
        JaltaRio_Funcoes.Opacidade.Animar_Opacidade(Icone_Data_Cadastro, -1, 0, 50, 0, Nothing, True)
        Me.Icone_Data_Cadastro.Visibility = Windows.Visibility.Collapsed

        'Limite de crédito
        JaltaRio_Funcoes.Opacidade.Animar_Opacidade(Icone_Limite_Credito, -1, 0, 50, 0, Nothing, True)
        Me.Icone_Limite_Credito.Visibility = Windows.Visibility.Collapsed

    End Sub

    ''' <summary>
    ''' The receivable and payable totals and lists are cleared before the screen leaves, whichever
    ''' way it closes.
    ''' </summary>
    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        'Função para zerar os valores dos Quadros de Valores (junto com as listas)
        Controlador.Zerar_Valores_Quadros_Receber()
        Controlador.Zerar_Valores_Quadros_Pagar()

        'Oculta tela.
        If IsNothing(_Tela_Desacoplada) Then

            ' Used when the screen is inline. After the hide animation, focus goes back to the
            ' element given to the constructor.
            S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub()

                                                                         _Retorno_Foco.Focus()

                                                                     End Sub, False, Nothing)

        Else

            ' When the screen was detached, its window is closed instead.
            _Tela_Desacoplada.Fechar(False)

        End If

    End Sub

    ''' <summary>
    ''' The general panel has no permission check, so it is always reachable.
    ''' </summary>
    Private Sub B_Geral_Click() Handles B_Geral.Click

        Exibir_UserControl_Informacoes(_UC_Informacoes_Geral)

    End Sub


    ''' <summary>
    ''' Needs CLI_FOR_INFO_VER_CONTA_CLIENTE. When it is denied, a dialog names the current user's
    ''' Apelido, and the panel currently shown stays in place.
    ''' </summary>
    Private Sub B_Conta_Cliente_Click() Handles B_Conta_Cliente.Click

        'Verifica permissões.
        If Not Controlador.Controlador_Permissoes.CLI_FOR_INFO_VER_CONTA_CLIENTE Then

            ' Me.B_Geral is passed to the dialog. The same call shape is repeated in every
            ' permission-gated handler below.
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "O funcionário '" & S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para ver informações de contas de clientes.", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Normal, Nothing, Me.B_Geral, Nothing, "", TextAlignment.Center, False, True, False)

            Exit Sub

        End If

        Exibir_UserControl_Informacoes(_UC_Informacoes_Conta_Cliente)

    End Sub

    ''' <summary>
    ''' Needs CLI_FOR_INFO_VER_CONTATOS before the contacts panel is shown.
    ''' </summary>
    Private Sub B_Contatos_Click() Handles B_Contatos.Click

        'Verifica permissões.
        If Not Controlador.Controlador_Permissoes.CLI_FOR_INFO_VER_CONTATOS Then

            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "O funcionário '" & S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para ver informações de contatos.", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Normal, Nothing, Me.B_Geral, Nothing, "", TextAlignment.Center, False, True, False)

            Exit Sub

        End If

        Exibir_UserControl_Informacoes(_UC_Informacoes_Contatos)

    End Sub

    ''' <summary>
    ''' Needs CLI_FOR_INFO_VER_CONTAS_PAGAR before the payables panel is shown.
    ''' </summary>
    Private Sub B_Contas_Pagar_Click() Handles B_Contas_Pagar.Click

        If Not Controlador.Controlador_Permissoes.CLI_FOR_INFO_VER_CONTAS_PAGAR Then
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "O funcionário '" & S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para ver informações de contas a pagar.", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Normal, Nothing, Me.B_Geral, Nothing, "", TextAlignment.Center, False, True, False)

            Exit Sub

        End If

        Exibir_UserControl_Informacoes(_UC_Informacoes_Pagar)

    End Sub

    ''' <summary>
    ''' Needs CLI_FOR_INFO_VER_CONTAS_RECEBER before the receivables panel is shown.
    ''' </summary>
    Private Sub B_Contas_Receber_Click() Handles B_Contas_Receber.Click

        If Not Controlador.Controlador_Permissoes.CLI_FOR_INFO_VER_CONTAS_RECEBER Then
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "O funcionário '" & S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para ver informações de contas a receber.", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Normal, Nothing, Me.B_Geral, Nothing, "", TextAlignment.Center, False, True, False)

            Exit Sub

        End If

        Exibir_UserControl_Informacoes(_UC_Informacoes_Receber)

    End Sub

    ''' <summary>
    ''' Needs CLI_FOR_INFO_VER_VENDAS. The export reads this panel's combo selection as well.
    ''' </summary>
    Private Sub B_Vendas_Entradas_Click() Handles B_Vendas_Entradas.Click

        If Not Controlador.Controlador_Permissoes.CLI_FOR_INFO_VER_VENDAS Then
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "O funcionário '" & S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para ver informações de Vendas/Entradas.", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Normal, Nothing, Me.B_Geral, Nothing, "", TextAlignment.Center, False, True, False)

            Exit Sub

        End If

        Exibir_UserControl_Informacoes(_UC_Informacoes_Vendas_Entradas)

    End Sub

    ''' <summary>
    ''' Needs CLI_FOR_INFO_VER_OS before the service order panel is shown.
    ''' </summary>
    Private Sub B_OS_Click() Handles B_OS.Click

        If Not Controlador.Controlador_Permissoes.CLI_FOR_INFO_VER_OS Then
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "O funcionário '" & S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para ver informações de Ordens de Serviço.", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Normal, Nothing, Me.B_Geral, Nothing, "", TextAlignment.Center, False, True, False)

            Exit Sub

        End If

        Exibir_UserControl_Informacoes(_UC_Informacoes_OS)

    End Sub

    ''' <summary>
    ''' Needs CLI_FOR_INFO_VER_CREDITO. Unlike the other handlers, this one builds its panel on
    ''' first use.
    ''' </summary>
    Private Sub B_Creditos_Click() Handles B_Creditos.Click

        If Not Controlador.Controlador_Permissoes.CLI_FOR_INFO_VER_CREDITO Then
            S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "O funcionário '" & S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para ver informações de crédito.", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Normal, Nothing, Me.B_Geral, Nothing, "", TextAlignment.Center, False, True, False)

            Exit Sub

        End If

        'Instancia como UC separado.
        If IsNothing(_UC_Informacoes_Creditos) Then
            _UC_Informacoes_Creditos = New UC_Informacoes_Creditos
            ' Runs only on the first successful open, and before Classe_Credito_Lancamento is read
            ' for the DataContext. Later opens reuse the panel and its binding.
            Controlador.Inicializa_Credito()
            _UC_Informacoes_Creditos.DataContext = Controlador.Classe_Credito_Lancamento
        End If

        Exibir_UserControl_Informacoes(_UC_Informacoes_Creditos)

    End Sub

    ''' <summary>
    ''' Handled is set to True up front and reset only in Case Else, so unlisted keys keep routing.
    ''' A listed key whose button is disabled is still consumed without doing anything. The
    ''' shortcuts go through the same handlers as the buttons, so the permission checks still apply.
    ''' </summary>
    Private Sub Tela_Informacoes_KeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        e.Handled = True

        Select Case e.Key

            Case Key.F1

                ' Help is opened by this screen's Tela_Enum value.
                S9_Utilitarios_Dados.Arquivos_Ajuda.Abrir_Ajuda(Me.Tela_Enum)

            ' F2 through F9 follow the button order: general, contacts, sales/entries, service
            ' orders, payables, receivables, client account, credits.
            Case Key.F2
                If Me.B_Geral.IsEnabled Then
                    Me.B_Geral_Click()
                End If

            Case Key.F3
                If Me.B_Contatos.IsEnabled Then
                    Me.B_Contatos_Click()
                End If

            Case Key.F4
                If Me.B_Vendas_Entradas.IsEnabled Then
                    Me.B_Vendas_Entradas_Click()
                End If

            Case Key.F5
                If Me.B_OS.IsEnabled Then
                    Me.B_OS_Click()
                End If

            Case Key.F6
                If Me.B_Contas_Pagar.IsEnabled Then
                    Me.B_Contas_Pagar_Click()
                End If

            Case Key.F7
                If Me.B_Contas_Receber.IsEnabled Then
                    Me.B_Contas_Receber_Click()
                End If

            Case Key.F8
                If Me.B_Conta_Cliente.IsEnabled Then
                    Me.B_Conta_Cliente_Click()
                End If

            Case Key.F9
                If Me.B_Creditos.IsEnabled Then
                    Me.B_Creditos_Click()
                End If

            ' Escape leaves the screen through the same path as the Voltar button.
            Case Key.Escape

                If Me.B_Voltar.IsEnabled Then

                    Me.B_Voltar_Click()

                End If

            Case Else

                e.Handled = False

        End Select

    End Sub

    ''' <summary>
    ''' Loaded can fire more than once, for example when the content is moved into a detached
    ''' window. The per-instance Static flag makes the first panel and the initial focus on B_Voltar
    ''' happen only the first time.
    ''' </summary>
    Private Sub Tela_Informacoes_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        Static _initialized As Boolean = False

        If _initialized Then Exit Sub

        _initialized = True

        Exibir_UserControl_Informacoes(_UC_Informacoes_Geral, B_Voltar)

    End Sub

    ''' <summary>
    ''' Each mouse entry starts a new thread-pool run of Preenche_Dados_Ultima_Compra, awaited so
    ''' the UI thread is not blocked.
    ''' </summary>
    Private Async Sub Icone_Ultima_Compra_MouseEnter(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles Icone_Ultima_Compra.MouseEnter

        Await Task.Run(Sub() Controlador.Preenche_Dados_Ultima_Compra())

    End Sub


    ''' <summary>
    ''' Asks for a destination with the WinForms save dialog and creates one spreadsheet there. Each
    ''' panel's grid then writes its controller list under its own sheet title. If the user cancels
    ''' or leaves the name empty, nothing is created.
    ''' </summary>
    Private Sub Menu_Exportar_Planilha_OnMouseUp(ByVal Sender As Object, ByVal E As System.Windows.Input.MouseButtonEventArgs)

        Dim nome_arquivo As String = Me.Controlador.Linha.Nome

        Dim destino_arq As String = ""

        'Salva o arquivo.
        Dim SaveFile As New System.Windows.Forms.SaveFileDialog
        With SaveFile
            .InitialDirectory = S9_Ambiente.Ambiente.Sistema.StartUpPath
            ' FileName carries the full path. A record named X gives StartUpPath\Informações de
            ' Cliente - X.xls as the suggestion.
            .FileName = S9_Ambiente.Ambiente.Sistema.StartUpPath & "\" & "Informações de Cliente - " & nome_arquivo & ".xls"
            .Filter = "XLS (*.xls) | *.xls"
        End With
        ' The DialogResult is stored as an Integer and compared against OK.
        Dim resultado As Integer = SaveFile.ShowDialog ' Exibe caixa de salvamento.

        'Saiu fora se não salvou.
        If resultado <> System.Windows.Forms.DialogResult.OK Then Exit Sub
        If String.IsNullOrEmpty(SaveFile.FileName) Then Exit Sub

        'salva destino arquivo.
        destino_arq = SaveFile.FileName

        ' Declared outside Try so the Catch block can dispose a document that was only partly
        ' written.
        Dim document As DocumentFormat.OpenXml.Packaging.SpreadsheetDocument = Nothing

        Try

            'Abre sheet para exportacao.
            document = JaltaRio_Funcoes.OpenXml_Document_Helper.Criar_SpreadSheet(destino_arq)

            'Exporta dados.

            If Not IsNothing(Me._UC_Informacoes_Vendas_Entradas) Then

                ' Which grouping is selected in the sales panel decides both the grid and the list
                ' that are exported. When neither the month/year nor the sequence item is
                ' selected, the ungrouped full list is written.
                If Me._UC_Informacoes_Vendas_Entradas.ComboItem_Mes_Ano.IsSelected Then

                    Me._UC_Informacoes_Vendas_Entradas.DataGrid_Por_Mes_Ano.Prepara_Dados_Exportacao(document, Me.Controlador.Lista_Movimento_Mes_Ano, "Vendas Entradas por Mês Ano")

                ElseIf Me._UC_Informacoes_Vendas_Entradas.ComboItem_Sequencia.IsSelected Then

                    Me._UC_Informacoes_Vendas_Entradas.DataGrid_Por_Seq.Prepara_Dados_Exportacao(document, Me.Controlador.Lista_Movimento_Sequencia, "Vendas Entradas por Sequência")

                Else

                    Me._UC_Informacoes_Vendas_Entradas.DataGrid_Completo.Prepara_Dados_Exportacao(document, Me.Controlador.Lista_Movimento_Sem_Agrupamento, "Vendas Entradas")

                End If

            End If

            If Not IsNothing(Me._UC_Informacoes_OS) Then

                Me._UC_Informacoes_OS.DataGrid_OS.Prepara_Dados_Exportacao(document, Me.Controlador.Lista_Movimento_OS, "Ordens de Servico")

            End If

            If Not IsNothing(Me._UC_Informacoes_Pagar) Then

                Me._UC_Informacoes_Pagar.DataGrid_Pagar.Prepara_Dados_Exportacao(document, Me.Controlador.Lista_Contas_Pagar, "Contas a Pagar")

            End If

            If Not IsNothing(Me._UC_Informacoes_Receber) Then

                Me._UC_Informacoes_Receber.DataGrid_Receber.Prepara_Dados_Exportacao(document, Me.Controlador.Lista_Contas_Receber, "Contas a Receber")

            End If

            If Not IsNothing(Me._UC_Informacoes_Conta_Cliente) Then

                Me._UC_Informacoes_Conta_Cliente.DataGrid_Conta_Cliente.Prepara_Dados_Exportacao(document, Me.Controlador.Controlador_Conta_Caderno.Lista, "Conta Caderno")

            End If

            If Not IsNothing(Me._UC_Informacoes_Creditos) Then

                ' Present only if the credits panel was opened in this session. Otherwise no
                ' credit sheet is written.
                Me._UC_Informacoes_Creditos.Credito_Empresa.Prepara_Dados_Exportacao(document, Me.Controlador.Classe_Credito_Lancamento.Lista, "Crédito")

            End If

            'Salva planilha para poder continuar trabalhando.
            document.WorkbookPart.Workbook.Save()

            'Fecha planilha no sheet desligando a tag de aberta.
            document.Close()


        Catch ex As Exception

            ' Disposal releases the package if the failure happened after it was created.
            If document IsNot Nothing Then document.Dispose()

            ' The dialog opens on the parent Tela_Cli_For's root when that parent was found, and
            ' on this screen's own root otherwise.
            If Not IsNothing(Me.Tela_Pai) Then

                S9_Funcoes.Dialogo.Exibir(Me.Tela_Pai.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Normal, Nothing, Me.Menu_Exportar_Planilha, Nothing, "", TextAlignment.Center, False, True, False)

            Else

                S9_Funcoes.Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Normal, Nothing, Me.Menu_Exportar_Planilha, Nothing, "", TextAlignment.Center, False, True, False)

            End If

        End Try


    End Sub

End Class
