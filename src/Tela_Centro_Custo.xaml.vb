' Provides the edit screen for cost-center records, hosted by a generic simple-search screen whose
' controller loads, creates, saves and deletes the current row. Configura must run first, because
' Controlador, the bindings and the dirty checker's container all come from the host it stores.
' Records arrive through Editar, whether from a typed code, the next-code shortcut or the side
' list, and Novo starts a blank one. The dirty checker drives the save button and asks before
' discarding changes. Saving runs inside the save button's validation event, which checks
' permission, saves, logs and sends each validation exception's focus to the field it names.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports System.ComponentModel
Imports JaltaRioControls
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Ambiente
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util.Log
Imports S9_Classe_Dados.Util.Log.Enum
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Mascaras
Imports S9_Funcoes.Seguranca.Classe_Segurancas
Imports S9_Utilitarios_Dados.Funcoes_Util_Dados
Imports JaltaRio_Funcoes
Imports S9_Utilitarios_Dados
Imports System.Data.Entity
Imports S9_DirtyChecker

Public Class CostCenterScreen
    Implements ITela_Edicao_Local
    ''' <summary>
    ''' Makes Busca_Lateral_Preparando_Para_Mover cancel every move while true; the code here only
    ''' ever assigns it False.
    ''' </summary>
    Private _Editando As Boolean = False
    ''' <summary>
    ''' Last code loaded from the code box. Codigo_LostFocus compares against it to skip reloading
    ''' the same code. Novo resets it to 0, and so does Editar when it is not searching by code.
    ''' </summary>
    Private _Ultimo_Codigo As Integer = 0
    ''' <summary>
    ''' Host screen set by Configura; Controlador and Tela_Pai read through it, so they fail with a
    ''' null reference until Configura has run.
    ''' </summary>
    Private _Tela_Busca As Tela_Busca_Simples(Of S9DbContext, Centro_Custo, Centro_Custo, Classe_Centro_Custo, CostCenterScreen)
    ''' <summary>
    ''' Watches Grid_Host once Configura has run. It is paused before the controller swaps rows and
    ''' started again after the first load, a new row, a save or a delete.
    ''' </summary>
    Private WithEvents _DChecker As New DirtyChecker
    ''' <summary>
    ''' When true, the next save attempt is rejected and the flag is cleared, so only that one
    ''' attempt fails.
    ''' </summary>
    Private _Carregando As Boolean = False
    Private _Espera_Circular_Editar As Espera_Circular
    ''' <summary>
    ''' Declared WithEvents so its Selecionou_Entidade is handled below; each click on
    ''' B_Adicionar_Divisao replaces it with a new search dialog.
    ''' </summary>
    Private WithEvents _Busca_Departamentos As Tela_Busca_Basicos(Of Departamentos, Departamentos)
    Private _Linha_DataGrid_Focar As Integer = -1
    Private _Focar_Celula As Boolean = False
    ''' <summary>
    ''' Identifies this screen to the help files and to Grava_Log.
    ''' </summary>
    Public ReadOnly Property Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs
        Get
            Return S9_Ambiente.Enumerador.Tela_Origem_Logs.Centro_Custo
        End Get
    End Property

    Public ReadOnly Property Controlador() As Classe_Centro_Custo
        Get
            Return _Tela_Busca.Controlador
        End Get
    End Property
    Public ReadOnly Property Tela_Pai() As Tela_Busca_Simples(Of S9DbContext, Centro_Custo, Centro_Custo, Classe_Centro_Custo, CostCenterScreen)
        Get
            Return _Tela_Busca
        End Get
    End Property
    ''' <summary>
    ''' Raised after a successful save, only when _Cadastro_Externo is true, carrying the saved row.
    ''' </summary>
    Public Event Gravou(ByVal Centro_Custo As Centro_Custo)
    ''' <summary>
    ''' Raised in place of closing when the screen is an external registration, leaving the caller
    ''' to close it.
    ''' </summary>
    Public Event Fechou_Tela()
    ''' <summary>
    ''' Changes closing into Fechou_Tela and makes a save raise Gravou.
    ''' </summary>
    Private _Cadastro_Externo As Boolean
    Public ReadOnly Property Cadastro_Externo() As Boolean
        Get
            Return _Cadastro_Externo
        End Get
    End Property
    ''' <summary>
    ''' Runs the basic Configura first, because Me.Controlador is only reachable once _Tela_Busca is
    ''' set; the flag then goes to the controller.
    ''' </summary>
    Public Sub Configura(ByVal Tela_Pai As Tela_Busca_Simples, ByVal Cadastro_Externo As Boolean)
        Call Configura(Tela_Pai)
        Me.Controlador.Cadastro_Externo = Cadastro_Externo
    End Sub
    Public Sub Configura(ByVal Tela_Pai As Tela_Busca_Simples) Implements ITela_Edicao_Local.Configura
        ' Must be set before the next lines, since Controlador reads through it.
        Me._Tela_Busca = Tela_Pai
        Me.DataContext = Me.Controlador
        Me.Busca_Lateral.DataContext = Me.Controlador
        Me._DChecker.Container = Me.Grid_Host
    End Sub

    ''' <summary>
    ''' Valora_Localizar goes to Acha1, with Usar_Ordem saying whether it is an Ordem; the side list
    ''' passes True. A nonzero Procura_Codigo marks a lookup by a typed code. When that lookup finds
    ''' nothing, this method adds no new row and no dialog, so the typed code can become a new
    ''' record. As an Async Sub it is not awaited by callers, which return before the lookup ends.
    ''' </summary>
    Public Async Sub Editar(Valor_Localizar As Object, Optional Volta_Primeira_Aba As Boolean = True, Optional Procura_Codigo As Object = 0, Optional Usar_Ordem As Boolean = False) Implements ITela_Edicao_Local.Editar
        ' A record opened otherwise than by its code typed (the search, the side list) leaves no code searched.
        If Procura_Codigo = 0 Then _Ultimo_Codigo = 0
        ' Acha1 runs on a worker thread so the screen stays responsive. Any UI work from inside it
        ' must go through the Dispatcher.
        Await Task.Run(Sub()
                           If Me._Tela_Busca.Controlador.Acha1(Valor_Localizar:=Valor_Localizar,
                                                                Usar_Ordem:=Usar_Ordem) = False Then
                               ' Nova_Linha changes the bound row and the dialog is a UI element,
                               ' so both are queued to the UI thread. Example: a side-list pick
                               ' whose record is gone gets a blank row and the not-found message
                               ' focused on B_Novo.
                               Me.Dispatcher.BeginInvoke(New UiCallback(Sub()
                                                                            If Procura_Codigo = 0 Then
                                                                                Me._Tela_Busca.Controlador.Nova_Linha()
                                                                                Dialogo_Modal.Mostrar("Atenção", "O registro não foi encontrado.", B_Novo)
                                                                            End If
                                                                        End Sub))
                           End If
                       End Sub)
        ' With no parent the screen is not shown yet, so the host is asked to display it.
        If Me.Parent Is Nothing Then
            Me._Tela_Busca.Exibe_Tela_Edicao()
        End If
        ' A nonzero code sends focus to Nome, since the code is already filled in.
        Setar_Foco(Procura_Codigo)
        ' Re-enables the side list and clears the editing flag once the record has been requested.
        Busca_Lateral.IsEnabled = True
        _Editando = False
    End Sub

    ''' <summary>
    ''' Returns False when the screen is not configured or the user keeps unsaved changes. With
    ''' Novo_Codigo 0 it creates a blank row and restarts dirty tracking. With a nonzero code it
    ''' keeps the current row and only writes that code into it, leaving the checker untouched.
    ''' </summary>
    Public Function Novo(Optional Verificar_DChecker As Boolean = False, Optional Novo_Codigo As Object = 0, Optional Ignorar_Foco As Boolean = False) As Boolean Implements ITela_Edicao_Local.Novo
        If Me._Tela_Busca Is Nothing Then
            Return False
        End If

        If Verificar_DChecker = True Then
            If Me._DChecker.Confirma_Cancelar_Alteracoes(B_Gravar) = False Then
                Return False
            End If
        End If
        ' Clears error marks left on fields by an earlier failed save.
        Funcoes.Limpa_Mensagens_Erro(Me)
        Me.B_Gravar.Ocultar_Gravado()
        Busca_Lateral.Limpar(True)

        ' Re-enables the code box, which a successful save disables, so the new record can receive
        ' a code.
        Codigo.IsEnabled = True
        Codigo.IsTabStop = True
        Codigo.Focusable = True

        If Novo_Codigo = 0 Then
            ' Paused so replacing the row is not seen as a user change; it is started again below
            ' once the new row is in place.
            Me._DChecker.Pausado = True
            Me._Tela_Busca.Controlador.Nova_Linha()
            _Ultimo_Codigo = 0
        End If
        ' Runs for both cases, so a blank record starts with code 0 and a given code is written
        ' into the current row.
        Me._Tela_Busca.Controlador.Linha.Codigo = Novo_Codigo

        Me.Setar_Foco(Novo_Codigo, Ignorar_Foco)

        If Me.Parent Is Nothing Then
            Me._Tela_Busca.Exibe_Tela_Edicao()
        End If

        If Novo_Codigo = 0 Then
            Me._DChecker.Start()
        End If

        Return True
    End Function

    ''' <summary>
    ''' Ignorar_Foco skips all focusing. In the ACP version focus always goes to B_Voltar. Otherwise
    ''' focus goes to Nome when a code was searched or the code box is locked, and to Codigo for a
    ''' new record.
    ''' </summary>
    Public Sub Setar_Foco(Optional ByVal Procura_Codigo As Object = 0, Optional ByVal Ignorar_Foco As Boolean = False) Implements ITela_Edicao_Local.Setar_Foco
        If Ignorar_Foco = True Then
            Exit Sub
        End If


        If Ambiente.Sistema.Instancia.Versao_ACP_Rodando = Ambiente.Versao_Shop.Sim Then
            Me.B_Voltar.Focus()
            Exit Sub
        End If

        ' Procura_Codigo is an Object compared with a number, so the comparison is resolved at run
        ' time.
        If Procura_Codigo > 0 Then
            Me.Nome.Focus()
        Else
            If Me.Codigo.IsEnabled Then
                Me.Codigo.Focus()
            Else
                Me.Nome.Focus()
            End If
        End If
    End Sub

    Private Sub Codigo_PreviewTextInput(ByVal sender As Object, ByVal e As System.Windows.Input.TextCompositionEventArgs) Handles Codigo.PreviewTextInput
        ' Drops any keystroke that Verifica_Tecla_Integer turns into an empty string, keeping the
        ' code box to integer input.
        If Funcoes.Verifica_Tecla_Integer(e.Text, False) = "" Then
            e.Handled = True
        End If
    End Sub

    Private Sub Nome_LostFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Nome.LostFocus
        ' Only unsaved rows (Ordem 0) are checked for duplicate names.
        If Me.Controlador.Linha.Ordem <> 0 Then
            Exit Sub
        End If

        Dim Ordem_Achada As Long
        ' Returns 0 when no other record has this name, otherwise a number that goes into the
        ' warning. The warning is shown again after saving.
        Ordem_Achada = Controlador.Busca_Nome_Repetido(Nome.Text)

        If Ordem_Achada = 0 Then
            Nome.Mensagem_Atencao = ""
        Else
            Nome.Mensagem_Atencao = "O nome digitado já está em uso pelo código " & Ordem_Achada & "."
        End If
    End Sub

    Private Sub Tela_Centro_Custo_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Marked handled up front; the Case Else below gives unhandled keys back. In the Alt
        ' branch every key stays handled, not only P.
        e.Handled = True
        If JaltaRio_Funcoes.Teclado.IsKeyDown(Keyboard.PrimaryDevice, Teclado.Teclas_Sistema.ALT) = True Then
            Select Case e.Key
                Case Key.P
                    ' Alt+P fetches the next code only while the code box is enabled and empty,
                    ' the same condition Codigo_Clicou_Proximo_Codigo checks.
                    If Codigo.IsEnabled AndAlso String.IsNullOrWhiteSpace(Codigo.Text) Then
                        Call Codigo_Clicou_Proximo_Codigo(sender, e)
                    End If
            End Select
        Else
            Select Case e.Key
                Case Key.F1
                    Arquivos_Ajuda.Abrir_Ajuda(Me.Tela_Enum)
                Case Key.F2
                    If Me.B_Gravar.IsEnabled Then
                        ' Focus moves to the save button before saving so the field being typed in
                        ' loses focus first. Its LostFocus handlers, such as the code lookup that
                        ' checks for B_Gravar, then run before Gravar.
                        Me.B_Gravar.Focus()
                        B_Gravar.Gravar(False)
                    End If
                Case Key.F5
                    If B_Novo.IsEnabled Then
                        Me.B_Novo_Click()
                    End If
                Case Key.Escape
                    Modulo_Animacoes.Ocultar_Tela(Me)
                    e.Handled = True
                Case Key.F11
                    If B_Voltar.IsEnabled Then
                        If B_Voltar.IsVisible Then
                            Me.B_Voltar_Click()
                        End If
                    End If
                Case Else
                    e.Handled = False
            End Select
        End If

    End Sub

    Private Sub Tela_Centro_Custo_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method is kept per screen instance. Focus and checker
        ' start-up therefore happen only on the first Loaded, even if the screen is shown again.
        Static _isLoaded As Boolean
        If _isLoaded = True Then
            Exit Sub
        End If
        _isLoaded = True

        Call Setar_Foco()
        If Me._DChecker IsNot Nothing Then
            Me._DChecker.Start()
        End If
    End Sub

    Private Sub B_Apagar_Divisao_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Divisao.Click
        Dim Dialogo As Dialogo

        ' Nothing selected means nothing to remove, so the user is only told to select a
        ' department.
        If Lista_Divisao_Custos_Departamento.SelectedItems.Count = 0 Then
            Dialogo = New Dialogo(Tela_Raiz,
                        Tela_Em_Si,
                        "Remover",
                        "Selecione ao menos um departamento para remover.",
                        Tamanho_Dialogo:=Tamanhos_Dialogo_Modal.PP,
                        Botao_Foco:=B_Apagar_Divisao)

            Exit Sub
        End If
        Me._DChecker.Forcar_Carregar(True)
        Dim Deps As New List(Of View_Centro_Custo_Departamento)
        ' Copies the selection before asking. The removal loop then walks a fixed list instead of
        ' SelectedItems, which changes as rows leave the grid.
        Deps.AddRange(From D As View_Centro_Custo_Departamento In Lista_Divisao_Custos_Departamento.SelectedItems Select D)
        Dialogo = New Dialogo(Tela_Raiz,
                        Tela_Em_Si,
                        "Remover",
                        "Deseja realmente remover o(s) departamento(s) selecionado(s) ?",
                        {"Sim", "Não"},
                        {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                        False,
                        "Não",
                        Tamanho_Dialogo:=Tamanhos_Dialogo_Modal.PP,
                        Parametros_Adicionais:=Deps,
                        Botao_Foco:=B_Apagar_Divisao)

        ' Runs after the dialog closes. "Não" does nothing; any other answer removes each copied
        ' department by its Ordem.
        AddHandler Dialogo.Dialogo_Concluido, Sub(Dialogo_Mensagem As Dialogo, Parametros As Dialogo_Concluido_EventArgs)
                                                  If Dialogo_Mensagem.Botao_Selecionado = "Não" Then
                                                      Exit Sub
                                                  End If
                                                  Dim Lst As List(Of View_Centro_Custo_Departamento)
                                                  Lst = CType(Parametros.Parametros_Adicionais, List(Of View_Centro_Custo_Departamento))

                                                  Try

                                                      ' A failure part way stops the loop, and the
                                                      ' departments already removed stay removed.
                                                      For Cont As Integer = 0 To Lst.Count - 1
                                                          Call Me.Controlador.Controlador_Departamento.Remove_Departamento(Lst.Item(Cont).Ordem)
                                                      Next

                                                      ' With no departments left, focus returns to the add
                                                      ' button, since removal has nothing more to act on.
                                                      If Me.Controlador.Controlador_Departamento.Lista.Count = 0 Then
                                                          Dialogo_Mensagem.Retorno_Foco = B_Adicionar_Divisao
                                                      End If

                                                      ' Notifies bindings so the list header's enabled
                                                      ' state is re-evaluated after the count changes.
                                                      Me.Controlador.Envia_Propriedade_Alterada("Habilita_Cabecalho_Lista")

                                                  Catch ex As Exception
                                                      S9_Funcoes.Dialogo.Exibir(Tela_Raiz,
                                                          Tela_Em_Si,
                                                          "Erro",
                                                          "Houve o erro abaixo ao apagar o Departamento." & vbCrLf & vbCrLf & ex.Message)
                                                  End Try
                                              End Sub

    End Sub

    ''' <summary>
    ''' Only acts on an empty code box. Proximo_Codigo fills the code, which is then stored as the
    ''' last code so Codigo_LostFocus will not reload it. Editar is passed that code as
    ''' Procura_Codigo, so a code with no record does not trigger the not-found dialog.
    ''' </summary>
    Public Sub Codigo_Clicou_Proximo_Codigo(sender As Object, e As RoutedEventArgs) Handles Codigo.Clicou_Proximo_Codigo
        If Codigo.Text = "" Then
            Me.Controlador.Proximo_Codigo(9999,,,, "Ordem_Filial")
            _Ultimo_Codigo = Codigo.Text
            Editar(CInt(Codigo.Text), True, CInt(Codigo.Text))
            Nome.Focus()
        End If
    End Sub

    Private Sub Inativo_Checked(sender As Object, e As RoutedEventArgs) Handles Inativo.Unchecked, Inativo.Checked
        ' Handles both Checked and Unchecked; the nullable IsChecked picks the lower or the raise
        ' animation.
        Call Sobe_Desce_Inativo(Inativo.IsChecked)
    End Sub

    Private Sub Codigo_LostFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Codigo.LostFocus
        ' A disabled code box belongs to a saved record, whose code cannot change.
        If Codigo.IsEnabled = False Then
            Exit Sub
        End If
        ' Empty, non-numeric, zero or negative codes are not looked up.
        If IsNumeric(Codigo.Text) = False Or Val(Codigo.Text) < 1 Then
            Exit Sub
        End If

        If Keyboard.FocusedElement IsNot Nothing Then
            If TypeOf Keyboard.FocusedElement Is Button Then
                ' Focus leaving for B_Novo or B_Voltar skips the lookup. For B_Gravar the lookup
                ' only happens when the code already exists, so a new code is saved as a new
                ' record while an existing code loads that record.
                Select Case DirectCast(Keyboard.FocusedElement, Button).Name
                    Case Me.B_Novo.Name
                        Exit Sub
                    Case Me.B_Gravar.Name
                        If Me.Controlador.Busca_Codigo_Repetido(Val(Me.Codigo.Text)) Then

                        Else
                            Exit Sub
                        End If
                    Case Me.B_Voltar.Name
                        Exit Sub
                End Select

            End If
        End If

        ' Example: typing 15 and tabbing out loads code 15 and stores 15. Tabbing out again with
        ' 15 returns here without reloading.
        If _Ultimo_Codigo = CInt(Codigo.Text) Then
            Exit Sub 'Não mudou o código então não precisa editar de novo
        End If
        _Ultimo_Codigo = CInt(Codigo.Text)


        Editar(CInt(Codigo.Text), True, CInt(Codigo.Text))

    End Sub

    ''' <summary>
    ''' Opens a search over active departments only, sorted by name, code and Ordem. The choice
    ''' comes back through _Busca_Departamentos_Selecionou_Entidade.
    ''' </summary>
    Private Sub B_Adicionar_Divisao_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Divisao.Click
        Me._DChecker.Forcar_Carregar(True)
        _Busca_Departamentos = New Tela_Busca_Basicos(Of Departamentos, Departamentos)(Tela_Raiz,
                                              Tela_Em_Si,
                                              "Departamentos - Busca",
                                              Coluna_Ordenar:={"Nome", "Codigo", "Ordem"},
                                              Colunas_Visiveis:={"Nome", "Código"},
                                              Expressao_Inicial:=Function(D) D.Inativo = False)

    End Sub

    ''' <summary>
    ''' Starts the editable list if none exists. Each chosen department not already present, matched
    ''' by Ordem_Departamento, is added as a new row tied to the current cost center's Ordem, which
    ''' is 0 for an unsaved record. Duplicates are gathered into one message. Example: choosing A,
    ''' already listed, and B adds only B and then names A in a single warning.
    ''' </summary>
    Private Sub _Busca_Departamentos_Selecionou_Entidade(Entidades_Selecionada As List(Of Departamentos)) Handles _Busca_Departamentos.Selecionou_Entidade
        If Me.Controlador.Controlador_Departamento.Lista Is Nothing Then
            Me.Controlador.Controlador_Departamento.Inicia_Lista_Editavel(GetType(View_Centro_Custo_Departamento))
        End If

        Dim Erro As String = ""
        For Each Entidade As Departamentos In Entidades_Selecionada
            Dim Dep As View_Centro_Custo_Departamento
            Dep = (From V As View_Centro_Custo_Departamento In Me.Controlador.Controlador_Departamento.Lista Where V.Ordem_Departamento = Entidade.Ordem).FirstOrDefault
            If Dep IsNot Nothing Then
                If String.IsNullOrWhiteSpace(Erro) Then
                    Erro = "O Departamento '" & Dep.Nome_Departamento & "' já está na lista."
                Else
                    Erro &= vbCrLf & "O Departamento '" & Dep.Nome_Departamento & "' já está na lista."
                End If
                Continue For
            Else
                Dim NewDepCC As View_Centro_Custo_Departamento
                NewDepCC = New View_Centro_Custo_Departamento
                NewDepCC.Codigo_Departamento = Entidade.Codigo
                NewDepCC.Nome_Departamento = Entidade.Nome
                NewDepCC.Ordem_Departamento = Entidade.Ordem
                NewDepCC.Ordem_Centro_Custo = Me.Controlador.Linha.Ordem
            Me.Controlador.Controlador_Departamento.Lista.Add(NewDepCC)
            ' The grid creates the new row's container only after layout. Focusing is therefore
            ' queued at ApplicationIdle, and the TypeOf check skips the focus move when no row
            ' container exists yet.
            Me.Dispatcher.BeginInvoke(New UiCallback(Sub()
                                          Dim Rowd As DataGridRow
                                          Dim Rowp As DependencyObject
                                          Rowp = Me.Lista_Divisao_Custos_Departamento.ItemContainerGenerator.ContainerFromItem(NewDepCC)
                                          If TypeOf Rowp Is DataGridRow Then
                                              Rowd = DirectCast(Rowp, DataGridRow)
                                              Rowd.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
                                          End If
                                      End Sub), Windows.Threading.DispatcherPriority.ApplicationIdle)
            End If
        Next

        ' Duplicates are reported once, after every selection has been handled.
        If String.IsNullOrWhiteSpace(Erro) = False Then
            Dialogo.Exibir(Tela_Raiz,
                                                     Tela_Em_Si,
                                                     "Atenção",
                                                     Erro,
                                                     Botao_Foco:=B_Adicionar_Divisao)
        End If
    End Sub

    Public Sub B_Voltar_Click() Handles B_Voltar.Click
        ' Leaving is refused when the user keeps unsaved changes.
        If Me._DChecker.Confirma_Cancelar_Alteracoes(B_Gravar) = False Then
            Exit Sub
        End If

        ' Disables the screen so it takes no more input while the host removes it.
        Me.IsEnabled = False
        Me._Tela_Busca.Remove_Tela()
    End Sub

    Private Sub Botoes_Controle_Tela_Antes_Fechar(ByVal sender As Object, ByVal e As JaltaRioControls.ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar
        ' Closing is cancelled when the user keeps unsaved changes. For an external registration
        ' it is cancelled anyway, and Fechou_Tela lets the caller close the screen.
        e.Cancelar = Not Me._DChecker.Confirma_Cancelar_Alteracoes(B_Gravar)
        If e.Cancelar = False Then
            If _Cadastro_Externo Then
                e.Cancelar = True
                RaiseEvent Fechou_Tela()
            End If
        End If
    End Sub

    Public Sub B_Novo_Click() Handles B_Novo.Click
        ' Passing True makes Novo ask before discarding unsaved changes.
        Novo(True)
    End Sub

    Private Sub _DChecker_DirtyChanged(ByVal sender As Object, ByVal e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' In the ACP version dirty changes are ignored, so the save button and the controller are
        ' left as they are.
        If Ambiente.Sistema.Instancia.Versao_ACP_Rodando = Ambiente.Versao_Shop.Sim Then
            Exit Sub
        End If
        ' The save button is enabled exactly while there are unsaved changes.
        Me.Controlador.Informa_Dirty(e.Dirty)
        Me.B_Gravar.IsEnabled = e.Dirty

    End Sub

    Private Sub Busca_Lateral_Preparando_Para_Mover(sender As Object, ByRef e As JaltaRioControls.Preparando_Para_MoverEventArgs) Handles Busca_Lateral.Preparando_Para_Mover
        ' e is ByRef so Cancelar_Mover reaches the side list. Moves are blocked while the list is
        ' disabled or _Editando is set.
        If Busca_Lateral.IsEnabled = False OrElse _Editando Then
            e.Cancelar_Mover = True
            Exit Sub
        End If

        e.Cancelar_Mover = Not Me._DChecker.Confirma_Cancelar_Alteracoes(B_Gravar)
        ' Once the move is accepted the checker is paused, so loading the next record is not
        ' counted as a change.
        If e.Cancelar_Mover = False Then
            Me._DChecker.Pausado = True
        End If
    End Sub


    Private Sub Busca_Lateral_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Busca_Lateral.SelectionChanged
        ' SelectedIndex -1 comes from the list being cleared, for instance by Novo, and loads
        ' nothing.
        If Busca_Lateral.SelectedIndex <> -1 Then
            If Me._DChecker.Confirma_Cancelar_Alteracoes(B_Gravar) = False Then
                Exit Sub
            End If

            ' Reselecting the record already on screen does not reload it.
            If Me.Controlador.Linha.Ordem = CType(Busca_Lateral.SelectedItem, Centro_Custo).Ordem Then
                Exit Sub
            End If

            ' Loads by Ordem, with Procura_Codigo 0 so a missing record falls into Editar's
            ' new-row-and-dialog path.
            Call Editar(CType(Busca_Lateral.SelectedItem, Centro_Custo).Ordem, False, 0, True)


        End If
    End Sub

    ''' <summary>
    ''' Setting e.Ocorreu_Erro tells the save button that saving failed. The body checks corporate
    ''' mode and the insert or update permission, saves the row, writes the simple and detailed
    ''' logs, and locks the code box. Each validation exception picks the control to focus.
    ''' </summary>
    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        If Me._Carregando Then
            e.Ocorreu_Erro = True
            Me._Carregando = False
            Exit Sub
        End If

        ' Focus target for the error dialogs; the catch blocks replace it with the field an
        ' exception names.
        Dim Botao_Foco As Control = B_Novo
        If (Ambiente.Seguranca.Habilita_Corporate = False) Then
            Dialogo.Exibir(Tela_Raiz,
                           Tela_Em_Si,
                           "Atenção",
                           Ambiente.Sistema.Mensagem_Padrao_Para_Corporate,
                           Botao_Foco:=Botao_Foco)
            Exit Sub
        End If

        Try

            ' Worked out before saving: Ordem 0 marks a row not yet stored, and it decides between
            ' insert and update permission, log wording and messages.
            Dim Novo_Registro As Boolean = Me._Tela_Busca.Controlador.Linha.Ordem = 0
            If Not S9_Funcoes.Seguranca.Classe_Segurancas.Consultar_Seguranca(
                                  Usuario_Atual.Instancia.Ordem,
                                  "Centro_Custo",
                                  If(Novo_Registro,
                                     Tipo_Funcao.Inserir,
                                     Tipo_Funcao.Alterar),
                                  B_Gravar) Then
                e.Ocorreu_Erro = True
                Exit Sub
            End If

            Dim Gravar_Log As Boolean

            ' A detailed log needs the branch option and an existing record; a new row has no old
            ' values to compare.
            Gravar_Log = Filial_Atual.Instancia.Gravar_Log_Mais_Detalhado = True
            Gravar_Log = Gravar_Log And Me.Controlador.Linha.Ordem > 0

            Dim Log As New Log_Detalhado
            If Gravar_Log Then
                ' Old values must be taken before Gravar_Linha, while the change tracker still
                ' holds them.
                Log.Registrar_Valores_Antigos(Me.Controlador.Linha, Me.Controlador.Contexto_Linha.ChangeTracker)
            End If
            ' Validation failures surface as the exceptions caught below, skipping all logging and
            ' the code lock.
            Me.Controlador.Gravar_Linha()

            ' The duplicate-name warning from Nome_LostFocus does not block saving; it is only
            ' shown again.
            If Nome.Mensagem_Atencao <> String.Empty Then
                Dialogo.Exibir(Tela_Raiz,
                               Tela_Em_Si,
                               "Atenção",
                               Nome.Mensagem_Atencao,
                               Botao_Foco:=Nome)
            End If



            If Filial_Atual.Instancia.Gravar_Log Then
                Dim Descricao_Log As String = IIf(Novo_Registro, "Gravou um novo registro", "Alterou um registro") & " - Código " & Controlador.Linha.Codigo
                Call Grava_Log(Descricao_Log, Tipo_Log.Alterar)
            End If

            Dim Mensagem As String
            If Novo_Registro Then
                Mensagem = "Gravou o registro " & Me._Tela_Busca.Controlador.Linha.Codigo
                Call S9_Classe_Dados.Util.Log.Log.Escrever(Modulo:=Modulo.Financeiro,
                                  Telas:=Telas.Centro_Custo,
                                  Acao:=Acao_INTERMEDIARIO.Incluir_registro,
                                  Descricao:=Mensagem)
            Else
                Mensagem = "Alterou o registro " & Me._Tela_Busca.Controlador.Linha.Codigo
                Call S9_Classe_Dados.Util.Log.Log.Escrever(Modulo:=Modulo.Financeiro,
                                  Telas:=Telas.Centro_Custo,
                                  Acao:=Acao_INTERMEDIARIO.Incluir_registro,
                                  Descricao:=Mensagem)
            End If

            'Desabilita envio do código
            Me.Codigo.IsEnabled = False

            'Limpa os Erros para não pisar no avermelhado a tela de erro de gravação
            Call Funcoes.Limpa_Mensagens_Erro(Me)

            ' Restarted after the save so the saved values count as clean.
            Me._DChecker.Start()

            If Gravar_Log Then

                ' Only Codigo, Nome and Inativo are compared for the detailed log, each under its
                ' display name.
                Dim Colunas As New List(Of Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log)
                Colunas.Add(New Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Codigo", .Nome_Campo_Apresentar = "Código"})
                Colunas.Add(New Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Nome", .Nome_Campo_Apresentar = "Nome"})
                Colunas.Add(New Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Inativo", .Nome_Campo_Apresentar = "Inativo"})

                Log.Gravar_Log_Detalhado(Modulo_Log.Financeiro,
                                         S9_Ambiente.Enumerador.Tela_Origem_Logs.Centro_Custo_Departamento,
                                         Colunas,
                                         " Registro " & Controlador.Linha.Codigo.ToString)
            End If

            If Me._Cadastro_Externo Then
                RaiseEvent Gravou(Me.Controlador.Linha)
            End If
        Catch ex As Campo_Obrigatorio_Branco
            e.Ocorreu_Erro = True

            ' Field names reported by the controller map to controls. "Código" and "Nome" also get
            ' an error mark, "Departamento" focuses the add button, and other names keep B_Novo.
            Select Case ex.Nome_Campo
                Case "Código"
                    Botao_Foco = Codigo
                    Codigo.Mensagem_Erro = ex.Message
                Case "Nome"
                    Botao_Foco = Nome
                    Nome.Mensagem_Erro = ex.Message
                Case "Departamento"
                    Botao_Foco = B_Adicionar_Divisao
            End Select

            Dialogo.Exibir(Tela_Raiz,
                           Tela_Em_Si,
                           "Atenção",
                           ex.Message,
                           Botao_Foco:=Botao_Foco)

        Catch ex As Campo_Incorreto
            e.Ocorreu_Erro = True

            ' A percentage split above the limit points to removing a department, and one below
            ' points to adding one.
            Select Case ex.Nome_Campo
                Case "Percentual Maior"
                    Botao_Foco = B_Apagar_Divisao
                Case "Percentual Menor"
                    Botao_Foco = B_Adicionar_Divisao

            End Select

            Dialogo.Exibir(Tela_Raiz,
                           Tela_Em_Si,
                           "Atenção",
                           ex.Message,
                           Botao_Foco:=Botao_Foco)


        Catch ex As JaltaRio_Classe_Dados.Excecoes.Chave_Duplicada

            ' Duplicate key: the code is already used, so the message is put on the code box and
            ' focus goes there.
            e.Ocorreu_Erro = True
            Me.Codigo.Mensagem_Erro = ex.Frase_Geral_Codigo
            Dialogo.Exibir(Tela_Raiz,
                             Tela_Em_Si,
                             "Atenção",
                             ex.Frase_Geral_Codigo,
                             Botao_Foco:=Codigo)

        Catch ex As Exception

            ' Any other failure still marks the save as failed, with focus on B_Novo.
            e.Ocorreu_Erro = True
            Dialogo.Exibir(Tela_Raiz,
                       Tela_Em_Si,
                       "Atenção",
                       ex.Message,
                       Botao_Foco:=Botao_Foco)
        End Try

    End Sub

    Private Sub B_Apagar_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Apagar.Click
        ' Deletion needs corporate mode and the Apagar permission before confirmation is even
        ' asked.
        If (Ambiente.Seguranca.Habilita_Corporate = False) Then
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz,
                                      Tela_Em_Si,
                                      "Atenção",
                                      Ambiente.Sistema.Mensagem_Padrao_Para_Corporate,
                                      Botao_Foco:=B_Novo)

            Exit Sub
        End If

        If Not Consultar_Seguranca(Usuario_Atual.Instancia.Ordem,
                                   "Centro_Custo",
                                   Tipo_Funcao.Apagar,
                                   B_Apagar) Then
            Exit Sub
        End If

        Dim Dialogo As Dialogo
        Dialogo = New Dialogo(Tela_Raiz,
                              Tela_Em_Si,
                              "Apagar",
                              "Deseja apagar esse registro?",
                              New String() {"Sim", "Não"},
                              New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                              False,
                              "Não",
                              Tamanho_Dialogo:=Tamanhos_Dialogo_Modal.PP)

        ' "Não" returns focus to the delete button. Otherwise the row is deleted, logged twice,
        ' tracking restarts and a blank record is opened.
        AddHandler Dialogo.Dialogo_Concluido, Sub(d, args)

                                                  If d.Botao_Selecionado = "Não" Then
                                                      Me.B_Apagar.Focus()
                                                      Exit Sub
                                                  End If

                                                  ' Code, Ordem and name are read before Apagar_Linha,
                                                  ' so the logs describe the deleted record.
                                                  Dim Cod As Integer = Me.Controlador.Linha.Codigo
                                                  Dim Mensagem As String
                                                  Mensagem = "Ordem:" & Controlador.Linha.Ordem & " Código:" & Controlador.Linha.Codigo & " Nome:" & Controlador.Linha.Nome

                                                  Try
                                                      Me.Controlador.Apagar_Linha()
                                                      Call Grava_Log("Apagou registro: " & Cod, Tipo_Log.Apagar)

                                                      Call Log.Escrever(Modulo:=Modulo.Financeiro,
                                                                        Telas:=Telas.Centro_Custo,
                                                                        Acao:=Acao_BASICO.Excluir_registro,
                                                                        Descricao:=Mensagem)

                                                      ' Restarted before B_Novo_Click so Novo's
                                                      ' unsaved-changes prompt finds a clean state.
                                                      Me._DChecker.Start()

                                                      Me.B_Novo_Click()

                                                  Catch ex As JaltaRio_Classe_Dados.Excecoes.Falha_Insercao
                                                      ' Falha_Exclusao shows its general message; other
                                                      ' failures show the exception text, and every one
                                                      ' leaves the record on screen.
                                                      S9_Funcoes.Dialogo.Exibir(Tela_Raiz,
                                                            Tela_Em_Si,
                                                            "Atenção",
                                                            ex.Message,
                                                            Botao_Foco:=B_Voltar)

                                                  Catch ex As JaltaRio_Classe_Dados.Excecoes.Falha_Exclusao
                                                      S9_Funcoes.Dialogo.Exibir(Tela_Raiz,
                                                            Tela_Em_Si,
                                                            "Atenção",
                                                            ex.Mensagem_Geral,
                                                            Botao_Foco:=B_Apagar)

                                                  Catch ex As Exception
                                                      S9_Funcoes.Dialogo.Exibir(Tela_Raiz,
                                                            Tela_Em_Si,
                                                            "Atenção",
                                                            ex.Message,
                                                            Botao_Foco:=B_Apagar)
                                                  End Try
                                              End Sub

    End Sub

    ''' <summary>
    ''' Picks the "Desce_Inativo" or "Sobe_Inativo" storyboard from resources; FindResource throws
    ''' if the name is not found.
    ''' </summary>
    Public Sub Sobe_Desce_Inativo(ByVal Desce As Boolean)
        Dim Inativo As Storyboard

        If Desce Then
            Inativo = Me.FindResource("Desce_Inativo")
        Else
            Inativo = Me.FindResource("Sobe_Inativo")
        End If
        Inativo.Begin()
    End Sub

    ''' <summary>
    ''' Every entry goes under the financial module, this screen and user level, with the current
    ''' row's name and the current branch.
    ''' </summary>
    Public Sub Grava_Log(ByVal Descricao As String, ByVal Tipo As Tipo_Log)
        Call Gravar_Log(Modulo_Log.Financeiro,
                        Tela_Enum,
                        Tipo,
                        Nivel_Log.Usuario,
                        Descricao,
                        Nome:=Controlador.Linha.Nome,
                        Filial:=Filial_Atual.Instancia.Ordem)
    End Sub

    Private Sub B_Voltar2_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Voltar2.Click
        ' Hides the screen with an animation directly, without the unsaved-changes prompt that
        ' B_Voltar_Click asks.
        Modulo_Animacoes.Ocultar_Tela(Me, , , True)
    End Sub
End Class
