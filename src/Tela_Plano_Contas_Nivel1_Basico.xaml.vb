' Loads, edits, saves and deletes Plano_Contas1 rows through a lazily created Classe_Plano_Contas1
' controller, which is also the DataContext and holds the current row in Linha. A DirtyChecker
' watching Grid_Dados turns B_Gravar on only when fields change, and it is restarted after each
' load, save, new record and delete so that the current values become the clean baseline. A record
' reaches the form in one of three ways: typing a code (Codigo_LostFocus calls Acha1), picking it
' from the expandable list, or starting a blank one with B_Novo. Saving runs in B_Gravar's
' Valida_Gravacao handler, which checks permission, calls Gravar_Linha and writes logs. Rows with
' Fixo set make Grid_Dados read-only, play a storyboard and cannot be deleted.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Classe_Dados.Excecoes
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util.Log
Imports S9_Classes
Imports S9_DirtyChecker
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes
Imports S9_Funcoes.Seguranca
Imports S9_Utilitarios_Dados

Public Class Tela_Plano_Contas_Nivel1_Basico
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    ''' <summary>
    ''' Identifies this screen to the F1 help lookup and to every Grava_Log entry.
    ''' </summary>
    Public ReadOnly Property Tela_Enum As Enumerador.Tela_Origem_Logs
        Get
            Return Enumerador.Tela_Origem_Logs.Cad_PC1_Basico
        End Get
    End Property

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _DChecker = New DirtyChecker
        ' The checker tracks only the fields inside Grid_Dados, so the code, the filter and the
        ' list do not count as unsaved changes.
        _DChecker.Container = Grid_Dados

        ' When the system runs over the internet, each search page is limited to the configured
        ' internet record count; Filtro_Clicou_Lupa also refuses blank filters in that mode.
        If Ambiente.Sistema.Instancia.Rodando_Via_Internet Then
            Controlador.Qtde_Por_Pagina = Ambiente.Sistema.Qtde_Registros_Ler_Internet
        End If

        ' The filter starts invisible; the Expander's Expanded and Collapsed handlers fade it
        ' between 0 and 1.
        Filtro.Opacity = 0

        ' Reading the Controlador property here creates the controller. Later handlers that use
        ' the _Controlador field directly, such as B_Novo_Click and Selecionar_Item_da_Lista,
        ' therefore never find it Nothing.
        DataContext = Me.Controlador

        ' In fiscal mode the delete button is removed from the layout.
        If Ambiente.Fiscal.Geral.Executando_Fiscal Then
            B_Apagar.Visibility = Visibility.Collapsed
        End If
    End Sub

#Region "Declarações"
    Private _Editando As Boolean = False

    ''' <summary>
    ''' Holds the wait indicator created by Pesquisar_Planos; a new one replaces it on every search.
    ''' </summary>
    Private _Espera_Pesquisa As Espera_Circular

    Private WithEvents _DChecker As DirtyChecker

    ''' <summary>
    ''' WithEvents lets the screen handle the controller's Pesquisa_Concluida event.
    ''' </summary>
    Private WithEvents _Controlador As Classe_Plano_Contas1
    Public ReadOnly Property Controlador As Classe_Plano_Contas1
        Get
            If _Controlador Is Nothing Then _Controlador = New Classe_Plano_Contas1
            Return _Controlador
        End Get
    End Property

    ''' <summary>
    ''' When set, the next save attempt is cancelled once. Codigo_LostFocus leaves it True when
    ''' focus moves from Codigo straight to B_Gravar with a code that Busca_Codigo_Repitido reports,
    ''' so that existing record is loaded instead of being saved over.
    ''' </summary>
    Private _Carregando As Boolean = False
#End Region

