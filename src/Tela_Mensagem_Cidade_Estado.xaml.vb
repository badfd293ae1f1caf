' Edit screen for messages tied to a branch, a type and a city or state, hosted by a generic
' search screen that supplies the controller whose Linha the controls bind to. Configura must run
' before anything else, because it wires the controller and creates the DirtyChecker that every
' navigation, close and new-record path asks before discarding edits. The checker's dirty state
' alone enables the save button. Leaving any key field looks up an existing message with that
' header, and saving can overwrite a duplicate header by running the save a second time with the
' duplicate check turned off.
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports S9_Classe_Dados
Imports JaltaRioControls
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_DirtyChecker
Imports S9_Funcoes.Dialogo
Imports System.Windows.Documents
Imports System.Linq
Imports Log = S9_Classe_Dados.Util.Log.Log
Imports Enum_Modulo = S9_Classe_Dados.Util.Log.[Enum].Modulo
Imports Enum_Telas = S9_Classe_Dados.Util.Log.[Enum].Telas
Imports Enum_Acao_INTERMEDIARIO = S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO
Imports Enum_Acao_BASICO = S9_Classe_Dados.Util.Log.[Enum].Acao_BASICO
Partial Public Class Tela_Mensagem_Cidade_Estado
    Implements ITela_Edicao_Local

    ''' <summary>
    ''' Screen identifier passed to the help lookup on F1 and to Gravar_Log in Grava_Log.
    ''' </summary>
    Public Property Tela_Enum() As Tela_Origem_Logs = Tela_Origem_Logs.Mensagens_Cidade_Estado
    ''' <summary>
    ''' Set only after the user confirms overwriting a duplicate header. While True, the duplicate
    ''' check in Valida_Gravacao and the unsaved-edit prompt before moving are both skipped. It is
    ''' cleared when a save attempt ends, whether or not Gravar_Linha throws.
    ''' </summary>
    Private _Ignorar_Substituir_Linha As Boolean = False
    ''' <summary>
    ''' Host search screen, set in Configura; it provides the controller, the dialog parents and
    ''' Remove_Tela for closing.
    ''' </summary>
    Public Property Tela_Busca As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Mensagem_Cidade_Estado, S9_Classe_Dados.Mensagem_Cidade_Estado, S9_Classes.Classe_Mensagem_Cidade_Estado, Tela_Mensagem_Cidade_Estado)
    Public WithEvents Controlador As Classe_Mensagem_Cidade_Estado
    ''' <summary>
    ''' A new search is assigned on each city lookup click, and WithEvents moves the
    ''' Selecionou_Entidade handler to that instance.
    ''' </summary>
    Private WithEvents _Busca_Cidades As Tela_Busca_Basicos(Of Cidades, Cidades)
    ''' <summary>
    ''' Created in Configura over Tela_Em_Si, so any handler that touches it fails if it runs before
    ''' Configura.
    ''' </summary>
    Private WithEvents _DChecker As DirtyChecker
    ''' <summary>
    ''' True only while Configura runs.
    ''' </summary>
    Private Configurando As Boolean

    ''' <summary>
    ''' Takes the controller from the host search screen rather than creating one, so both screens
    ''' work on the same controller object.
    ''' </summary>
    Public Sub Configura(ByVal Tela_Busca As Tela_Busca_Simples) Implements ITela_Edicao_Local.Configura
        Configurando = True
        Me.Tela_Busca = Tela_Busca
        Controlador = Me.Tela_Busca.Controlador
        _DChecker = New DirtyChecker()
        _DChecker.Container = Tela_Em_Si
        Configurando = False
    End Sub

    ''' <summary>
    ''' Does nothing unless the corporate option is on. Otherwise it opens a city search that lists
    ''' only rows with Ordem above zero and a non-empty name, seeded with the text already typed.
    ''' </summary>
    Private Sub Cidade_Clicou_Lupa(ByVal sender As Object, ByVal e As Clicou_LupaEventArgs) Handles Cidade.Clicou_Lupa
        If Ambiente.Seguranca.Habilita_Corporate = False Then Exit Sub
        _Busca_Cidades = New Tela_Busca_Basicos(Of Cidades, Cidades)(Tela_Raiz, Tela_Em_Si, "Cidades - Busca", Estado, Nothing, Cidade.Text,
                                                                    Nothing, Function(A) A.Ordem > 0 And A.Cidade <> "",
                                                          {"Cidade", "UF", "Ordem"}, "Cidade", {"Cidade", "Estado"}, {300, 100},
                                                                    New Thickness(200, 50, 200, 50), Cidade)
    End Sub

    ''' <summary>
    ''' Only the first selected city is used, even if the list holds several.
    ''' </summary>
    Private Sub _Busca_Cidades_Selecionou_Cidade(ByVal Cidade_Selecionada As List(Of S9_Classe_Dados.Cidades)) Handles _Busca_Cidades.Selecionou_Entidade
        Controlador.Linha.Cidade = Cidade_Selecionada.First.Cidade
    End Sub
    ''' <summary>
    ''' Shared by all five header fields. Bindings are pushed first so the lookup sees what was
    ''' typed. The checker is paused during the lookup; when a record is found, Start resumes
    ''' tracking from the loaded values, and when none is found it is just unpaused so the typed
    ''' header still counts as an edit.
    ''' </summary>
    Private Sub Campos_Chave_LostFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Filial_Busca.LostFocus, Tipo_Exibicao.LostFocus, Tipo_Mensagem.LostFocus, Estado.LostFocus, Cidade.LostFocus
        Verifica_Binding_Controles_Tela()
        _DChecker.Pausado = True
        If Controlador.Acha1_Mensagem_Pela_Cabecalho() Then
            _DChecker.Start()
        Else
            _DChecker.Pausado = False
        End If
    End Sub

    ''' <summary>
    ''' Runs before the side list moves to another row. It is skipped during a confirmed overwrite
    ''' so that no discard prompt interrupts the second save.
    ''' </summary>
    Private Sub Busca_Lateral_Preparando_Para_Mover(ByVal sender As Object, ByRef e As Preparando_Para_MoverEventArgs) Handles Busca_Lateral.Preparando_Para_Mover
        If _Ignorar_Substituir_Linha = True Then Exit Sub
        ' The move is cancelled when the user refuses to discard unsaved edits.
        e.Cancelar_Mover = Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar_Mensagem,
                                        "Existem alterações não gravadas. Deseja sair assim mesmo?")
        If e.Cancelar_Mover = False Then
            ' Pausing stops the incoming record's values from being counted as edits.
            _DChecker.Pausado = True
        End If
    End Sub

    Private Sub Busca_Lateral_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles Busca_Lateral.SelectionChanged
        ' Index -1 means the selection was cleared, so there is nothing to load.
        If Busca_Lateral.SelectedIndex = -1 Then Exit Sub
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar_Mensagem,
                                     "Existem alterações não gravadas. Deseja sair assim mesmo?") Then Exit Sub
        ' Picking the row already on screen does not reload it, so edits in progress are not
        ' overwritten.
        If Controlador.Linha.Ordem = CType(Busca_Lateral.SelectedItem, Mensagem_Cidade_Estado).Ordem Then Exit Sub
        ' Loads by Ordem with Procura_Codigo 0, so a row that cannot be found resets the form and
        ' shows a not-found message.
        Editar(CType(Busca_Lateral.SelectedItem, Mensagem_Cidade_Estado).Ordem, False, 0, True)
        ' Ordem is positive here, so Setar_Foco puts focus on the message text.
        Setar_Foco(CType(Busca_Lateral.SelectedItem, Mensagem_Cidade_Estado).Ordem)
    End Sub
    ''' <summary>
    ''' Sets e.Ocorreu_Erro on every path that does not save, including the duplicate prompt, so the
    ''' button treats the attempt as failed.
    ''' </summary>
    Private Sub B_Gravar_Mensagem_Valida_Gravacao(ByVal sender As Object, ByVal e As Valida_GravacaoEventArgs) Handles B_Gravar_Mensagem.Valida_Gravacao
        'FOI Substituido do Application.Current.MainWindow por "Tela_Busca.Tela_Em_Si" em todas as ocorrências desta Função pois A chamada do Dialogo estava travada por causa do Application.Current.MainWindow.Dispatcher
        Dim Controle_Erro As Control = Estado
        ' Controle_Erro starts as Estado, so a general exception or an unmapped required field
        ' returns the dialog to that control.
        Try
            If S9_Funcoes.Seguranca.Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Mensagens_Cidade_Estado", S9_Funcoes.Seguranca.Classe_Segurancas.Tipo_Funcao.Gravação, B_Gravar_Mensagem) = False Then
                e.Ocorreu_Erro = True
                Exit Sub
            End If
            Verifica_Binding_Controles_Tela()
            ' Read before saving: an Ordem of 0 means the row is new, and this later picks the
            ' Inclusão or Alteracao log entry.
            Dim _Cod As Boolean = (Controlador.Linha.Ordem = 0)
            ' The duplicate check runs only on the first pass; the overwrite pass sets the flag to
            ' skip it.
            If _Ignorar_Substituir_Linha = False AndAlso Controlador.Pesquisa_Mensagem_Pela_Linha() Then
                e.Ocorreu_Erro = True
                Dim Dlg As New Dialogo(Tela_Busca.Tela_Raiz, Tela_Busca.Tela_Em_Si, "Atenção", "Já existe um registro com o cabeçalho informado. Deseja substituir o registro?",
                                                 {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Nova_Mensagem)
                ' Runs after this handler has returned, so the Finally below has already cleared
                ' the flag. Setting it here keeps it on for the nested save until that save's own
                ' Finally.
                AddHandler Dlg.Dialogo_Concluido, Sub(dial As S9_Funcoes.Dialogo, args As S9_Funcoes.Dialogo_Concluido_EventArgs)
                                                      If dial.Botao_Selecionado = "Não" Then Exit Sub
                                                      _Ignorar_Substituir_Linha = True
                                                      ' The typed text is saved before the existing record
                                                      ' is loaded over Linha, then copied back, so only
                                                      ' the message text replaces the stored one.
                                                      Dim _Textos As String = Mensagem.Text
                                                      Controlador.Acha1_Mensagem_Pela_Cabecalho(False)
                                                      Controlador.Linha.Mensagem = _Textos
                                                      ' Runs this handler again. Because the existing
                                                      ' record was just loaded, Ordem is no longer 0 in
                                                      ' the usual case, and the save is logged as
                                                      ' Alteracao instead of Inclusão.
                                                      B_Gravar_Mensagem.Gravar(False)
                                                  End Sub
                Exit Sub
            End If
            ' The checker is restarted after the save so the saved values become the clean state,
            ' which disables the save button again.
            Controlador.Gravar_Linha()
            B_Nova_Mensagem.Focus()
            _DChecker.Start()
            Dim Cidade_Texto As String = If(Controlador.Linha.Tipo = "E", "Estado", "Cidade")
            ' A state-level message has an empty Cidade, so the state is logged in its place; for
            ' example Cidade "" and Estado "SP" log "para SP".
            Dim Cidade_Valor As String = If(Controlador.Linha.Cidade = "", Controlador.Linha.Estado, Controlador.Linha.Cidade)
            Dim Log_Descr As String = ""
            If _Cod Then
                Log_Descr = "Gravou mensagem do tipo " & Controlador.Linha.Tipo & " para " & Cidade_Valor
                Log.Escrever(Enum_Modulo.Cadastros, Enum_Telas.Mensagens_Cidade_Estado, Enum_Acao_INTERMEDIARIO.Inclusão, Log_Descr)
            Else
                Log_Descr = "Alterou mensagem do tipo " & Controlador.Linha.Tipo & " para " & Cidade_Valor
                Log.Escrever(Enum_Modulo.Cadastros, Enum_Telas.Mensagens_Cidade_Estado, Enum_Acao_INTERMEDIARIO.Alteracao, Log_Descr)
            End If
            _Ignorar_Substituir_Linha = False
        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            e.Ocorreu_Erro = True
            Select Case ex.Nome_Campo
                Case "Filial"
                    Controle_Erro = Filial_Busca
                    Filial_Busca.Mensagem_Erro = ex.Message
                Case "Tipo"
                    Controle_Erro = Tipo_Mensagem
                    Tipo_Mensagem.Mensagem_Erro = ex.Message
                Case "Cidade"
                    Controle_Erro = Cidade
                    Cidade.Mensagem_Erro = ex.Message
                Case "Estado"
                    Controle_Erro = Estado
                    Estado.Mensagem_Erro = ex.Message
                Case "Mensagem"
                    Controle_Erro = Mensagem
                    Mensagem.Mensagem_Erro = ex.Message
            End Select
            Dialogo.Exibir(Tela_Busca.Tela_Raiz, Tela_Busca.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Controle_Erro)
        Catch ex As Exception
            e.Ocorreu_Erro = True
            Dialogo.Exibir(Tela_Busca.Tela_Raiz, Tela_Busca.Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Controle_Erro)
        Finally
            ' Runs on every exit, including the early Exit Sub paths, so the overwrite flag never
            ' carries over to the next save attempt.
            _Ignorar_Substituir_Linha = False
        End Try
    End Sub
    ''' <summary>
    ''' Acha1 runs on a worker thread so the lookup does not block the UI. The not-found handling
    ''' goes back through the Dispatcher because it touches controls.
    ''' </summary>
    Public Async Sub Editar(ByVal Valor_Localizar As Object, Optional Volta_Primeira_Aba As Boolean = True,
                                Optional Procura_Codigo As Object = 0, Optional Usar_Ordem As Boolean = False) Implements ITela_Edicao_Local.Editar
        Dim _Codigo_Encontrado As Long = -1
        Await Task.Run(Sub()
                           If Tela_Busca.Controlador.Acha1(Valor_Localizar) = False Then
                               Me.Dispatcher.BeginInvoke(New UiCallback(Sub()
                                                                            ' With a non-zero Procura_Codigo a failed lookup
                                                                            ' does nothing here; with 0 the form is reset to a
                                                                            ' new row and the user is told the record was
                                                                            ' missing.
                                                                            If Procura_Codigo = 0 Then
                                                                                CType(Tela_Busca.Controlador, Classe_Mensagem_Cidade_Estado).Nova_Linha()
                                                                                Dialogo_Modal.Mostrar("Atenção", "O registro não foi encontrado.", B_Nova_Mensagem, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Pequeno)
                                                                                Exit Sub
                                                                            End If
                                                                        End Sub))
                           End If
                       End Sub)
    End Sub
    ''' <summary>
    ''' Returns False, without changing anything, when there is no host screen or when the user
    ''' keeps unsaved edits.
    ''' </summary>
    Public Function Novo(Optional Verificar_DChecker As Boolean = False,
                        Optional Novo_Codigo As Object = 0, Optional Ignorar_Foco As Boolean = False) As Boolean Implements ITela_Edicao_Local.Novo
        If Tela_Busca Is Nothing Then Return False
        If Verificar_DChecker = True Then
            If _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar_Mensagem,
                                        "Existem alterações não gravadas. Deseja sair assim mesmo?") = False Then Return False
        End If
        ' For a plain new record the checker is paused while the row is reset and restarted at the
        ' end, so the blank form becomes the clean state.
        If Novo_Codigo = 0 Then
            _DChecker.Pausado = True
            Me._Tela_Busca.Controlador.Nova_Linha()
        End If
        Funcoes.Limpa_Mensagens_Erro(Me)
        CType(Controlador, Classe_Mensagem_Cidade_Estado).Nova_Linha()
        Setar_Foco(Novo_Codigo, Ignorar_Foco)
        ' With no parent the editor is not on screen yet, so the host is asked to show it.
        If Me.Parent Is Nothing Then
            Me._Tela_Busca.Exibe_Tela_Edicao()
        End If
        If Novo_Codigo = 0 Then
            _DChecker.Start()
        End If
        Return True
    End Function

    ''' <summary>
    ''' A positive code means an existing record is open, so focus goes to the message text.
    ''' Otherwise focus goes to the branch field, or to the message text when the branch field is
    ''' disabled.
    ''' </summary>
    Public Sub Setar_Foco(Optional ByVal Procura_Codigo As Object = 0, Optional ByVal Ignorar_Foco As Boolean = False) Implements ITela_Edicao_Local.Setar_Foco
        If Ignorar_Foco = True Then Exit Sub
        If Procura_Codigo > 0 Then
            Mensagem.Focus()
            Exit Sub
        End If
        Filial_Busca.Focus()
        If Filial_Busca.IsEnabled Then
            Filial_Busca.Focus()
        Else
            Mensagem.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Cancels the close when the user keeps unsaved edits; otherwise it disables the screen before
    ''' the host removes it.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_Antes_Fechar(ByVal sender As Object, ByVal e As ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar
        If _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar_Mensagem, "Existem alterações não gravadas. Deseja sair assim mesmo?") = False Then
            e.Cancelar = True
            Exit Sub
        End If
        Me.IsEnabled = False
        Tela_Busca.Remove_Tela()
    End Sub

    ''' <summary>
    ''' The save button is enabled exactly while the checker reports unsaved changes, so F2 has no
    ''' effect on a clean form.
    ''' </summary>
    Private Sub _DChecker_DirtyChanged(ByVal sender As System.Windows.DependencyObject, ByVal e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        B_Gravar_Mensagem.IsEnabled = e.Dirty
    End Sub

    Private Sub B_Nova_Mensagem_Click() Handles B_Nova_Mensagem.Click
        Novo(True)
    End Sub
    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        If _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar_Mensagem,
                                     "Existem alterações não gravadas. Deseja sair assim mesmo?") = False Then Exit Sub
        Me.IsEnabled = False
        Me.Tela_Busca.Remove_Tela()
    End Sub

    ''' <summary>
    ''' Handled is set first and cleared only for unlisted keys, so those keys go on to normal
    ''' processing. F2, F5 and F11 act only when their button is enabled.
    ''' </summary>
    Private Sub Tela_Mensagem_Cidade_Estado_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        e.Handled = True
        Select Case e.Key
            Case Key.F1 : Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
            Case Key.F2
                If B_Gravar_Mensagem.IsEnabled Then
                    B_Gravar_Mensagem.Focus()
                    B_Gravar_Mensagem.Gravar(False)
                End If
            Case Key.F5
                If B_Nova_Mensagem.IsEnabled Then
                    B_Nova_Mensagem_Click()
                End If
            Case Key.Escape
                Botoes_Controle_Tela.Fechar()
            Case Key.F11
                If B_Voltar.IsEnabled Then
                    B_Voltar_Click()
                End If
            Case Else
                e.Handled = False
        End Select
    End Sub

    ''' <summary>
    ''' Opens the branch search through the controller's branch detail, seeded with the text already
    ''' in the branch field.
    ''' </summary>
    Private Sub Filial_Busca_Clicou_Lupa(sender As Object, e As System.Windows.RoutedEventArgs) Handles Filial_Busca.Clicou_Lupa
        Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Tipo_Mensagem, Nothing, Filial_Busca.Text, Nothing, Nothing, Nothing, "Nome", Nothing, Nothing, Nothing,
                                 Filial_Busca)
    End Sub

    ''' <summary>
    ''' WPF can raise Loaded again when the control is put back into the visual tree. The Static
    ''' flag, kept per instance, limits the first focus to one time.
    ''' </summary>
    Private Sub Tela_Mensagem_Cidade_Estado_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Static Inicializado As Boolean = False
        If Inicializado Then Exit Sub
        Inicializado = True
        Setar_Foco()
    End Sub

    ''' <summary>
    ''' The user needs delete permission before the confirmation dialog appears.
    ''' </summary>
    Private Sub B_Apagar_Mensagem_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Mensagem.Click
        If S9_Funcoes.Seguranca.Classe_Segurancas.Consultar_Seguranca(S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Ordem,
                                                                      "Mensagens_Cidade_Estado", S9_Funcoes.Seguranca.Classe_Segurancas.Tipo_Funcao.Exclusão,
                                                                      B_Apagar_Mensagem) = False Then Exit Sub
        Dim Descr As Object
        Dim Detal As String
        Dim Log_Descr As String
        Dim Lin As Mensagens_Cidade_Estado_Tipo
        Dim Dlg As New Dialogo(Tela_Raiz, Tela_Em_Si, "Apagar", "Deseja apagar esse registro?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"})
        AddHandler Dlg.Dialogo_Concluido, Sub(dial As Dialogo, args As Dialogo_Concluido_EventArgs)
                                              If dial.Botao_Selecionado = "Não" Then
                                                  B_Apagar_Mensagem.Focus()
                                                  Exit Sub
                                              End If
                                              Try
                                                  ' Both log texts are built from Linha before
                                                  ' Apagar_Linha, so they describe the row being
                                                  ' deleted.
                                                  Verifica_Binding_Controles_Tela()
                                                  Descr = Controlador.Detalhe_Filial.Valor_Chave & " - " & Controlador.Detalhe_Filial.Valor_Detalhe
                                                  ' Cidade and Estado are joined with no separator;
                                                  ' for a state message Cidade is empty, so only the
                                                  ' state appears.
                                                  Log_Descr = "Ordem:" & Controlador.Linha.Ordem & " Tipo:" & Controlador.Linha.Tipo & " Cidade/Estado:" & Controlador.Linha.Cidade & Controlador.Linha.Estado
                                                  Lin = Ex_Enumeradores.Ler_Item(Of Mensagens_Cidade_Estado_Tipo, String)(Controlador.Linha.Tipo)
                                                  ' The type code is converted to its enum so that the
                                                  ' detail shows the state for state messages and the
                                                  ' city for all others.
                                                  Detal = Ex_Enumeradores.Ler_Nome(Lin) & " - " & If(Lin = Mensagens_Cidade_Estado_Tipo.Estado, Controlador.Linha.Estado, Controlador.Linha.Cidade)
                                                  Controlador.Apagar_Linha()
                                                  Grava_Log("Apagou registro: " & Descr, Detal, Funcoes_Util_Dados.Tipo_Log.Excluir_Registro_Edicao)
                                                  Log.Escrever(Enum_Modulo.Cadastros, Enum_Telas.Mensagens_Cidade_Estado, Enum_Acao_BASICO.Exclusão, Log_Descr)
                                                  ' The checker is restarted before calling
                                                  ' B_Nova_Mensagem_Click, so Novo(True) finds no
                                                  ' pending edits and opens a blank form without
                                                  ' asking.
                                                  _DChecker.Start()
                                                  B_Nova_Mensagem_Click()
                                              Catch ex As JaltaRio_Classe_Dados.Excecoes.Falha_Insercao
                                                  Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Voltar)
                                              Catch ex As JaltaRio_Classe_Dados.Excecoes.Falha_Exclusao
                                                  Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Mensagem_Geral, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Apagar_Mensagem)
                                              Catch ex As Exception
                                                  Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Apagar_Mensagem)
                                              End Try
                                          End Sub
    End Sub

    ''' <summary>
    ''' Atualiza a origem dos bindings dos controles da tela.
    ''' </summary>
    Private Sub Verifica_Binding_Controles_Tela()
        ' Pushes the current control values into Controlador.Linha at once, so the lookup, save
        ' and delete see what is on screen even when a binding has not updated its source yet. The
        ' message text box is not included here.
        Filial_Busca.GetBindingExpression(TextBox.TextProperty).UpdateSource()
        Cidade.GetBindingExpression(TextBox.TextProperty).UpdateSource()
        Estado.GetBindingExpression(Primitives.Selector.SelectedValueProperty).UpdateSource()
        Tipo_Mensagem.GetBindingExpression(Primitives.Selector.SelectedValueProperty).UpdateSource()
        Tipo_Exibicao.GetBindingExpression(Primitives.Selector.SelectedValueProperty).UpdateSource()
    End Sub

    ''' <summary>
    ''' Grava log da tela com a descrição e o detalhe informados.
    ''' </summary>
    Public Sub Grava_Log(ByVal Descricao As String, ByVal Detalhe As String, Tipo As Funcoes_Util_Dados.Tipo_Log)
        ' Records the entry under the registration module with this screen's identifier and the
        ' current branch.
        Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.Cadastro, Tela_Enum, Tipo, , Descricao, , , Detalhe, Ambiente.Filial_Atual.Instancia.Ordem)
    End Sub

End Class
