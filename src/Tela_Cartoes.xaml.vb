' Edit screen for card administrators, hosted inside a generic search screen that supplies the
' controller holding the row being edited. Configura must run before the screen loads. It wires
' the controller as data context, takes the general and TEF user controls from the slider, and
' builds a DirtyChecker over Grid_Host, which Loaded starts. Novo, Editar, the side list, the
' F-keys and the buttons all load a blank or found row through the controller, pausing the checker
' while the row changes and restarting it to set a new baseline. Saving runs through B_Gravar's
' validation event, which checks permission, writes, logs, and turns validation exceptions into
' field messages and dialogs.
Imports System.Data.Entity.Validation
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Funcoes
Imports S9_Funcoes.Validacoes
Imports JaltaRio_Funcoes.Teclado
Imports S9_Funcoes.Seguranca
Imports JaltaRioControls
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util.Log
Imports Log_Enum = S9_Classe_Dados.Util.Log.[Enum]
Imports S9_Ambiente
Imports JaltaRio_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Excecao.Excecoes
Imports JaltaRio_Classe_Dados.Excecoes
Imports S9_Utilitarios_Dados
Imports S9_DirtyChecker

Public Class Tela_Cartoes
    Implements ITela_Edicao_Local

    ''' <summary>
    ''' True only while Editar's background lookup runs; the side list handlers check it so a second
    ''' selection cannot start while a row is still loading.
    ''' </summary>
    Private _Editando As Boolean = False

    Private _Espera_Circular As Espera_Circular

    ''' <summary>
    ''' Host search screen assigned in Configura. Most methods dereference it, so they require
    ''' Configura to have run; Tela_Pai returns it, and Remove_Tela and Exibe_Tela_Edicao go through
    ''' it.
    ''' </summary>
    Private Tela_Busca As Tela_Busca_Simples(Of S9DbContext, Administradoras_Cartao, Administradoras_Cartao, Classe_Administradora_Cartoes, Tela_Cartoes)

    Public ReadOnly Property Tela_Enum As Enumerador.Tela_Origem_Logs
        Get
            Return Enumerador.Tela_Origem_Logs.Administradoras_Cartao
        End Get
    End Property

    Public ReadOnly Property Editando As Boolean
        Get
            Return _Editando
        End Get
    End Property

    ''' <summary>
    ''' Holds the edited row (Linha) and its context; after Configura it is the same object as
    ''' Tela_Busca.Controlador, so both names reach the same row.
    ''' </summary>
    Private WithEvents _Controlador As S9_Classes.Classe_Administradora_Cartoes


    Public Property Controlador As S9_Classes.Classe_Administradora_Cartoes
        Get
            Return _Controlador
        End Get
        Set(value As S9_Classes.Classe_Administradora_Cartoes)
            _Controlador = value
        End Set
    End Property

    ''' <summary>
    ''' Watches the controls under Grid_Host. Start takes a new baseline, Pausado suppresses
    ''' tracking during programmatic row swaps, and its DirtyChanged event drives B_Gravar.
    ''' </summary>
    Private WithEvents _DChecker As DirtyChecker

    Public ReadOnly Property DChecker As DirtyChecker
        Get
            Return _DChecker
        End Get
    End Property

#Region "TELAS"


    Public Property UC_Cartoes_Geral As UC_Cartoes_Geral
        Get
            Return _UC_Cartoes_Geral
        End Get
        Set(value As UC_Cartoes_Geral)
            _UC_Cartoes_Geral = value
        End Set
    End Property

    Dim _UC_Cartoes_Geral As UC_Cartoes_Geral
    Dim _UC_Cartoes_Contas_Filial As UC_Cartoes_Geral_Nova_Filial_Habilitada
    Dim _UC_Cartoes_TEF As UC_Cartoes_TEF
    Dim _UC_Cartoes_Contas_Filial_Nova_Conta As UC_Cartoes_Geral_Nova_Filial_Habilitada

#End Region


    ''' <summary>
    ''' Exposes the host search screen as the dockable parent.
    ''' </summary>
    Public ReadOnly Property Tela_Pai As JaltaRioControls.JaltaRioTela_Acoplavel
        Get
            Return Tela_Busca
        End Get
    End Property

    ''' <summary>
    ''' The order matters: the controller is taken from the host before it becomes the DataContext,
    ''' and the user controls get their back-reference here. The checker is created but not started;
    ''' Loaded starts it once the controls exist.
    ''' </summary>
    Public Sub Configura(Tela_Pai As Tela_Busca_Simples) Implements ITela_Edicao_Local.Configura
        Tela_Busca = Tela_Pai

        Controlador = Tela_Busca.Controlador
        DataContext = Controlador
        Busca_Lateral.DataContext = Controlador

        _UC_Cartoes_Geral = Slider_Menu.Retorna_UserControl(Of UC_Cartoes_Geral)()
        _UC_Cartoes_Geral.Tela_Pai = Me
        _UC_Cartoes_TEF = Slider_Menu.Retorna_UserControl(Of UC_Cartoes_TEF)()
        _UC_Cartoes_TEF.Tela_Pai = Me

        Me._DChecker = New DirtyChecker
        Me._DChecker.Container = Grid_Host
    End Sub


    Private Sub Tela_Cartoes_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method keeps its value per instance, so the setup below
        ' runs only on the first Loaded even if WPF raises the event again when the screen is
        ' re-attached to the visual tree.
        Static _loadedOnce As Boolean = False

        If _loadedOnce Then
            Exit Sub
        Else
            _loadedOnce = True
        End If

        ' In fiscal mode the dock/undock button is hidden.
        If Ambiente.Fiscal.Geral.Executando_Fiscal Then Botoes_Controle_Tela.Mostra_Acoplar_Desacoplar = False

        ' With 0 and no override, focus goes to Codigo if it is enabled, otherwise to Nome.
        Setar_Foco(0, False)

        ' Baseline taken after the initial bindings settle, so loading does not count as an edit.
        Me._DChecker.Start()
    End Sub

    ''' <summary>
    ''' Clique do botão voltar. Pode ser chamada manualmente (F11)
    ''' </summary>
    Public Sub B_Voltar_Click() Handles B_Voltar.Click
        ' Confirma_Cancelar_Alteracoes returning False means the user chose to keep the pending
        ' changes, so the screen stays open.
        If Me._DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) = False Then Exit Sub

        ' Disabled before the host removes it, so no further input reaches the screen during
        ' removal.
        Me.IsEnabled = False

        Me.Tela_Busca.Remove_Tela()

    End Sub

    Private Sub Botoes_Controle_Tela_Antes_Fechar(sender As Object, e As ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar
        ' Same confirmation as Voltar; closing is cancelled when the user keeps the changes.
        e.Cancelar = Not Me._DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False)
    End Sub

    ''' <summary>
    ''' Clique do botão Novo. Pode ser chamada manualmente (F5)
    ''' </summary>
    Public Sub B_Novo_Click() Handles B_Novo.Click
        ' Passes True so pending changes are confirmed first, and 0 so a fresh row is created.
        Novo(True, 0, False)
    End Sub
    ''' <summary>
    ''' Gravar um registro
    ''' </summary>
    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        ' Default focus target for error dialogs; the catch blocks replace it with the offending
        ' field.
        Dim Elemento As Control = B_Novo
        Dim Novo_Cadastro As Boolean
        Dim Mensagem_Log As String

        Try

            ' Ordem 0 marks a row never stored. Taken before Gravar_Linha, so the permission
            ' check, the log text and the log branch below all reflect the state before the write.
            Novo_Cadastro = Tela_Busca.Controlador.Linha.Ordem = 0

            ' On denial, Ocorreu_Erro tells B_Gravar that the save failed, and nothing is written.
            If Not Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Cartoes", If(Novo_Cadastro, Classe_Segurancas.Tipo_Funcao.Inserir, Classe_Segurancas.Tipo_Funcao.Alterar), B_Gravar, "", True) Then
                e.Ocorreu_Erro = True
                Exit Sub
            End If

            ' The detailed log applies only to rows that already exist (Ordem > 0) and only when
            ' the branch option is on, because there are no old values to compare for a new row.
            Dim Gravou_Log_Mais_Detalhado As Boolean = Ambiente.Filial_Atual.Instancia.Gravar_Log_Mais_Detalhado And Controlador.Linha.Ordem > 0

            Dim Log_Detalhado As Funcoes_Util_Dados.Log_Detalhado

            Log_Detalhado = New Funcoes_Util_Dados.Log_Detalhado

            If Gravou_Log_Mais_Detalhado Then
                ' Old values must be read from the change tracker before Gravar_Linha, or the
                ' comparison would have nothing from before the save.
                Log_Detalhado.Registrar_Valores_Antigos(Controlador.Linha,
                    Controlador.Contexto_Linha.ChangeTracker)
            End If

            ' Any validation or database exception from here on skips the rest of the block and
            ' lands in the matching catch below.
            Tela_Busca.Controlador.Gravar_Linha()

            ' The branch list is saved only when a branch controller exists, and only after the
            ' main row has saved.
            If Tela_Busca.Controlador.Controlador_Cartao_Filial IsNot Nothing Then
                Tela_Busca.Controlador.Controlador_Cartao_Filial.Gravar_Lista()
            End If

            ' Restores the slider items that Novo restricted for an unsaved row.
            Ajusta_Menu_Slider()

            ' A non-blocking warning attached to Nome is shown after the save succeeds.
            If UC_Cartoes_Geral.Nome.Mensagem_Atencao <> String.Empty Then
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", UC_Cartoes_Geral.Nome.Mensagem_Atencao, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.MEDIO_ALTURA_AUTOMATICA, Nothing, UC_Cartoes_Geral.Nome, Nothing, "", TextAlignment.Center, False, True, False)
            End If

            ' The code is locked once saved. Setar_Foco and Ctrl+P read Codigo.IsEnabled to tell a
            ' new record from a stored one.
            _UC_Cartoes_Geral.Codigo.IsEnabled = False
            B_Novo.Focus()

            Funcoes.Limpa_Mensagens_Erro(_UC_Cartoes_Geral)

            ' Forces the combo's IsEnabled binding to re-read its source after the save.
            Me.UC_Cartoes_Geral.Combo_Tipo_Cartao.GetBindingExpression(Button.IsEnabledProperty).UpdateTarget()

            ' New baseline, so B_Gravar disables until the next edit.
            Me._DChecker.Start()


            'Escreve no log
            If Ambiente.Filial_Atual.Instancia.Gravar_Log Then

                Mensagem_Log = IIf(Novo_Cadastro, "Gravou um novo registro", "Alterou um registro")

                Grava_Log(Mensagem_Log & " - Código " & Controlador.Linha.Codigo, Funcoes_Util_Dados.Tipo_Log.Gravar)

            End If

            If Gravou_Log_Mais_Detalhado Then

                ' Only Codigo, Nome and Inativo are compared in the detailed log; each pair maps
                ' the property name to the label shown in the log.
                Dim Lista_Log_Detalhado As New List(Of Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log)

                With Lista_Log_Detalhado

                    .Add(New Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Codigo", .Nome_Campo_Apresentar = "Código"})
                    .Add(New Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Nome", .Nome_Campo_Apresentar = "Nome"})
                    .Add(New Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Inativo", .Nome_Campo_Apresentar = "Inativo"})

                End With

                Log_Detalhado.Gravar_Log_Detalhado(Funcoes_Util_Dados.Modulo_Log.Cadastros, Enumerador.Tela_Origem_Logs.Cartoes, Lista_Log_Detalhado, " Registro " & Me.Controlador.Linha.Codigo)
            End If


            ' A second log channel written on every successful save, independent of the Gravar_Log
            ' option checked above.
            If Novo_Cadastro Then
                Mensagem_Log = "Gravou o registro " & Controlador.Linha.Codigo
                Log.Escrever(Log_Enum.Modulo.Cadastros, Log_Enum.Telas.Cartões, Log_Enum.Acao_INTERMEDIARIO.Gravar, Mensagem_Log)
            Else
                Mensagem_Log = "Alterou o registro " & Controlador.Linha.Codigo
                Log.Escrever(Log_Enum.Modulo.Cadastros, Log_Enum.Telas.Cartões, Log_Enum.Acao_INTERMEDIARIO.Gravar, Mensagem_Log)
            End If

        Catch ex_campo_obrigatorio_branco As Campo_Obrigatorio_Branco

            e.Ocorreu_Erro = True

            ' Maps the exception's field name to its control. A name not listed leaves Elemento as
            ' B_Novo, and no field gets an error message.
            Select Case ex_campo_obrigatorio_branco.Nome_Campo
                Case "Código"
                    Elemento = _UC_Cartoes_Geral.Codigo
                    _UC_Cartoes_Geral.Codigo.Mensagem_Erro = ex_campo_obrigatorio_branco.Message
                Case "Nome"
                    Elemento = _UC_Cartoes_Geral.Nome
                    _UC_Cartoes_Geral.Nome.Mensagem_Erro = ex_campo_obrigatorio_branco.Message
                Case "Bandeira"
                    Elemento = _UC_Cartoes_Geral.Bandeira
                    _UC_Cartoes_Geral.Bandeira.Mensagem_Erro = ex_campo_obrigatorio_branco.Message
                Case "Tipo"
                    Elemento = _UC_Cartoes_Geral.Combo_Tipo_Cartao
                    _UC_Cartoes_Geral.Combo_Tipo_Cartao.Mensagem_Erro = ex_campo_obrigatorio_branco.Message
            End Select

            Dim Dialogo As New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", ex_campo_obrigatorio_branco.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.MEDIO_ALTURA_AUTOMATICA, Nothing, Elemento, False, "", True, False)
            ' These fields live on the general tab at index 0, so the slider returns there once
            ' the dialog closes.
            AddHandler Dialogo.Dialogo_Concluido, Sub(d As Dialogo, Argumentos As Dialogo_Concluido_EventArgs)
                                                      If Slider_Menu.SelectedIndex <> 0 Then Slider_Menu.SelectedIndex = 0
                                                  End Sub

        Catch ex_campo_Incorreto As Campo_Incorreto

            e.Ocorreu_Erro = True

            ' For Excluir_Filiais the user is asked. Sim removes the branches the card cannot
            ' accept and runs this same validation again with the same arguments; Não leaves the
            ' save marked as failed.
            If ex_campo_Incorreto.Nome_Campo = "Excluir_Filiais" Then
                Dim Dialogo As New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", ex_campo_Incorreto.Message, {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Sim", Tamanhos_Dialogo_Modal.MEDIO_ALTURA_AUTOMATICA, Nothing, Elemento, False, "", True, False)
                AddHandler Dialogo.Dialogo_Concluido, Sub(d, Argumentos)
                                                          If d.Botao_Selecionado = "Sim" Then
                                                              Controlador.Remover_Filiais_Com_Dados_Nao_Aceitos_em_Cartao()
                                                              B_Gravar_Valida_Gravacao(sender, e)
                                                              Exit Sub
                                                          End If
                                                      End Sub
                Exit Sub
            ElseIf ex_campo_Incorreto.Nome_Campo = "Tipo" Then
                ' For Tipo, the general tab is selected, the combo gets an attention message, and
                ' FocusTipoCartao runs when the dialog closes. Other field names only set
                ' Ocorreu_Erro.
                Slider_Menu.Seleciona_UserControl(_UC_Cartoes_Geral, Nothing)
                _UC_Cartoes_Geral.Combo_Tipo_Cartao.Mensagem_Atencao = ex_campo_Incorreto.Message
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex_campo_Incorreto.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.MEDIO_ALTURA_AUTOMATICA, Nothing, Nothing, AddressOf FocusTipoCartao, "", TextAlignment.Center, False, True, False)
            End If


        Catch ex_codigo_duplicado As Chave_Duplicada   'Falhou na gravação por chave duplicada

            e.Ocorreu_Erro = True

            ' A duplicate key is reported on the Codigo field, and the dialog returns focus there.
            UC_Cartoes_Geral.Codigo.Mensagem_Erro = ex_codigo_duplicado.Frase_Geral_Codigo

            Dim Dialogo_1 As New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", ex_codigo_duplicado.Frase_Geral_Codigo, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.MEDIO_ALTURA_AUTOMATICA, Nothing, UC_Cartoes_Geral.Codigo, False, "", True, False)

        Catch ex As Exception

            ' Any other failure shows its message and returns focus to Elemento, which is still
            ' B_Novo here.
            e.Ocorreu_Erro = True
            Dim Dialogo As New Dialogo(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.MEDIO_ALTURA_AUTOMATICA, Nothing, Elemento, False, "", True, False)

        End Try

    End Sub

    ''' <summary>
    ''' Callback for the Tipo dialog, so focus lands on the combo after the dialog closes.
    ''' </summary>
    Private Sub FocusTipoCartao()
        _UC_Cartoes_Geral.Combo_Tipo_Cartao.Focus()
    End Sub

    Private Sub _DChecker_DirtyChanged(sender As Object, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' The save button is enabled exactly while the checker reports unsaved changes.
        B_Gravar.IsEnabled = e.Dirty
        Verifica_Foco_Travado()
    End Sub

    Private Async Sub Verifica_Foco_Travado()
        Await Task.Delay(100)
    End Sub

    ''' <summary>
    ''' Runs only when the code field is empty. The controller fills the next code, and Editar is
    ''' then called with that code as both the lookup value and Procura_Codigo. For example, with
    ''' code "15", a stored record 15 is loaded. If none exists, the nonzero Procura_Codigo skips
    ''' the blank row and the not-found dialog, and the checker is not restarted, so the new code
    ''' stays pending for saving.
    ''' </summary>
    Public Sub Proximo_Codigo()

        If _UC_Cartoes_Geral.Codigo.Text <> "" Then Exit Sub

        'Buscar próximo código
        Tela_Busca.Controlador.Proximo_Codigo(9999, "Codigo", False, 0, "Ordem_Filial", "", False)

        'Editar o próximo código
        Editar(_UC_Cartoes_Geral.Codigo.Text, True, _UC_Cartoes_Geral.Codigo.Text, False)

    End Sub

    ''' <summary>
    ''' Acontece quando alguém clicou num item da busca, e antes de mudar o item selecionado.
    ''' É usado para verificação se tem registros não salvos e para verificar se o cadastro está travado aguardando alguma resposta de webservice
    ''' </summary>
    Private Sub Busca_Lateral_Preparando_Para_Mover(sender As Object, ByRef e As JaltaRioControls.Preparando_Para_MoverEventArgs) Handles Busca_Lateral.Preparando_Para_Mover

        'Não permite alterar o item do sider se estiver com travado
        If Busca_Lateral.IsEnabled = False OrElse _Editando Then
            e.Cancelar_Mover = True
            Exit Sub
        End If

        ' Cancels the move when the user keeps pending changes.
        e.Cancelar_Mover = Not Me._DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False)

        If Not e.Cancelar_Mover Then
            ' Paused so the row swap Editar is about to do is not tracked as an edit; Editar
            ' unpauses it.
            Me._DChecker.Pausado = True
        End If

    End Sub


    Private Sub Busca_Lateral_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Busca_Lateral.SelectionChanged

        ' -1 means nothing is selected, so there is nothing to load.
        If Busca_Lateral.SelectedIndex = -1 Then Exit Sub

        If _Editando Then Exit Sub

        ' Asks again here because a selection can change without going through
        ' Preparando_Para_Mover. If the same record is reselected, nothing reloads.
        If Me._DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) = False Then Exit Sub

        'Se estiver selecionando o mesmo registro (ou se cancelou a mudança) então aborta o método.
        If Controlador.Linha.Ordem = CType(Busca_Lateral.SelectedItem, Administradoras_Cartao).Ordem Then Exit Sub

        'Se chegou até aqui, então o item selecionado deve ser editado.
        Editar(CType(Busca_Lateral.SelectedItem, Administradoras_Cartao).Ordem, False, 0, True)

    End Sub

    ''' <summary>
    ''' Verifica se a pessoa apertou F2 (Gravar), F5 (Novo), Escape (Sair) e F11 (Voltar)
    ''' </summary>
    Private Sub Tela_Cartoes_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Marked handled up front; only the Case Else of the plain-key branch clears it, so
        ' recognized F-keys and any key pressed with Ctrl do not propagate further.
        e.Handled = True

        If IsKeyDown(Keyboard.PrimaryDevice, Teclas_Sistema.Ctrl) Then
            Select Case e.Key

                Case Key.P
                    'Para não confundir o usuário, quando tem algum registro sendo editado...
                    'não gera o próximo código quado aperta Ctrl + P
                    If _UC_Cartoes_Geral.Codigo.IsEnabled Then
                        ' Codigo is enabled only for an unsaved record, so Ctrl+P never changes
                        ' the code of a stored one.
                        UC_Cartoes_Geral.Codigo_Clicou_Proximo_Codigo(sender, e)
                    End If

            End Select
        Else
            Select Case e.Key

                Case Key.F1
                    Arquivos_Ajuda.Abrir_Ajuda(Me.Tela_Enum)

                Case Key.F2
                    ' F2 saves only while B_Gravar is enabled, which means only while the checker
                    ' reports changes. Focus moves to the button before Gravar is called.
                    If B_Gravar.IsEnabled Then
                        B_Gravar.Focus()
                        B_Gravar.Gravar(False)
                    End If

                Case Key.F5
                    If B_Novo.IsEnabled Then B_Novo_Click()

                Case Key.Escape
                    If Me.Botoes_Controle_Tela.IsEnabled Then Me.Botoes_Controle_Tela.Fechar()

                Case Key.F11
                    'Voltar
                    If B_Voltar.IsEnabled Then B_Voltar_Click()

                Case Else

                    e.Handled = False

            End Select
        End If


    End Sub

    Private Sub B_Apagar_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar.Click

        ' Stops here without a dialog if delete permission is denied.
        If Not Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Cartoes", Classe_Segurancas.Tipo_Funcao.Deletar, B_Apagar, "", True) Then Exit Sub

        ' The default button is "Não", so confirming with the default keeps the record.
        Dim Dialogo_Apagar As New Dialogo(Tela_Raiz, Tela_Em_Si, "Apagar", "Deseja apagar esse registro?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.MEDIO_ALTURA_AUTOMATICA, Nothing, Nothing, False, "", True, False)

        AddHandler Dialogo_Apagar.Dialogo_Concluido,
            Sub(d As Dialogo, args As Dialogo_Concluido_EventArgs)

                If d.Botao_Selecionado = "Não" Then
                    'Se não quer apagar então volta o foco para o botão
                    B_Apagar.Focus()
                    Exit Sub
                End If


                Dim Ordem As Integer

                Dim SubTitulo As String
                Try

                    ' Values are captured before Apagar_Linha, so the log entries describe the
                    ' deleted record.
                    Ordem = _Controlador.Linha.Codigo
                    SubTitulo = "Ordem:" & Me._Controlador.Linha.Ordem & " Código:" & _Controlador.Linha.Codigo &
                        " Nome:" & _Controlador.Linha.Nome

                    _Controlador.Apagar_Linha()

                    Grava_Log("Apagou registro: " & Ordem, Funcoes_Util_Dados.Tipo_Log.Apagar)

                    Log.Escrever(Log_Enum.Modulo.Cadastros, Log_Enum.Telas.Cartões, Log_Enum.Acao_BASICO.Apagar, SubTitulo)

                    ' A fresh baseline first means B_Novo_Click finds nothing pending and opens a
                    ' blank row without asking.
                    _DChecker.Start()
                    B_Novo_Click()

                Catch ex_exclusao_banco As Falha_Insercao
                    'Avisar que não consegui apagar e tchau

                    Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex_exclusao_banco.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.MEDIO_ALTURA_AUTOMATICA, Nothing, B_Voltar, Nothing, "", TextAlignment.Center, False, True, False)

                Catch ex_exclusao_sistema As Falha_Exclusao
                    'Cliente não tem permissão para apagar

                    Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex_exclusao_sistema.Mensagem_Geral, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.MEDIO_ALTURA_AUTOMATICA, Nothing, B_Apagar, Nothing, "", TextAlignment.Center, False, True, False)

                Catch ex As Exception

                    ' Any other failure is shown, and focus returns to the delete button.
                    Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.MEDIO_ALTURA_AUTOMATICA, Nothing, B_Apagar, Nothing, "", TextAlignment.Center, False, True, False)

                End Try

            End Sub
    End Sub

    ''' <summary>
    ''' Returns False when there is no host or the user keeps pending changes. Novo_Codigo 0 creates
    ''' a new row; a nonzero value keeps the current row and only overwrites its code.
    ''' </summary>
    Public Function Novo(Optional ByVal Verificar_DChecker As Boolean = False, Optional ByVal Novo_Codigo As Object = 0, Optional Ignorar_Foco As Boolean = False) As Boolean Implements ITela_Edicao_Local.Novo

        If Tela_Busca Is Nothing Then Return False

        ' Without a parent the screen is not displayed, so the host is asked to show it.
        If Me.Parent Is Nothing Then
            Tela_Busca.Exibe_Tela_Edicao()
        End If

        If Verificar_DChecker Then

            If Me._DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) = False Then
                Return False
            End If

        End If

        Funcoes.Limpa_Mensagens_Erro(_UC_Cartoes_Geral)

        B_Gravar.Ocultar_Gravado()
        Busca_Lateral.Limpar(True)

        _UC_Cartoes_Geral.Codigo.IsEnabled = True

        ' Only a blank-row request swaps rows. The checker is paused so the swap and the resets
        ' are not tracked, and the slider is restricted until Ajusta_Menu_Slider runs after a
        ' save.
        If Novo_Codigo = 0 Then

            Me._DChecker.Pausado = True

            Tela_Busca.Controlador.Nova_Linha()

            _UC_Cartoes_Geral.Combo_Tipo_Cartao.SelectedIndex = -1
            Me.Slider_Menu.SelectedIndex = 0

            Slider_Menu.Habilita_Desabilita_Items(Of UC_Cartoes_Geral)(False, Nothing)
        End If

        ' For example, Novo(False, 25) keeps the current row, sets Codigo to 25, and focuses Nome
        ' because 25 > 0. The checker is not restarted, so the change stays pending.
        Tela_Busca.Controlador.Linha.Codigo = Novo_Codigo

        Setar_Foco(Novo_Codigo, Ignorar_Foco)

        ' Unpaused only after all programmatic changes are done, so later user edits are tracked.
        Me._DChecker.Pausado = False

        If Novo_Codigo = 0 Then Me._DChecker.Start()

        Return True

    End Function

    ''' <summary>
    ''' Edita o cadastro que tenha sido passado por parâmetro
    ''' </summary>
    Public Async Sub Editar(ByVal Valor_Localizar As Object, Optional Volta_Primeira_Aba As Boolean = True, Optional Procura_Codigo As Object = 0, Optional Usar_Ordem As Boolean = False) Implements ITela_Edicao_Local.Editar

        ' Both are set before the await, so list clicks during the lookup are refused by the side
        ' list handlers.
        _Editando = True
        Busca_Lateral.IsEnabled = False

        ' Acha1 runs on a thread-pool thread. UI work for a failed lookup is marshalled back
        ' through the Dispatcher, and the blank row and the not-found dialog occur only when no
        ' preset code was passed.
        Await Task.Run(Sub()
                           If Not Tela_Busca.Controlador.Acha1(Valor_Localizar, Volta_Primeira_Aba, Usar_Ordem) Then
                               Dispatcher.BeginInvoke(Sub()
                                                          If Procura_Codigo = 0 Then
                                                              Tela_Busca.Controlador.Nova_Linha()
                                                              Dialogo_Modal.Mostrar("Atenção", "O registro não foi encontrado.", B_Novo, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.MEDIO_ALTURA_AUTOMATICA)
                                                          End If
                                                      End Sub)
                           End If
                       End Sub)

        ' The host shows the screen if it is not yet attached.
        If Me.Parent Is Nothing Then
            Tela_Busca.Exibe_Tela_Edicao()
        End If

        Busca_Lateral.IsEnabled = True
        _Editando = False

        ' A preset code sends focus to Nome; otherwise Codigo gets focus for a new record and Nome
        ' for a stored one.
        Setar_Foco(Procura_Codigo, False)

        ' Undoes the pause set in Preparando_Para_Mover or Novo.
        Me._DChecker.Pausado = False

        ' The baseline is reset only for a plain lookup. With a preset code, the code change
        ' remains pending so it can be saved.
        If Procura_Codigo = 0 Then Me._DChecker.Start()

    End Sub

    ''' <summary>
    ''' Focus depends on the slider tab. On tab 0, the user control gets focus first and then the
    ''' field. On tab 1, the TEF option gets focus. Other tabs are left unchanged, and Ignorar_Foco
    ''' skips everything.
    ''' </summary>
    Public Sub Setar_Foco(Optional ByVal Procura_Codigo As Object = 0, Optional Ignorar_Foco As Boolean = False) Implements ITela_Edicao_Local.Setar_Foco

        If Ignorar_Foco Then Exit Sub

        If Slider_Menu.SelectedIndex = 0 Then
            _UC_Cartoes_Geral.Focus()

            If Procura_Codigo > 0 Then
                _UC_Cartoes_Geral.Nome.Focus()
            Else
                If _UC_Cartoes_Geral.Codigo.IsEnabled Then
                    _UC_Cartoes_Geral.Codigo.Focus()
                Else
                    _UC_Cartoes_Geral.Nome.Focus()
                    ' For a stored record the name is selected, so typing replaces it.
                    _UC_Cartoes_Geral.Nome.SelectAll()
                End If

            End If
        ElseIf Slider_Menu.SelectedIndex = 1 Then
            _UC_Cartoes_TEF.Usar_Config_Cartao.Focus()
        End If

    End Sub

    ''' <summary>
    ''' When the running version is Conectado, the typed overload enables items of the branch
    ''' user-control type; otherwise the untyped overload is used. Called after each successful
    ''' save.
    ''' </summary>
    Sub Ajusta_Menu_Slider()

        If Ambiente.Sistema.Instancia.Versao_ACP_Rodando = Ambiente.Versao_Shop.Conectado Then
            Slider_Menu.Habilita_Desabilita_Items(Of UC_Cartoes_Geral_Nova_Filial_Habilitada)(True, Nothing)
        Else
            Slider_Menu.Habilita_Desabilita_Items(True, Nothing)
        End If

    End Sub
#Region "LOG"

    ''' <summary>
    ''' Writes a Cadastros-module entry for this screen at the Desktop_Lite level, recording the
    ''' current row's Nome and the current branch's Ordem with the given description and type.
    ''' </summary>
    Public Sub Grava_Log(Descricao As String, Tipo As Funcoes_Util_Dados.Tipo_Log)

        Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.Cadastros, Tela_Enum, Tipo,
                    Funcoes_Util_Dados.Nivel_Log.Desktop_Lite, Descricao, 0, 0, Controlador.Linha.Nome,
                    Ambiente.Filial_Atual.Instancia.Ordem, 0, False)

    End Sub

#End Region

End Class
