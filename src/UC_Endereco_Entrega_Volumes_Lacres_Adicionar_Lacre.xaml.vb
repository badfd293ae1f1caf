' Provides the panel where a seal number is entered for a delivery volume, either as a new row or
' by editing an existing one, using the seal controller reached through the parent screen. Novo or
' Editar prepare the controller row, slide the panel in and start the dirty checker. Edits then
' enable B_Gravar, whose validation handler checks and writes the row. Leaving by the back button,
' Escape or the header's close always goes through B_Voltar_Click, which asks before discarding
' changes and reloads the parent's grid only after a save.
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports JaltaRioControls
Imports S9_Funcoes.Animacoes
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports S9_DirtyChecker
Imports S9_Excecao
Imports System.Windows.Input

Public Class UC_Endereco_Entrega_Volumes_Lacres_Adicionar_Lacre
    ''' <summary>
    ''' Watches edits inside Tela_Raiz, and its DirtyChanged event decides whether B_Gravar is
    ''' enabled.
    ''' </summary>
    Private WithEvents _DChecker As DirtyChecker
    ''' <summary>
    ''' Set after a successful save and never cleared, so from then on leaving this panel reloads
    ''' the parent's grid instead of only returning focus.
    ''' </summary>
    Private _Gravou As Boolean = False
    Public Property Tela_Pai As UC_Endereco_Entrega_Volumes_Lacres
    ''' <summary>
    ''' Reads through Tela_Pai, so Tela_Pai must be assigned before Novo, Editar or the Loaded
    ''' handler run, or this throws.
    ''' </summary>
    Public ReadOnly Property Controlador As Classe_Entrega_Lacres
        Get
            Return Tela_Pai.Controlador.Controlador_Lacres
        End Get
    End Property

    Public Sub New()

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().
        _DChecker = New DirtyChecker
        ' Tela_Raiz is created by InitializeComponent, which is why the container is assigned only
        ' after that call.
        _DChecker.Container = Tela_Raiz
    End Sub
    Public Sub Novo(ByVal Ordem_Volume As Integer, ByVal Grid_Raiz As Grid, ByVal Grid_Em_Si As Grid)

        'Inserindo a linha que contém os itens de pedidos para gravação.
        Controlador.Nova_Linha()

        'Adicionando os valores padrões na linha nova.
        Controlador.Linha.Ordem_Movimento_Entrega_Volumes = Ordem_Volume


        'Animação para exibição da tela.
        Modulo_Animacoes.Exibir_Tela(Me,
                                     Grid_Raiz,
                                     Grid_Em_Si,
                                     True,
                                     300,
                                     0,
                                     True,
                                     Nothing,
                                     Nothing,
                                     True)

        _DChecker.Start()
    End Sub

    Public Sub Editar(ByVal Ordem_Lacre As Integer, ByVal Grid_Raiz As Grid, ByVal Grid_Em_Si As Grid)
        ' The panel is shown and tracking started only when a row with this Ordem is found.
        If Controlador.Acha1(Function(L) L.Ordem = Ordem_Lacre) Then
            'Animação para exibição da tela.
            Modulo_Animacoes.Exibir_Tela(Me,
                                         Grid_Raiz,
                                         Grid_Em_Si,
                                         True,
                                         300,
                                         0,
                                         True,
                                         Nothing,
                                         Nothing,
                                         True)

            _DChecker.Start()
        Else

            ' When nothing matches, the panel stays hidden, and the parent's B_Editar goes in the
            ' last argument, the slot the save handler uses for the field to focus.
            Dialogo.Exibir(_Tela_Pai.Tela_Raiz,
                           Tela_Em_Si,
                           "Atenção",
                           "Registro não encontrado.",
                           Nothing,
                           Nothing,
                           False,
                           "",
                           S9_Funcoes.Tamanhos_Dialogo_Modal.Médio, , _Tela_Pai.B_Editar)

        End If
    End Sub

    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        B_Gravar.IsEnabled = e.Dirty
    End Sub

    Private Sub UC_Endereco_Entrega_Volumes_Lacres_Adicionar_Lacre_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Marked handled first so that Escape and F2 are consumed even when their button is
        ' disabled. Case Else undoes this so that other keys keep bubbling.
        e.Handled = True
        Select Case e.Key
            Case Key.Escape
                If B_Voltar.IsEnabled Then
                    B_Voltar_Click()
                End If
            Case Key.F2
                If B_Gravar.IsEnabled Then
                    ' Moving focus to B_Gravar takes it off the field being typed in, so a binding
                    ' that updates on lost focus pushes its value before Gravar runs.
                    B_Gravar.Focus()
                    B_Gravar.Gravar()
                End If

            Case Else
                e.Handled = False
        End Select
    End Sub
    Private _Tela_Carregada As Boolean
    Private Sub Tela_Carregada() Handles Me.Loaded
        ' Loaded can fire again when the control re-enters the visual tree, so the DataContext and
        ' first focus are applied only once.
        If _Tela_Carregada Then
            Exit Sub
        End If
        _Tela_Carregada = True

        Me.DataContext = Controlador

        Text_Lacre.Focus()

    End Sub
    Private Sub B_Gravar_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        Dim Control As Control = Nothing

        Dim sMsg As String = String.Empty
        ' Validar_Linha runs first so that a failed check throws before Gravar_Linha writes
        ' anything. Either catch sets Ocorreu_Erro so that the button knows the save failed.
        Try
            'Procedimento que fará a gravação e estrutura os erros de campos obrigatorios que tem propriedade de erro e mensagem.
            Controlador.Validar_Linha()

            'Gravando Linha.
            Controlador.Gravar_Linha()
            _Gravou = True

            _DChecker.Start()

            'Colocando foco no botão voltar.
            B_Voltar.Focus()
        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
            e.Ocorreu_Erro = True
            sMsg = ex.Message
            ' Only "N° do Lacre" maps to a control. For any other field, and in the general catch,
            ' Control stays Nothing and the dialog gets no control to return to.
            Select Case ex.Nome_Campo
                Case "N° do Lacre"

                    Control = Text_Lacre
                    Text_Lacre.Mensagem_Erro = ex.Message        'Adicionando mensagem de erro ao campo obrigatório.
            End Select

            Dialogo.Exibir(_Tela_Pai.Tela_Raiz,
                          Tela_Em_Si,
                          "Atenção",
                          sMsg,
                          Nothing, Nothing,
                          False,
                          "",
                          S9_Funcoes.Tamanhos_Dialogo_Modal.Médio, , Control)

        Catch ex As Exception
            e.Ocorreu_Erro = True
            sMsg = ex.Message

            Dialogo.Exibir(_Tela_Pai.Tela_Raiz,
                          Tela_Em_Si,
                          "Atenção",
                          sMsg,
                          Nothing, Nothing,
                          False,
                          "",
                          S9_Funcoes.Tamanhos_Dialogo_Modal.Médio, , Control)

        End Try

    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        'Verficando se existe alguma alteração antes de cancelar a tela.
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Voltar, "Existem alterações não gravadas. Deseja sair assim mesmo?") Then

            ' Stops here when the user declines to discard unsaved changes.
            Exit Sub

        End If

        ' After a save, a spinner is shown on the parent and its controller searches again by the
        ' current Ordem_Movimento. Without a save, Retorna_Foco is passed to the hide call
        ' instead.
        If _Gravou Then


            'Voltando para tela Padrão.
            Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Nothing, False)

            'Sumir com a tela de manutenção do campo sobre savar.
            Tela_Pai.Mostra_Espera_Circular()

            'Recarregando grid com linhas mostradas e quantidade total de linhas.
            Tela_Pai.Controlador.Pesquisar(Tela_Pai.Controlador.Linha.Ordem_Movimento)
        Else
            'Voltando para tela Padrão.
            Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, AddressOf Tela_Pai.Retorna_Foco, False)

        End If

    End Sub
    Private Sub Cabecalho_Antes_Fechar(sender As Object, e As ControleTelaEventArgs) Handles Cabecalho.Antes_Fechar
        ' Cancelling the header's own close routes it through B_Voltar_Click, so the
        ' unsaved-changes prompt and the grid reload apply there too.
        e.Cancelar = True
        B_Voltar_Click()
    End Sub

End Class