#Region "Funções Gerais"

    Private Sub Nome_LostFocus(sender As Object, e As RoutedEventArgs) Handles Nome.LostFocus
        ' The duplicate-name check runs only for new rows (Ordem 0); existing rows keep their name
        ' without a warning.
        If Controlador.Linha.Ordem <> 0 Then Exit Sub

        Dim _Ret As Long

        ' Returns 0 when the name is free, otherwise the code of the row that uses it. The warning
        ' does not block saving; Valida_Gravacao shows it in a dialog after the save.
        _Ret = Controlador.Busca_Nome_Repetido(Nome.Text)

        If _Ret = 0 Then
            Nome.Mensagem_Atencao = ""
        Else
            Nome.Mensagem_Atencao = "O nome digitado já está em uso pelo código " & _Ret & "."
        End If
    End Sub

    Private Sub Tela_PlanoContas_Nivel1_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' WPF raises Loaded again when the element is re-added to a visual tree; the Static flag
        ' keeps this setup to the first time.
        Static Ja_Carregou As Boolean = False
        If Ja_Carregou = True Then Exit Sub

        Ja_Carregou = True

        If Ambiente.Fiscal.Geral.Executando_Fiscal Then
            Botoes_Controle_Tela.Mostra_Acoplar_Desacoplar = False
        End If

        ' On a blank form Val("") is 0, so Setar_Foco puts focus on the first enabled field,
        ' usually Codigo.
        Setar_Foco(Val(Codigo.Text))

        ' The first baseline is taken after the initial bindings have filled the fields, so
        ' loading alone does not enable B_Gravar.
        _DChecker.Start()
    End Sub

    Private Sub Filtro_Clicou_Lupa() Handles Filtro.Clicou_Lupa
        If Trim(Filtro.Text) = "" And Ambiente.Sistema.Instancia.Rodando_Via_Internet Then
            Filtro.Mensagem_Erro = "Campo de filtro deve ser preenchido quando o sistema está sendo utilizado via internet."
            Filtro.Focus()

            Exit Sub
        End If

        ' Over the internet a blank filter is blocked above; locally a blank text searches with an
        ' empty filter.
        Pesquisar_Planos(Filtro.Text)
    End Sub

    Private Sub Tela_Plano_Contas_Nivel1_KeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Keys are marked handled up front, and each Case Else sets this back to False so that
        ' unlisted keys keep routing.
        e.Handled = True

        If Teclado.IsKeyDown(Keyboard.PrimaryDevice, Teclado.Teclas_Sistema.Ctrl) Then
            Select Case e.Key
                Case Key.P
                    ' Ctrl+P fills in the next code only when Codigo is editable and still empty.
                    ' It then loads through the same path as leaving the field.
                    If Codigo.IsEnabled = True AndAlso String.IsNullOrWhiteSpace(Codigo.Text) Then
                        Codigo_Clicou_Proximo_Codigo(sender, e)
                    End If
                Case Else
                    e.Handled = False
            End Select

            Exit Sub
        End If

        Select Case e.Key
            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Me.Tela_Enum)
            Case Key.F2
                If B_Gravar.IsEnabled = True Then
                    ' Focus moves to B_Gravar before saving, so the LostFocus handlers of the
                    ' field being edited (Codigo_LostFocus, Nome_LostFocus) run before Gravar.
                    B_Gravar.Focus()
                    B_Gravar.Gravar(False)
                End If
            Case Key.F3
                ' F3 toggles focus: from the filter back to the first editable data field, or from
                ' anywhere else to the filter, expanding the list first.
                If Filtro.IsFocused Then
                    If Codigo.IsEnabled Then
                        Codigo.Focus()
                    ElseIf Nome.IsEnabled Then
                        Nome.Focus()
                    End If
                Else
                    If Expander_Cadastrados.IsExpanded = False Then Expander_Cadastrados.IsExpanded = True

                    ' Expanding the list enables Filtro through Expander_Cadastrados_Expanded, so
                    ' this check normally passes right after the expansion.
                    If Filtro.IsEnabled Then
                        Filtro.Focus()
                    End If
                End If
            Case Key.F5
                If B_Novo.IsEnabled = True Then
                    B_Novo_Click()
                End If
            Case Key.Escape
                If Botoes_Controle_Tela.IsEnabled Then
                    ' Fechar raises Antes_Fechar, where unsaved changes can cancel the close.
                    Botoes_Controle_Tela.Fechar()
                End If
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub Codigo_PreviewTextInput(sender As Object, e As System.Windows.Input.TextCompositionEventArgs) Handles Codigo.PreviewTextInput
        ' An empty result means the typed character is refused. Marking the input handled keeps
        ' that character out of Codigo.
        If Funcoes.Verifica_Tecla_Integer(e.Text, False) = "" Then
            e.Handled = True
        End If
    End Sub

    Private Sub Codigo_Clicou_Proximo_Codigo(sender As Object, e As RoutedEventArgs) Handles Codigo.Clicou_Proximo_Codigo
        Proximo_Codigo()

        Codigo_LostFocus(sender, e)
    End Sub

    Private Sub Codigo_LostFocus(sender As Object, e As RoutedEventArgs) Handles Codigo.LostFocus
        If Codigo.IsEnabled = False Or IsNumeric(Codigo.Text) = False Or Val(Codigo.Text) < 1 Then Exit Sub

        ' While LostFocus runs, FocusedElement is the control receiving focus, which tells where
        ' the user is heading.
        If TypeOf Input.Keyboard.FocusedElement Is Button Then
            Dim _Nome_Botao = CType(Input.Keyboard.FocusedElement, Button).Name

            Select Case _Nome_Botao
                ' Moving to B_Novo skips the lookup because the form is about to be cleared.
                Case B_Novo.Name
                    Exit Sub
                Case B_Gravar.Name
                    _Carregando = True
                    ' If the code is not repeated, nothing is loaded and the save goes ahead as a
                    ' new row. If it is repeated, _Carregando stays True, the row loads below and
                    ' Valida_Gravacao cancels this save.
                    If Controlador.Busca_Codigo_Repitido(Val(Codigo.Text)) = False Then
                        _Carregando = False
                        Exit Sub
                    End If
            End Select
        End If

        If IsNumeric(Codigo.Text) = False Then Exit Sub
        If Val(Codigo.Text) < 0 Then Exit Sub

        Dim Codigo_Str = Codigo.Text
        ' Pushes the typed code into the bound row before Acha1, because the binding may not have
        ' updated yet when LostFocus fires.
        Codigo.GetBindingExpression(TextBox.TextProperty).UpdateSource()

        ' When a row with this code exists, the code is locked, the checker is re-baselined and
        ' Fixo decides whether the fields stay editable. When no row exists, the form stays as a
        ' new record with the typed code.
        If Controlador.Acha1(Codigo_Str, False, False) = True Then
            Codigo.IsEnabled = False
            _DChecker.Start()

            Animar_Fixo(Controlador.Linha.Fixo)
            Grid_Dados.IsEnabled = Not Controlador.Linha.Fixo

            Setar_Foco(Codigo_Str)

            ' A read entry is logged only when the current branch has logging turned on.
            If S9_Ambiente.Ambiente.Filial_Atual.Instancia.Gravar_Log Then Me.Grava_Log("Buscou um registro - Código " & Controlador.Linha.Codigo, Funcoes_Util_Dados.Tipo_Log.Leitura)
        End If
    End Sub
