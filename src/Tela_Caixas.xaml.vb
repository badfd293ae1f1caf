' Edits one Caixas record through a Classe_Caixas controller that it takes from its parent search
' screen. Configura must run first, because it sets the DataContext, fetches the tab user controls
' from Slider_Menu and creates the DirtyChecker, and every later handler relies on these. Records
' arrive through Novo (a blank row) or Editar (a background lookup, then focus on the dispatcher);
' the DirtyChecker is paused or restarted around these swaps. The DirtyChecker keeps B_Gravar
' enabled only while there are edits, and every way out of the record first asks whether to
' discard them. Saving runs in the B_Gravar validation handler, which checks permission, writes
' the row, logs it, and sends each validation exception back to its field and tab.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports JaltaRio_Funcoes
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util
Imports S9_Ambiente
Imports S9_Classes
Imports S9_Excecao
Imports S9_Funcoes
Imports S9_Funcoes.Funcoes
Imports S9_Funcoes.Seguranca
Imports S9_DirtyChecker
Imports S9_Utilitarios_Dados

''' <summary>
''' Implementing ITela_Edicao_Local lets the generic search screen drive this screen through
''' Configura, Novo, Editar and Setar_Foco.
''' </summary>
Public Class Tela_Caixas
    Implements ITela_Edicao_Local
    ''' <summary>
    ''' Read only by Busca_Lateral_Preparando_Para_Mover, where True cancels every move in the side
    ''' list.
    ''' </summary>
    Private _Editando As Boolean = False
    ''' <summary>
    ''' Identifies this screen to Grava_Log and to the F1 help lookup.
    ''' </summary>
    Public ReadOnly Property Tela_Enum As Enumerador.Tela_Origem_Logs
        Get
            Return Enumerador.Tela_Origem_Logs.Caixas
        End Get
    End Property
    Private _Tela_Busca As Tela_Busca_Simples(Of S9DbContext, Caixas, Caixas, Classe_Caixas, Tela_Caixas)
    Property Tela_Busca As Tela_Busca_Simples(Of S9DbContext, Caixas, Caixas, Classe_Caixas, Tela_Caixas)
        Get
            Return _Tela_Busca
        End Get
        Set(value As Tela_Busca_Simples(Of S9DbContext, Caixas, Caixas, Classe_Caixas, Tela_Caixas))
            _Tela_Busca = value
        End Set
    End Property
    Private _Controlador As Classe_Caixas
    Property Controlador As Classe_Caixas
        Get
            Return _Controlador
        End Get
        Set(value As Classe_Caixas)
            _Controlador = value
        End Set
    End Property
    ''' <summary>
    ''' Declared WithEvents so _DChecker_DirtyChanged can drive B_Gravar. It watches Grid_Host from
    ''' Configura onward and is restarted after loading, saving and deleting.
    ''' </summary>
    Public WithEvents _DChecker As DirtyChecker
    ''' <summary>
    ''' Exposes the search screen under its dockable base type.
    ''' </summary>
    ReadOnly Property Tela_Pai As JaltaRioControls.JaltaRioTela_Acoplavel
        Get
            Return _Tela_Busca
        End Get
    End Property
    ''' <summary>
    ''' The controller from the search screen becomes the DataContext, so the bindings of all tab
    ''' user controls read the same row. Each tab control is looked up by type in Slider_Menu, and
    ''' all but the Sangria one get Me as Tela_Pai.
    ''' </summary>
    Public Sub Configura(Tela_Pai As Tela_Busca_Simples) Implements ITela_Edicao_Local.Configura
        _Tela_Busca = Tela_Pai
        _Controlador = _Tela_Busca.Controlador
        DataContext = _Controlador

        _UC_Caixas_Geral = Slider_Menu.Retorna_UserControl(Of UC_Caixas_Geral)
        _UC_Caixas_Geral.Tela_Pai = Me

        _UC_Caixas_Movimento = Slider_Menu.Retorna_UserControl(Of UC_Caixas_Movimentar_Caixa)
        _UC_Caixas_Movimento.Tela_Pai = Me

        _UC_Caixas_Transferir_Venda = Slider_Menu.Retorna_UserControl(Of UC_Caixas_Transferir_Caixa)
        _UC_Caixas_Transferir_Venda.Tela_Pai = Me

        _UC_Caixas_Fazer_Venda = Slider_Menu.Retorna_UserControl(Of UC_Caixas_Fazer_Venda)
        _UC_Caixas_Fazer_Venda.Tela_Pai = Me

        _UC_Caixas_Desfazer_Venda = Slider_Menu.Retorna_UserControl(Of UC_Caixas_Desfazer_Venda)
        _UC_Caixas_Desfazer_Venda.Tela_Pai = Me

        _UC_Caixas_Sangria = Slider_Menu.Retorna_UserControl(Of UC_Caixas_Sangria)

        ' Created here, so any handler that touches _DChecker needs Configura to have run before
        ' it.
        _DChecker = New DirtyChecker
        _DChecker.Container = Grid_Host

        ' In fiscal execution the Sangria slider item is hidden, while its user control is still
        ' fetched above.
        If Ambiente.Fiscal.Geral.Executando_Fiscal Then
            Item_Sangria.Visibility = Visibility.Collapsed
        End If
    End Sub
    Public Sub B_Voltar_Click() Handles B_Voltar.Click
        ' Returns when the user keeps the pending edits. Otherwise the screen is disabled so it
        ' takes no more input while the search screen is removed.
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar) Then Exit Sub
        Me.IsEnabled = False
        ' fecha a tela de busca
        _Tela_Busca.Remove_Tela()
    End Sub
    Private Sub Botoes_Controle_Tela_Antes_Fechar(sender As Object, e As JaltaRioControls.ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar
        ' Cancels the close whenever the user declines to discard changes.
        e.Cancelar = Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar)
    End Sub
    Private _UC_Caixas_Geral As UC_Caixas_Geral
    Private _UC_Caixas_Movimento As UC_Caixas_Movimentar_Caixa
    Private _UC_Caixas_Fazer_Venda As UC_Caixas_Fazer_Venda
    Private _UC_Caixas_Desfazer_Venda As UC_Caixas_Desfazer_Venda
    Private _UC_Caixas_Transferir_Venda As UC_Caixas_Transferir_Caixa
    Private _UC_Caixas_Sangria As UC_Caixas_Sangria
    Private _Espera_Circular As Espera_Circular
    ''' <summary>
    ''' Evaluated once, when the instance is created.
    ''' </summary>
    Private _Permite_Abrir_Configuracao As Boolean = Classe_Permissoes_Telas_Configuracao.CADASTRO_CAIXAS
    ''' <summary>
    ''' Each failure path sets e.Ocorreu_Erro so B_Gravar knows the save did not succeed.
    ''' Posicionar_Campo starts as B_Novo so that a dialog for an unmapped field or an unexpected
    ''' error still has a control to focus.
    ''' </summary>
    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        Dim Posicionar_Campo As Control = B_Novo
        Dim Mensagem_Log As String
        Dim Eh_Novo_Cadastro As Boolean
        Dim Usar_Log_Detalhado As Boolean

        Try

            ' An Ordem of 0 means the row is not stored yet. This single flag picks the Incluir or
            ' Alterar permission and the wording of both logs.
            Eh_Novo_Cadastro = _Tela_Busca.Controlador.Linha.Ordem = 0

            If Not Seguranca.Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem,
                 "Caixas",
                 If(Eh_Novo_Cadastro,
                     Classe_Segurancas.Tipo_Funcao.Incluir,
                     Classe_Segurancas.Tipo_Funcao.Alterar), B_Gravar, "", True) Then

                e.Ocorreu_Erro = True
                Exit Sub
            End If

            ' Detailed logging applies only to rows that already exist (Ordem > 0) and only when
            ' the branch setting asks for it. And evaluates both operands.
            Usar_Log_Detalhado = Ambiente.Filial_Atual.Instancia.Gravar_Log_Mais_Detalhado And Controlador.Linha.Ordem > 0
            Dim Funcoes_Log_Detalhado As New Funcoes_Util_Dados.Log_Detalhado

            ' The old values must be captured before Gravar_Linha, because Gravar_Log_Detalhado
            ' compares the saved row against them afterwards.
            If Usar_Log_Detalhado Then Funcoes_Log_Detalhado.Registrar_Valores_Antigos(Controlador.Linha, Controlador.Contexto_Linha.ChangeTracker)

            ' Validation failures surface here as the exceptions caught below, so everything after
            ' this line runs only for a successful write.
            Tela_Busca.Controlador.Gravar_Linha()

            ' Restarted after the write so that B_Gravar tracks only edits made from here on.
            _DChecker.Start()

            '  agora aqui apresenta as mensagens de atencao, sem ser com as validacoes do GetErroValidation
            ' pois nao eh possivel apresentar os 2 avisos juntos
            If _UC_Caixas_Geral.Nome.Mensagem_Atencao <> String.Empty Then
                ' The Nome warning does not block the save. It is shown afterwards, with focus on
                ' Nome.
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", _UC_Caixas_Geral.Nome.Mensagem_Atencao, , , , , , , _UC_Caixas_Geral.Nome)
            End If

            ' mando isso depois da mensagem pra poder pegar o foco pra mensagem. Se fosse antes, eu teria que jogar o foco pro botao novo ao invés de deixar escondido.
            Slider_Menu.Habilita_Desabilita_Items(True)
            ' The code is locked once the record is saved. Novo unlocks it for the next new
            ' record.
            _UC_Caixas_Geral.Codigo.IsEnabled = False

            ' GRAVANDO LOG NA TABELA
            If Ambiente.Filial_Atual.Instancia.Gravar_Log Then

                Dim Texto_Opicao As String

                ' IIf returns Object, which is converted to String on assignment.
                Texto_Opicao = IIf(Eh_Novo_Cadastro, "Gravou um novo registro", "Alterou um registro")

                Grava_Log(Texto_Opicao & " - Código " & Controlador.Linha.Codigo, Funcoes_Util_Dados.Tipo_Log.Gravacao)

            End If

            ' This log is written on every successful save, whatever the Gravar_Log setting.
            If Eh_Novo_Cadastro Then
                Mensagem_Log = "Gravou o registro " & Controlador.Linha.Codigo
                Log.Log.Escrever(Log.Enum.Modulo.Produto, Log.Enum.Telas.CADASTRO_Caixas, Log.Enum.Acao_INTERMEDIARIO.Inclusao, Mensagem_Log)
            Else
                Mensagem_Log = "Alterou o registro " & Controlador.Linha.Codigo
                Log.Log.Escrever(Log.Enum.Modulo.Produto, Log.Enum.Telas.CADASTRO_Caixas, Log.Enum.Acao_INTERMEDIARIO.Alteracao, Mensagem_Log)
            End If

            If Usar_Log_Detalhado Then
                ' Only Codigo, Nome and Inativo are compared. Nome_Campo_Comparar must match the
                ' property name, while Nome_Campo_Apresentar is the label shown in the log.
                Dim Valores_Comparar As New List(Of Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log)

                Valores_Comparar.Add(New Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {
                                     .Nome_Campo_Comparar = "Codigo",
                                     .Nome_Campo_Apresentar = "Código"})
                Valores_Comparar.Add(New Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {
                                     .Nome_Campo_Comparar = "Nome",
                                     .Nome_Campo_Apresentar = "Nome"})
                Valores_Comparar.Add(New Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {
                                     .Nome_Campo_Comparar = "Inativo",
                                     .Nome_Campo_Apresentar = "Inativo"})

                Funcoes_Log_Detalhado.Gravar_Log_Detalhado(Funcoes_Util_Dados.Modulo_Log.Produto, Enumerador.Tela_Origem_Logs.Caixas, Valores_Comparar, " Registro " & Controlador.Linha.Codigo)
            End If

        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
            e.Ocorreu_Erro = True
            ' These indexes follow the order of the JaltaRioSliderItem entries in the XAML: 0
            ' general, 1 move, 2 transfer, 3 complete, 4 undo, 5 withdrawal. Reordering those
            ' items breaks the mapping. Code and Nome stay at 0.
            Dim SavedSliderIndex As Integer = 0
            ' Field names must match exactly. For example, "Supervisor" marks Busca_Supervisor,
            ' focuses it and later selects tab 5. A name not listed keeps B_Novo as the focus
            ' target and tab 0.
            Select Case ex.Nome_Campo

                Case "Código"
                    Posicionar_Campo = _UC_Caixas_Geral.Codigo
                    _UC_Caixas_Geral.Codigo.Mensagem_Erro = ex.Message

                Case "Nome"
                    Posicionar_Campo = _UC_Caixas_Geral.Nome
                    _UC_Caixas_Geral.Nome.Mensagem_Erro = ex.Message

                Case "Supervisor"
                    Posicionar_Campo = _UC_Caixas_Sangria.Busca_Supervisor
                    _UC_Caixas_Sangria.Busca_Supervisor.Mensagem_Erro = ex.Message
                    SavedSliderIndex = 5

                Case "Valor de Alerta"
                    Posicionar_Campo = _UC_Caixas_Sangria.Valor_Limite_Retirada
                    _UC_Caixas_Sangria.Valor_Limite_Retirada.Mensagem_Erro = ex.Message
                    SavedSliderIndex = 5

                Case "Funcionarios Movimento"
                    Posicionar_Campo = _UC_Caixas_Movimento.CheckBox_Funcionarios_Movimentar_Caixa
                    SavedSliderIndex = 1

                Case "Funcionarios Tranferencia"
                    Posicionar_Campo = _UC_Caixas_Transferir_Venda.CheckBox_Funcionarios_Transferir_Caixa
                    SavedSliderIndex = 2

                Case "Funcionarios Efetivacao"
                    Posicionar_Campo = _UC_Caixas_Fazer_Venda.CheckBox_Funcionarios_Fazer_Venda
                    SavedSliderIndex = 3

                Case "Funcionarios Desefetivacao"
                    Posicionar_Campo = _UC_Caixas_Desfazer_Venda.CheckBox_Funcionarios_Desfazer_Venda
                    SavedSliderIndex = 4

            End Select

            ' The dialog receives Posicionar_Campo as the control to focus.
            Dim Dialogo_Campos_Falta As New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, , , , , , , Posicionar_Campo)
            ' The tab switch waits until the dialog is concluded, and the lambda uses the
            ' SavedSliderIndex chosen above.
            AddHandler Dialogo_Campos_Falta.Dialogo_Concluido, Sub(Dialogo As Dialogo, Argumentos As Dialogo_Concluido_EventArgs)
                                                                   Slider_Menu.SelectedIndex = SavedSliderIndex
                                                               End Sub

        Catch ex As Excecoes.Validacao.Campo_Incorreto

            ' Only the two field names below get a dialog. Any other Nome_Campo just marks the
            ' save as failed.
            e.Ocorreu_Erro = True

            If ex.Nome_Campo = "Caixa_Sangria" Then
                ' Switches to the tab that owns the field before showing the dialog, so the focus
                ' target is on screen.
                Slider_Menu.Seleciona_UserControl(Of UC_Caixas_Sangria)()
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, , , , , , , _UC_Caixas_Sangria.Busca_Caixa)
                ' The inline error is set on the field after the dialog call.
                _UC_Caixas_Sangria.Busca_Caixa.Mensagem_Erro = "O caixa informado é o mesmo que está sendo visualizado."
            ElseIf ex.Nome_Campo = "Caixa_Fechamento" Then
                Slider_Menu.Seleciona_UserControl(Of UC_Caixas_Geral)()
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, , , , , , , _UC_Caixas_Geral.Busca_Caixa)
                _UC_Caixas_Geral.Busca_Caixa.Mensagem_Erro = "O caixa informado é o mesmo que está sendo visualizado."
            End If

        Catch ex As JaltaRio_Classe_Dados.Excecoes.Chave_Duplicada
            e.Ocorreu_Erro = True
            ' The same duplicate-key phrase goes both on the Codigo field and into the dialog that
            ' focuses it.
            _UC_Caixas_Geral.Codigo.Mensagem_Erro = ex.Frase_Geral_Codigo
            Dim Dialogo_Codigo_Existe As New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Frase_Geral_Codigo, , , , , , , _UC_Caixas_Geral.Codigo)

        Catch ex As Exception
            e.Ocorreu_Erro = True

            ' No field is mapped in this branch, so focus goes to B_Novo.
            Dim Dialogo_Erro As New Dialogo(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, , , , , , , Posicionar_Campo)

        End Try

    End Sub
    Private Sub _DChecker_DirtyChanged(sender As Object, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' B_Gravar stays enabled exactly while the DirtyChecker reports edits.
        B_Gravar.IsEnabled = e.Dirty
    End Sub
    ''' <summary>
    ''' Does nothing when a code is already typed. Otherwise the controller fills the next free
    ''' Codigo, capped at 9999 and scoped to the current branch through Ordem_Filial. That code is
    ''' then loaded with a nonzero Procura_Codigo, so a miss neither resets the row nor shows the
    ''' not-found dialog.
    ''' </summary>
    Public Sub Proximo_Codigo()
        If _UC_Caixas_Geral.Codigo.Text <> "" Then Exit Sub
        Tela_Busca.Controlador.Proximo_Codigo(9999, "Codigo", False, Ambiente.Filial_Atual.Instancia.Ordem, "Ordem_Filial")
        Editar(Valor_Localizar:=CInt(_UC_Caixas_Geral.Codigo.Text), Procura_Codigo:=CInt(_UC_Caixas_Geral.Codigo.Text))
        If Ambiente.Filial_Atual.Instancia.Gravar_Log Then
            ' A lookup is logged only when the row has an Ordem, that is, when it exists in
            ' storage.
            If Controlador.Linha.Ordem <> 0 Then
                Grava_Log("Buscou um registro" & " - Código " & Controlador.Linha.Codigo, Funcoes_Util_Dados.Tipo_Log.Consulta)
            End If
        End If
    End Sub
    ''' <summary>
    ''' e is ByRef so Cancelar_Mover reaches the caller. A disabled list or _Editando always blocks
    ''' the move.
    ''' </summary>
    Private Sub Busca_Lateral_Preparando_Para_Mover(sender As Object, ByRef e As JaltaRioControls.Preparando_Para_MoverEventArgs) Handles Busca_Lateral.Preparando_Para_Mover
        If Not Busca_Lateral.IsEnabled OrElse _Editando Then
            e.Cancelar_Mover = True
            Exit Sub
        End If

        e.Cancelar_Mover = Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar)
        ' When the move is allowed, the checker is paused so that loading the next record is not
        ' counted as an edit.
        If Not e.Cancelar_Mover Then _DChecker.Pausado = True
    End Sub
    Private Sub Busca_Lateral_SelectionChanged(sender As Object, e As Controls.SelectionChangedEventArgs) Handles Busca_Lateral.SelectionChanged
        ' An index of -1 means nothing is selected, so there is nothing to load.
        If Busca_Lateral.SelectedIndex = -1 Then Exit Sub
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar) Then Exit Sub

        ' Selecting the record already on screen does not reload it.
        If Controlador.Linha.Ordem = CType(Busca_Lateral.SelectedItem, Caixas).Ordem Then Exit Sub

        ' Loads by the Ordem key (Usar_Ordem) and passes Volta_Primeira_Aba as False.
        Editar(Valor_Localizar:=CType(Busca_Lateral.SelectedItem, Caixas).Ordem, Volta_Primeira_Aba:=False, Usar_Ordem:=True)
    End Sub
    Private Sub Tela_Caixas_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local keeps its value between calls on the same instance. Loaded can fire again
        ' when the control is re-added to the tree, so this setup runs only once.
        Static _isLoaded As Boolean
        If _isLoaded Then Exit Sub
        _isLoaded = True

        If Ambiente.Fiscal.Geral.Executando_Fiscal Then Botoes_Controle_Tela.Mostra_Acoplar_Desacoplar = False

        ' posso colocar o foco aqui porque o controle de abas eh o primeiro objeto da tela e eh visivel
        Setar_Foco()
        ' Starts tracking after the first load, so the initial values are not counted as edits.
        _DChecker.Start()

    End Sub
    Private Sub Tela_Caixas_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' impede todos os atalhos de outros bubbles de janela
        e.Handled = True

        ' Alt+P requests the next code only while Codigo is enabled and blank. Every other Alt
        ' combination stays handled and is swallowed.
        If Teclado.IsKeyDown(Keyboard.PrimaryDevice, Teclado.Teclas_Sistema.ALT) Then
            Select Case e.Key
                Case Key.P
                    If _UC_Caixas_Geral.Codigo.IsEnabled AndAlso String.IsNullOrWhiteSpace(_UC_Caixas_Geral.Codigo.Text) Then _UC_Caixas_Geral.Codigo_Clicou_Proximo_Codigo(Me, e)
                    ' aqui fica em return para os atalhos em geral nao interferirem na grade
                    Return
            End Select
        Else
            Select Case e.Key
                Case Key.F1
                    Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
                Case Key.F2
                    ' Focus moves to B_Gravar first so the field being edited loses focus, which
                    ' is when WPF TextBox bindings push their value by default.
                    If B_Gravar.IsEnabled Then
                        B_Gravar.Focus()
                        B_Gravar.Gravar()
                    End If
                Case Key.F5
                    If B_Novo.IsEnabled Then B_Novo_Click()
                Case Key.Escape
                    If Botoes_Controle_Tela.IsEnabled Then Botoes_Controle_Tela.Fechar()
                Case Key.F11
                    If B_Voltar.IsEnabled Then B_Voltar_Click()
                Case Else
                    ' Keys not listed above go on to other handlers.
                    e.Handled = False
            End Select
        End If

    End Sub
    Private Sub B_Novo_Click() Handles B_Novo.Click
        Novo(True)
    End Sub
    Private Sub B_Apagar_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar.Click
        ' Returns silently when the user lacks the Apagar permission.
        If Not Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Caixas",
                                                            Classe_Segurancas.Tipo_Funcao.Apagar, B_Apagar, "", True) Then Exit Sub

        ' "Não" is passed as the dialog's last argument, after the button labels and styles.
        Dim Dialogo_Apagar As New Dialogo(Tela_Raiz, Tela_Em_Si, "Apagar",
                                          "Deseja apagar esse registro?",
                                          {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, , "Não")
        AddHandler Dialogo_Apagar.Dialogo_Concluido, Sub(d As Dialogo, args As Dialogo_Concluido_EventArgs)
                                                         ' Declining only returns focus to B_Apagar.
                                                         If d.Botao_Selecionado = "Não" Then
                                                             B_Apagar.Focus()
                                                             Exit Sub
                                                         End If

                                                         Dim Ordem_Apagar As Integer
                                                         Dim Mensagem_Log As String

                                                         Try
                                                             ' Holds the row's Codigo. Like the message below, it
                                                             ' is read before Apagar_Linha runs.
                                                             Ordem_Apagar = Controlador.Linha.Codigo

                                                             Mensagem_Log = "Ordem:" & Controlador.Linha.Ordem & " Código:" & Controlador.Linha.Codigo & " Nome:" & Controlador.Linha.Nome

                                                             Controlador.Apagar_Linha()
                                                             Grava_Log("Apagou registro: " & Ordem_Apagar, Funcoes_Util_Dados.Tipo_Log.Exclusao)
                                                             Log.Log.Escrever(Log.Enum.Modulo.Produto, Log.Enum.Telas.CADASTRO_Caixas, Log.Enum.Acao_BASICO.Exclusao, Mensagem_Log)
                                                             _DChecker.Start()
                                                             ' After deletion, a blank record is opened through
                                                             ' the same path as the Novo button.
                                                             B_Novo_Click()

                                                         Catch ex As JaltaRio_Classe_Dados.Excecoes.Falha_Insercao
                                                             ' Each failure only shows a dialog, so the deleted
                                                             ' row remains on screen.
                                                             Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, , , , , , , B_Voltar)
                                                         Catch ex As JaltaRio_Classe_Dados.Excecoes.Falha_Exclusao
                                                             Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Mensagem_Geral, , , , , , , B_Apagar)

                                                         Catch ex As Exception
                                                             Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, , , , , , , B_Apagar)

                                                         End Try
                                                     End Sub
    End Sub
    ''' <summary>
    ''' Returns False when there is no search screen or the user keeps the pending edits. With
    ''' Novo_Codigo at 0 a new row is created. A nonzero value only sets Codigo on the current row;
    ''' for example, Novo(Novo_Codigo:=15) sets Codigo to 15 and focus goes to Nome.
    ''' </summary>
    Public Function Novo(Optional Verificar_DChecker As Boolean = False, Optional Novo_Codigo As Object = 0, Optional Ignorar_Foco As Boolean = False) As Boolean Implements ITela_Edicao_Local.Novo
        If Tela_Busca Is Nothing Then Return False

        ' A missing Parent means the screen is not shown yet, so the search screen is asked to
        ' display it.
        If Me.Parent Is Nothing Then Tela_Busca.Exibe_Tela_Edicao()

        If Verificar_DChecker Then
            If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar) Then Return False
        End If

        Funcoes.Limpa_Mensagens_Erro(Me)
        B_Gravar.Ocultar_Gravado()

        Busca_Lateral.Limpar()

        _UC_Caixas_Geral.Codigo.IsEnabled = True

        If Novo_Codigo = 0 Then
            ' Paused while Nova_Linha swaps the row, so the swap does not count as an edit. The
            ' slider items are disabled here, and a successful save calls
            ' Habilita_Desabilita_Items(True).
            _DChecker.Pausado = True
            Tela_Busca.Controlador.Nova_Linha()
            Slider_Menu.SelectedIndex = 0 'posiciona no grid item
            Slider_Menu.Habilita_Desabilita_Items(Of UC_Caixas_Geral)(False)
        End If

        Tela_Busca.Controlador.Linha.Codigo = Novo_Codigo
        Setar_Foco(Novo_Codigo, Ignorar_Foco)
        ' Resumed in both paths, but restarted only when a new row was created.
        _DChecker.Pausado = False
        If Novo_Codigo = 0 Then _DChecker.Start()

        Return True
    End Function
    ''' <summary>
    ''' Acha1 runs on a thread-pool thread. A miss with Procura_Codigo at 0 creates a blank row and
    ''' shows the dialog, both queued to the UI thread through BeginInvoke. After the await, showing
    ''' the screen and setting focus are also queued, with Valor_Localizar passed as the focus hint.
    ''' </summary>
    Public Async Sub Editar(Valor_Localizar As Object, Optional Volta_Primeira_Aba As Boolean = True, Optional Procura_Codigo As Object = 0, Optional Usar_Ordem As Boolean = False) Implements ITela_Edicao_Local.Editar
        Await Task.Run(Sub()
                           If Not Controlador.Acha1(Valor_Localizar, True, Usar_Ordem) Then
                               Dispatcher.BeginInvoke(Sub()
                                                          If Procura_Codigo = 0 Then
                                                              Controlador.Nova_Linha()

                                                              Dialogo_Modal.Mostrar("Atenção", "O registro não foi encontrado.", B_Novo)
                                                          End If
                                                      End Sub)
                           End If
                       End Sub)
        Dispatcher.BeginInvoke(Sub()
                                   If Me.Parent Is Nothing Then Tela_Busca.Exibe_Tela_Edicao()
                                   Setar_Foco(Valor_Localizar)
                               End Sub)

    End Sub
    ''' <summary>
    ''' On tab 0, a positive Procura_Codigo focuses Nome. Otherwise Codigo is focused when it is
    ''' enabled (a new record), or Nome with its text selected when it is not. On any other tab,
    ''' focus simply moves to the next element.
    ''' </summary>
    Public Sub Setar_Foco(Optional Procura_Codigo As Object = 0, Optional Ignorar_Foco As Boolean = False) Implements ITela_Edicao_Local.Setar_Foco
        If Ignorar_Foco Then Exit Sub

        If Slider_Menu.SelectedIndex = 0 Then
            _UC_Caixas_Geral.Focus()
            If Procura_Codigo > 0 Then
                _UC_Caixas_Geral.Nome.Focus()
            ElseIf _UC_Caixas_Geral.Codigo.IsEnabled Then
                _UC_Caixas_Geral.Codigo.Focus()
            Else
                _UC_Caixas_Geral.Nome.Focus()
                _UC_Caixas_Geral.Nome.SelectAll()
            End If
        Else
            MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
        End If

    End Sub
    Public Sub Sobe_Desce_Inativo(Desce As Boolean)
        Dim Animacao_Sobe_Desce As Storyboard
        ' Desce True plays the Desce_Inativo storyboard and False plays Sobe_Inativo. FindResource
        ' throws if the key cannot be found.
        If Desce = True Then
            Animacao_Sobe_Desce = FindResource("Desce_Inativo")
        Else
            Animacao_Sobe_Desce = FindResource("Sobe_Inativo")
        End If
        Animacao_Sobe_Desce.Begin()
    End Sub
    ''' <summary>
    ''' Reads Ordem and Nome from Controlador.Linha at call time, so the entry describes whatever
    ''' row is loaded then. In B_Apagar_Click, this call runs before B_Novo_Click replaces the row.
    ''' </summary>
    Public Sub Grava_Log(Descricao As String, Tipo As Funcoes_Util_Dados.Tipo_Log)
        Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.Produto, Tela_Enum, Tipo, Funcoes_Util_Dados.Nivel_Log.Informativo, Descricao, Controlador.Linha.Ordem,
                          0, Controlador.Linha.Nome, Ambiente.Filial_Atual.Instancia.Ordem, 0, False)
    End Sub


End Class