#End Region

#Region "Dados"
    Private Sub Tela_Cadastro_Basicos_SizeChanged(sender As Object, e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged
        ' The list is collapsed whenever the screen is resized.
        Expander_Cadastrados.IsExpanded = False
    End Sub

    Private Sub _DChecker_DirtyChanged(sender As System.Windows.DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' B_Gravar mirrors the checker, so a clean form cannot be saved.
        B_Gravar.IsEnabled = e.Dirty
    End Sub

    '---> No XAML não é possível utilizar IsEnabledChanged, se não o evento vem de imediato após o formulário ser carregado.
    Private Sub B_Gravar_IsEnabledChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs) Handles B_Gravar.IsEnabledChanged
        Dim _Qtde As Integer = 0
    End Sub

    ''' <summary>
    ''' Setting e.Ocorreu_Erro tells B_Gravar that the save did not complete.
    ''' </summary>
    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        Dim _Objeto_Foco As Control = B_Novo

        Try
            ' Ordem 0 marks a row not yet saved. This is read before Gravar_Linha, so the
            ' permission type (Incluir or Alterar) and every log wording below use the state from
            ' before the save.
            Dim _Inseriu_Registro = Controlador.Linha.Ordem = 0
            If Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Plano_Contas1", If(_Inseriu_Registro, Classe_Segurancas.Tipo_Funcao.Incluir, Classe_Segurancas.Tipo_Funcao.Alterar), B_Gravar, "", True) = False Then
                e.Ocorreu_Erro = True
                Exit Sub
            End If

            If _Carregando Then
                _Carregando = False
                e.Ocorreu_Erro = True

                Exit Sub
            End If

            ' Failures surface as exceptions: a blank required field or a duplicate key are
            ' handled by the catches below.
            Controlador.Gravar_Linha()

            ' The duplicate-name warning from Nome_LostFocus is shown only after the row has been
            ' saved, with focus returning to Nome.
            If Nome.Mensagem_Atencao <> String.Empty Then
                Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", Nome.Mensagem_Atencao, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Tamanho_75, Nothing, Nome, Nothing, "", TextAlignment.Center, False, True, False)
            End If

            Codigo.IsEnabled = False
            B_Novo.Focus()

            ' Re-baselining after the save makes the form clean, which disables B_Gravar.
            _DChecker.Start()

            Funcoes.Limpa_Mensagens_Erro(Me)

            Dim _Acao As String = IIf(_Inseriu_Registro, "Gravou um novo registro", "Alterou um registro")

            ' The Grava_Log entry depends on the branch setting, while Log.Escrever below writes
            ' on every successful save.
            If S9_Ambiente.Ambiente.Filial_Atual.Instancia.Gravar_Log Then Me.Grava_Log(_Acao & " - Código " & Controlador.Linha.Codigo, If(_Inseriu_Registro, Funcoes_Util_Dados.Tipo_Log.Inclusao, Funcoes_Util_Dados.Tipo_Log.Alteracao))

            If _Inseriu_Registro Then
                Dim _Frase_Log = "Gravou o registro " & Controlador.Linha.Codigo
                Log.Escrever([Enum].Modulo.Cadastros, [Enum].Telas.Cadastro_Plano_Contas1, [Enum].Acao_INTERMEDIARIO.Inclusao, _Frase_Log)
            Else
                Dim _Frase_Log = "Alterou o registro " & Controlador.Linha.Codigo
                Log.Escrever([Enum].Modulo.Cadastros, [Enum].Telas.Cadastro_Plano_Contas1, [Enum].Acao_INTERMEDIARIO.Alteracao, _Frase_Log)
            End If

        Catch _Ex As Campo_Obrigatorio_Branco
            e.Ocorreu_Erro = True

            Dim _Campo As String = _Ex.Nome_Campo

            ' Nome_Campo picks the field that gets the error text and the focus; any other field
            ' name leaves focus on B_Novo.
            Select Case _Campo
                Case "Código"
                    _Objeto_Foco = Me.Codigo
                    Me.Codigo.Mensagem_Erro = _Ex.Message
                Case "Nome"
                    _Objeto_Foco = Me.Nome
                    Me.Nome.Mensagem_Erro = _Ex.Message
            End Select

            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", _Ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Tamanho_75, Nothing, _Objeto_Foco, Nothing, "", TextAlignment.Center, False, True, False)
        Catch ex_c_dupl As Chave_Duplicada
            e.Ocorreu_Erro = True

            Me.Codigo.Mensagem_Erro = ex_c_dupl.Frase_Geral_Codigo

            Dim _Dialogo As New Dialogo(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex_c_dupl.Frase_Geral_Codigo, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Tamanho_75, Nothing, Codigo, False, "", True, False)
        Catch ex As Exception
            e.Ocorreu_Erro = True

            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Tamanho_75, Nothing, _Objeto_Foco, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub

    Private Sub Botoes_Controle_Tela_Antes_Fechar(sender As Object, e As ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar
        ' The close is cancelled when the user declines to discard unsaved changes.
        e.Cancelar = (_DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) = False)
    End Sub

    Private Sub B_Novo_Click() Handles B_Novo.Click
        ' Proceeds only when there is nothing to lose or the user accepts discarding the changes.
        Dim _Executou_Novo As Boolean = _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False)

        If _Executou_Novo = False Then Exit Sub

        ' The checker is paused while Nova_Linha resets the bound fields, then Start takes the
        ' blank form as the new baseline.
        _DChecker.Pausado = True

        _Controlador.Nova_Linha()

        Funcoes.Limpa_Mensagens_Erro(Grid_Dados)

        Me.Codigo.IsEnabled = True
        ' A new row is never Fixo, so the Sobe_Fixo storyboard plays and the code field is
        ' unlocked for typing.
        Animar_Fixo(False)

        Grid_Dados.IsEnabled = Not Controlador.Linha.Fixo

        Codigo.Focus()

        _DChecker.Start()
    End Sub

#Region "Listas"
    Private Sub Lista_Cadastrados_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Lista_Cadastrados.MouseUp
        Selecionar_Item_da_Lista()
    End Sub

    Private Sub Selecionar_Item_da_Lista()
        ' SelectedItem is Nothing when no row is selected; the check below stops there.
        Dim _Plano_Selecionado As Plano_Contas1 = CType(Lista_Cadastrados.SelectedItem, Plano_Contas1)

        If _Plano_Selecionado Is Nothing Then Exit Sub

        ' List picks look the row up by Ordem with True as the third argument, unlike a typed
        ' code, which passes the code string and False.
        Me._Controlador.Acha1(_Plano_Selecionado.Ordem, False, True)

        Animar_Fixo(Controlador.Linha.Fixo)

        Grid_Dados.IsEnabled = Not Controlador.Linha.Fixo

        Setar_Foco(_Plano_Selecionado.Codigo)
        Setar_Foco(_Plano_Selecionado.Codigo)

        _DChecker.Start()
        Codigo.IsEnabled = False

        Funcoes.Limpa_Mensagens_Erro(Grid_Dados)

        If S9_Ambiente.Ambiente.Filial_Atual.Instancia.Gravar_Log Then Me.Grava_Log("Buscou um registro - Código " & Controlador.Linha.Codigo, Funcoes_Util_Dados.Tipo_Log.Leitura)
    End Sub

    '... Esse evento é o responsável por buscar o item que está sendo mostrado na tela.
    '... Essa rotina é chamada quando o registro sendo mostrado é alterado.
    Private Sub Lista_Cadastrados_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles Lista_Cadastrados.SelectionChanged
        ' Resetting SelectedIndex to -1 below raises SelectionChanged again; this guard ends that
        ' second call before it prompts.
        If Lista_Cadastrados.SelectedIndex < 0 Then Exit Sub

        Dim _Executou_Novo As Boolean = _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False)

        If _Executou_Novo = False Then
            Lista_Cadastrados.SelectedIndex = -1
            e.Handled = True
            Exit Sub
        End If

        Selecionar_Item_da_Lista()
    End Sub
#End Region

#End Region

#Region "Pesquisa"
    '... Fecha a caixa de texto de pesquisa
    Private Sub Expander_Cadastrados_Collapsed(sender As Object, e As System.Windows.RoutedEventArgs) Handles Expander_Cadastrados.Collapsed
        ' Fades the filter out over 300 ms and disables it so that keyboard focus cannot reach it.
        Opacidade.Animar_Opacidade(Filtro, 1, 0, 300, 0, Nothing, True)
        Filtro.IsEnabled = False

        Filtro.ToolTip = Nothing

        ' Passing 0 sends focus to the first enabled field among Codigo, Nome and B_Novo.
        Setar_Foco(0)
    End Sub

    Private Sub Expander_Cadastrados_Expanded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Expander_Cadastrados.Expanded
        Filtro.IsEnabled = True

        If Ambiente.Sistema.Instancia.Rodando_Via_Internet Then
            Filtro.ToolTip = "Sistema sendo utilizado via internet, busca limitada."
            Filtro.Focus()
        End If

        Opacidade.Animar_Opacidade(Filtro, 0, 1, 300, 0, Nothing, True)
        ' Locally the list is filled as soon as it opens; over the internet the search waits for
        ' the magnifier click, which requires a filter.
        If Ambiente.Sistema.Instancia.Rodando_Via_Internet = False Then Pesquisar_Planos(Filtro.Text)
    End Sub

    Private Sub _Controlador_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles _Controlador.Pesquisa_Concluida
        e.Handled = True

        Dispatcher.BeginInvoke(Sub()
                               End Sub)
    End Sub
#End Region

#Region "Funções de busca"
    Private Sub B_Apagar_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar.Click
        ' Deleting needs the Excluir permission for Plano_Contas1.
        If Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Plano_Contas1", Classe_Segurancas.Tipo_Funcao.Excluir, B_Apagar, "", True) = False Then Exit Sub

        ' Saved Fixo rows are refused. A row with Ordem 0 skips this check and goes to the
        ' confirmation.
        If Controlador.Linha.Ordem > 0 AndAlso Controlador.Linha.Fixo Then
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "Esse plano não pode ser apagado.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Tamanho_75, Nothing, B_Apagar, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        ' "Não" is the dialog's default choice, so an accidental Enter keeps the row.
        Dim _Dialogo As New Dialogo(Me.Tela_Raiz, Me.Tela_Em_Si, "Apagar", "Deseja apagar esse registro?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Tamanho_75, Nothing, Nothing, False, "", True, False)

        AddHandler _Dialogo.Dialogo_Concluido, Sub(d As Dialogo, args As Dialogo_Concluido_EventArgs)
                                                   If d.Botao_Selecionado = "Não" Then
                                                       B_Apagar.Focus()
                                                       Exit Sub
                                                   End If

                                                   Try
                                                       ' The code and the log phrase are captured before
                                                       ' Apagar_Linha so that both logs describe the
                                                       ' deleted row.
                                                       Dim _Codigo As Integer = Controlador.Linha.Codigo
                                                       Dim _Frase_Log As String = "Ordem:" & Controlador.Linha.Ordem & " Código:" & Controlador.Linha.Codigo & " Nome:" & Controlador.Linha.Nome

                                                       _Controlador.Apagar_Linha()

                                                       Grava_Log("Apagou registro: " & _Codigo, Funcoes_Util_Dados.Tipo_Log.Exclusao)
                                                       Log.Escrever([Enum].Modulo.Cadastros, [Enum].Telas.Cadastro_Plano_Contas1, [Enum].Acao_BASICO.Exclusao, _Frase_Log)

                                                       ' Restarting the checker marks the form clean before
                                                       ' B_Novo_Click asks about unsaved changes, and then
                                                       ' the form is reset to a blank record.
                                                       _DChecker.Start()
                                                       B_Novo_Click()
                                                   Catch ex_ins As Falha_Insercao
                                                       Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex_ins.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Tamanho_75, Nothing, Codigo, Nothing, "", TextAlignment.Center, False, True, False)
                                                   Catch ex_exc As Falha_Exclusao
                                                       Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex_exc.Mensagem_Geral, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Tamanho_75, Nothing, B_Apagar, Nothing, "", TextAlignment.Center, False, True, False)
                                                   Catch ex As Exception
                                                       Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Tamanho_75, Nothing, B_Apagar, Nothing, "", TextAlignment.Center, False, True, False)
                                                   End Try
                                               End Sub
    End Sub

    Private Sub Pesquisar_Planos(Texto As String)
        ' Shows a wait indicator over the screen before the controller starts the search.
        _Espera_Pesquisa = New S9_Funcoes.Espera_Circular
        Exibir_Tela(_Espera_Pesquisa, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

        Me.Controlador.Pesquisar(Texto)
    End Sub
#End Region

    ''' <summary>
    ''' A Procura_Codigo above 0 means a row was just loaded. Focus then goes to Nome, or to B_Novo
    ''' when Nome is disabled, which happens because a Fixo row disables Grid_Dados and WPF passes
    ''' IsEnabled down to the children. Example: Setar_Foco("12") on a Fixo row focuses B_Novo.
    ''' Otherwise the first enabled field among Codigo, Nome and B_Novo gets focus. Ignorar_Foco
    ''' True does nothing.
    ''' </summary>
    Public Overloads Sub Setar_Foco(Optional Procura_Codigo As Object = 0, Optional Ignorar_Foco As Boolean = False)
        If Ignorar_Foco = True Then Exit Sub

        If Procura_Codigo > 0 Then
            If Nome.IsEnabled = True Then
                Nome.Focus()
            Else
                B_Novo.Focus()
            End If

            Exit Sub
        End If

        If Codigo.IsEnabled = True Then
            Codigo.Focus()
        ElseIf Nome.IsEnabled = True Then
            Nome.Focus()
        Else
            B_Novo.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Busca e insere o próximo código disponível.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Proximo_Codigo()
        ' Runs only while Codigo is blank, so a code already typed is never overwritten.
        If Codigo.Text <> "" Then Exit Sub

        Controlador.Proximo_Codigo(9999, "Codigo", False, 0, "Ordem_Filial", "", False)
        Nome.Focus()
    End Sub

    Private Sub Animar_Fixo(Desce_Fixo As Boolean)
        Dim Animacao As Storyboard = Nothing

        If Desce_Fixo = True Then
            ' The storyboards are looked up by key; if a key is not found, no animation plays.
            Animacao = Me.TryFindResource("Desce_Fixo")
        Else
            Animacao = Me.TryFindResource("Sobe_Fixo")
        End If

        If Animacao Is Nothing Then Exit Sub

        Animacao.Begin()
    End Sub

    ''' <summary>
    ''' Every entry from this screen goes to the Cadastros module at level Alto, with the current
    ''' row's Nome and the current branch's Ordem.
    ''' </summary>
    Public Sub Grava_Log(Descricao As String, Tipo As Funcoes_Util_Dados.Tipo_Log)
        Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.Cadastros,
                                      Me.Tela_Enum,
                                      Tipo,
                                      Funcoes_Util_Dados.Nivel_Log.Alto,
                                      Descricao,
                                      0, 0,
                                      Me.Controlador.Linha.Nome,
                                      Ambiente.Filial_Atual.Instancia.Ordem,
                                      0, False)
    End Sub
End Class
