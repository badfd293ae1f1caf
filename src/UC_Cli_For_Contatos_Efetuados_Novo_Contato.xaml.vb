' Provides the screen for creating or editing one contact-made record of the customer or supplier
' open in the parent Tela_Cli_For, with the fields bound through DataContext to
' Controlador_Efetuados and its Linha. A DirtyChecker watching Tela_Raiz turns the save button on
' only while something has changed, and Start is called again after loading, after New and after a
' save so the current values become the new baseline. The employee can come from the search screen
' (Terminou_Pesquisa) or from a typed code (LostFocus, then Seta_Func); both fill
' Detalhe_Funcionario and Linha the same way, with _Buscando_Funcionario keeping the text handlers
' from reacting to those writes. Saving runs in the save button's Valida_Gravacao handler, which
' checks permissions and offline mode, then saves, reloads the list and writes a log entry.
Imports System.Data.SqlClient
Imports System.Data.Linq.SqlClient
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Xceed.Wpf.DataGrid
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Ambiente.Ambiente
Imports S9_Classes
Imports S9_DirtyChecker
Imports S9_Funcoes
Imports S9_Funcoes.Funcoes
Imports S9_Funcoes.Seguranca
Imports S9_Excecao
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

Public Class NovoContatoEfetuadoControl
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' WithEvents so DirtyChanged can switch B_Gravar_Efetuado on and off. The handlers call it to
    ''' confirm before discarding edits and to reset the baseline.
    ''' </summary>
    Private WithEvents _DChecker As DirtyChecker

    Private _Tela_Pai As Tela_Cli_For
    Private _Controlador_Cli_For As Classe_Cli_For
    Private _Controlador_Tipo_Contato As New Classe_Tipo_Contato_Efetuado

    Private WithEvents _Dlg_Erro As Dialogo

    ''' <summary>
    ''' Control to focus once the required-field dialog closes. It is set only in the
    ''' Campo_Obrigatorio_Branco catch and read by _Dlg_Erro_Dialogo_Concluido.
    ''' </summary>
    Private _Objeto_Foco As Object

    ''' <summary>
    ''' True while the employee search is open or an employee lookup is running. LostFocus and
    ''' Nome_Funcionario_TextChanged return early while it is set, so programmatic writes of code
    ''' and name neither start another lookup nor wipe the selection. Every path through the lookups
    ''' must set it back to False.
    ''' </summary>
    Private _Buscando_Funcionario As Boolean = False
    Private Tempo As Decimal = 100D

    ''' <summary>
    ''' WithEvents so Terminou_Pesquisa is handled below. A new instance is created each time the
    ''' magnifier is clicked.
    ''' </summary>
    Private WithEvents _Pesquisa_Funcionarios As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)


    ''' <summary>
    ''' Used as the title binding. PropertyChanged is raised for it after New and after a save,
    ''' because Linha.Ordem can change at those points.
    ''' </summary>
    Public ReadOnly Property Titulo_Tela As String
        Get
            ' An Ordem of zero or less means the line has not been saved yet, so it counts as new.
            ' For example, Ordem 0 gives "Novo Contato Efetuado" and Ordem 15 gives "Editar
            ' Contato Efetuado".
            If _Controlador_Cli_For Is Nothing Then Return "Novo Contato Efetuado"


            If _Controlador_Cli_For.Controlador_Efetuados.Linha.Ordem <= 0 Then
                Return "Novo Contato Efetuado"
            Else
                Return "Editar Contato Efetuado"
            End If

        End Get
    End Property


    ''' <summary>
    ''' Controlador_Cli_For must already hold Controlador_Efetuados, because it becomes the
    ''' DataContext. The DirtyChecker baseline taken here is taken again in Loaded, after any
    ''' default values are set.
    ''' </summary>
    Public Sub New(ByRef Tela_Pai As Tela_Cli_For, ByRef Controlador_Cli_For As Classe_Cli_For)
        InitializeComponent()


        _Tela_Pai = Tela_Pai
        _Controlador_Cli_For = Controlador_Cli_For

        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Titulo_Tela"))

        DataContext = _Controlador_Cli_For.Controlador_Efetuados
        '---------------------------------------------------------------------------

        _DChecker = New DirtyChecker()
        _DChecker.Container = Tela_Raiz
        _DChecker.Start()

    End Sub

    '--------------------------------------------------------------------------------------------------------------------------------
    '----------------------------------------------------    BOTÕES    ------------------------------------------------------------

    Private Sub B_Voltar_Click() Handles B_Voltar_Efetuado.Click

        ' When the confirmation returns False the screen stays open and the pending edits remain.
        ' Otherwise the parent removes this control.
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar_Efetuado, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Return


        _Tela_Pai.Remove_Novo_Contato_Efetuado()


    End Sub

    '--------------------------------------------------------------------------------------------------------------------------------
    '------------------------------------   TIPO   ------------------------------------
    Private Sub Tipo_Contato_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Tipo_Contato.Clicou_Lupa

        ' The text already typed in Tipo_Contato is passed as the starting search text, and
        ' Tipo_Contato is the field that receives the selection.
        _Controlador_Cli_For.Controlador_Efetuados.Detalhe_Tipo_Contato.Selecionar(Tela_Raiz, Tela_Em_Si, "Tipos de Contatos Efetuados - Busca", Tipo_Contato, Nothing, Tipo_Contato.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(50, 30, 50, 50), Nothing, False, False, Nothing, Nothing, 0, True, True, True, "")

    End Sub

    '------------------------------------   FUNCIONÁRIO   ------------------------------------
    '--------------------------------------------------------------------------------------------------------------------------------
    '------------------------------------   FUNCIONARIO   ------------------------------------
    Private Sub Text_Funcionario_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Funcionario.Clicou_Lupa

        ' Three result templates are offered; they are simple, medium and complete. "Nome" is
        ' passed as the field the search starts on.
        _Pesquisa_Funcionarios = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios) _
            ("Funcionários  - Busca", {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"}, _
            "Estilo_Expander_Busca_Cadastro", "Estilo_Borda_Externa_Cadastro", _
            "Nome", New Tela_Funcionarios_Busca_Filtro, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, , _
            New Classe_Funcionarios(False, False), Nothing, Nothing, "", Nothing)

        ' Photos are requested only while the complete template is active. Switching back to the
        ' simple or medium template turns them off again.
        AddHandler _Pesquisa_Funcionarios.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                                _Pesquisa_Funcionarios.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_Funcionarios")
                                                            End Sub

        With _Pesquisa_Funcionarios.Controlador.Controlador_Filtro
            .Todos_Vendedor_Tecnico = True
            .Registros_Pagina = 3
        End With
        ' Set before the search opens, so a LostFocus on Text_Funcionario while the search is up
        ' returns early. Terminou_Pesquisa clears it.
        _Buscando_Funcionario = True

        ' The local variable hides this control's own Tela_Raiz member. The search opens over the
        ' root of the parent Tela_Cli_For, found by walking up the visual tree.
        Dim Tela_Raiz = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Cli_For)(Me, Nothing)
        _Pesquisa_Funcionarios.Abrir_Selecao(Tela_Raiz.Tela_Raiz, Tela_Em_Si, Falou_Com, Text_Funcionario.Text, New Thickness(10, 70, 10, 10), Text_Funcionario, False, True, True, True, True)

    End Sub


    ''' <summary>
    ''' The flag is cleared first, so a cancelled or empty result also releases the field handlers.
    ''' </summary>
    Private Sub _Pesquisa_Funcionarios1_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As S9_Classe_Dados.Funcionarios) Handles _Pesquisa_Funcionarios.Terminou_Pesquisa
        _Buscando_Funcionario = False

        If Cancelado Then Return

        If Entidade_Selecionada Is Nothing Then Return

        ' Desabilita_Buscas wraps the three Detalhe_Funcionario writes. Seta_Func does the same,
        ' so change both together.
        _Controlador_Cli_For.Controlador_Efetuados.Detalhe_Funcionario.Desabilita_Buscas = True

        _Controlador_Cli_For.Controlador_Efetuados.Detalhe_Funcionario.Valor_Salvar = Entidade_Selecionada.Ordem
        _Controlador_Cli_For.Controlador_Efetuados.Detalhe_Funcionario.Valor_Chave = Entidade_Selecionada.Codigo
        _Controlador_Cli_For.Controlador_Efetuados.Detalhe_Funcionario.Valor_Detalhe = Entidade_Selecionada.Apelido

        _Controlador_Cli_For.Controlador_Efetuados.Detalhe_Funcionario.Desabilita_Buscas = False

        ' Linha keeps the employee's Apelido as Nome_Funcionario, just as the detail does, so
        ' Nome_Funcionario_TextChanged finds the two equal and keeps the selection.
        _Controlador_Cli_For.Controlador_Efetuados.Linha.Ordem_Funcionario = Entidade_Selecionada.Ordem
        _Controlador_Cli_For.Controlador_Efetuados.Linha.Codigo_Funcionario = Entidade_Selecionada.Codigo
        _Controlador_Cli_For.Controlador_Efetuados.Linha.Nome_Funcionario = Entidade_Selecionada.Apelido

    End Sub

    ''' <summary>
    ''' Runs when the user leaves the code field. Blank or "0" clears the employee. A code equal to
    ''' the stored one does nothing. Any other code forces a lookup by code.
    ''' </summary>
    Private Sub Text_Funcionario_LostFocus(sender As Object, e As RoutedEventArgs) Handles Text_Funcionario.LostFocus
        If _Buscando_Funcionario Then Return
        _Buscando_Funcionario = True

        ' Seta_Func(Nothing, "") takes the clearing branch. That branch resets the flag set just
        ' above.
        If Text_Funcionario.Text.Trim.Length = 0 OrElse Text_Funcionario.Text.Trim = "0" Then
            Seta_Func(Nothing, "")
            Return
        End If

        ' Non-numeric text becomes "0" through implicit conversion, so the CInt below and in
        ' Seta_Func cannot fail on letters.
        If IsNumeric(Text_Funcionario.Text) = False Then Text_Funcionario.Text = 0

        Dim Codigo = If(Text_Funcionario.Text <> "", CInt(Text_Funcionario.Text), 0)

        ' Example: the line holds code 7 and the user types 12. Ordem_Funcionario goes to 0 and
        ' Codigo_Funcionario to 12, then Seta_Func(0, "12") searches by code. If 7 is typed again,
        ' the flag is cleared and nothing else happens.
        If Codigo <> _Controlador_Cli_For.Controlador_Efetuados.Linha.Codigo_Funcionario Then
            _Controlador_Cli_For.Controlador_Efetuados.Linha.Ordem_Funcionario = 0
            _Controlador_Cli_For.Controlador_Efetuados.Linha.Codigo_Funcionario = Codigo
        Else
            _Buscando_Funcionario = False
            Return
        End If

        ' Ordem_Funcionario is 0 at this point, so Seta_Func always takes its lookup-by-code
        ' branch from here.
        Seta_Func(_Controlador_Cli_For.Controlador_Efetuados.Linha.Ordem_Funcionario, Codigo)

    End Sub

    ''' <summary>
    ''' Has three outcomes. No Ordem plus code "" or "0" clears the employee. An Ordem of Nothing or
    ''' 0 looks the employee up by code. Any other Ordem looks it up by Ordem. A failed lookup
    ''' clears the detail and Linha, and a found one copies Ordem, Codigo and Apelido from
    ''' Controlador_Funcionario.Linha into both. Codigo must be numeric on the by-code path because
    ''' of CInt.
    ''' </summary>
    Sub Seta_Func(ByVal Ordem As Nullable(Of Long), Codigo As String)

        ' Both "" and "0" count as no code, matching the blank-or-zero test in LostFocus.
        If Ordem Is Nothing AndAlso {"", "0"}.Contains(Codigo) Then

            _Controlador_Cli_For.Controlador_Efetuados.Detalhe_Funcionario.Inicializar()
            _Controlador_Cli_For.Controlador_Efetuados.Linha.Ordem_Funcionario = 0
            _Controlador_Cli_For.Controlador_Efetuados.Linha.Codigo_Funcionario = 0
            _Controlador_Cli_For.Controlador_Efetuados.Linha.Nome_Funcionario = String.Empty
            _Buscando_Funcionario = False
            Return
        Else
            If (Ordem Is Nothing OrElse Ordem = 0) Then

                'Tem o código mas não a ordem. Provavelmente digitaram o código na mão. Vamos deixar a classe localizar a ordem.
                If _Controlador_Cli_For.Controlador_Efetuados.Controlador_Funcionario.Acha1(CInt(Codigo), False, False) = False Then
                    ' An unknown code is cleared to 0 rather than kept, so the field does not keep
                    ' a code that points to no employee.
                    _Controlador_Cli_For.Controlador_Efetuados.Detalhe_Funcionario.Inicializar()
                    _Controlador_Cli_For.Controlador_Efetuados.Linha.Ordem_Funcionario = 0
                    _Controlador_Cli_For.Controlador_Efetuados.Linha.Codigo_Funcionario = 0
                    _Controlador_Cli_For.Controlador_Efetuados.Linha.Nome_Funcionario = String.Empty
                    _Buscando_Funcionario = False
                    Return
                Else
                    ' Values come from Controlador_Funcionario.Linha, which Acha1 has just loaded,
                    ' not from the typed text.
                    _Controlador_Cli_For.Controlador_Efetuados.Detalhe_Funcionario.Desabilita_Buscas = True
                    _Controlador_Cli_For.Controlador_Efetuados.Detalhe_Funcionario.Valor_Salvar = _Controlador_Cli_For.Controlador_Efetuados.Controlador_Funcionario.Linha.Ordem
                    _Controlador_Cli_For.Controlador_Efetuados.Detalhe_Funcionario.Valor_Chave = _Controlador_Cli_For.Controlador_Efetuados.Controlador_Funcionario.Linha.Codigo
                    _Controlador_Cli_For.Controlador_Efetuados.Detalhe_Funcionario.Valor_Detalhe = _Controlador_Cli_For.Controlador_Efetuados.Controlador_Funcionario.Linha.Apelido
                    _Controlador_Cli_For.Controlador_Efetuados.Detalhe_Funcionario.Desabilita_Buscas = False
                    _Controlador_Cli_For.Controlador_Efetuados.Linha.Ordem_Funcionario = _Controlador_Cli_For.Controlador_Efetuados.Controlador_Funcionario.Linha.Ordem
                    _Controlador_Cli_For.Controlador_Efetuados.Linha.Codigo_Funcionario = _Controlador_Cli_For.Controlador_Efetuados.Controlador_Funcionario.Linha.Codigo
                    _Controlador_Cli_For.Controlador_Efetuados.Linha.Nome_Funcionario = _Controlador_Cli_For.Controlador_Efetuados.Controlador_Funcionario.Linha.Apelido
                    _Buscando_Funcionario = False
                    Return
                End If

            End If

            'Tem Ordem.
            If _Controlador_Cli_For.Controlador_Efetuados.Controlador_Funcionario.Acha1(Ordem, True, False) = False Then
                _Controlador_Cli_For.Controlador_Efetuados.Detalhe_Funcionario.Inicializar()
                _Controlador_Cli_For.Controlador_Efetuados.Linha.Ordem_Funcionario = 0
                _Controlador_Cli_For.Controlador_Efetuados.Linha.Codigo_Funcionario = 0
                _Controlador_Cli_For.Controlador_Efetuados.Linha.Nome_Funcionario = String.Empty
            Else
                _Controlador_Cli_For.Controlador_Efetuados.Detalhe_Funcionario.Desabilita_Buscas = True
                _Controlador_Cli_For.Controlador_Efetuados.Detalhe_Funcionario.Valor_Salvar = _Controlador_Cli_For.Controlador_Efetuados.Controlador_Funcionario.Linha.Ordem
                _Controlador_Cli_For.Controlador_Efetuados.Detalhe_Funcionario.Valor_Chave = _Controlador_Cli_For.Controlador_Efetuados.Controlador_Funcionario.Linha.Codigo
                _Controlador_Cli_For.Controlador_Efetuados.Detalhe_Funcionario.Valor_Detalhe = _Controlador_Cli_For.Controlador_Efetuados.Controlador_Funcionario.Linha.Apelido
                _Controlador_Cli_For.Controlador_Efetuados.Detalhe_Funcionario.Desabilita_Buscas = False

                _Controlador_Cli_For.Controlador_Efetuados.Linha.Ordem_Funcionario = _Controlador_Cli_For.Controlador_Efetuados.Controlador_Funcionario.Linha.Ordem
                _Controlador_Cli_For.Controlador_Efetuados.Linha.Codigo_Funcionario = _Controlador_Cli_For.Controlador_Efetuados.Controlador_Funcionario.Linha.Codigo
                _Controlador_Cli_For.Controlador_Efetuados.Linha.Nome_Funcionario = _Controlador_Cli_For.Controlador_Efetuados.Controlador_Funcionario.Linha.Apelido
            End If

        End If
        ' Releases the flag for the by-Ordem path. The other paths return earlier and clear it
        ' themselves.
        _Buscando_Funcionario = False

    End Sub

    ''' <summary>
    ''' Editing the name by hand so it differs from the selected employee's Apelido drops the
    ''' selection: Ordem and code go to 0 and the typed name stays. For example, a detail of "ANA"
    ''' edited to "ANAX" clears the link. Nothing happens while no detail value is set.
    ''' </summary>
    Private Sub Nome_Funcionario_TextChanged(sender As Object, e As TextChangedEventArgs) Handles Nome_Funcionario.TextChanged
        If _Buscando_Funcionario Then Return
        If _Controlador_Cli_For.Controlador_Efetuados.Detalhe_Funcionario.Valor_Detalhe IsNot Nothing AndAlso _Controlador_Cli_For.Controlador_Efetuados.Detalhe_Funcionario.Valor_Detalhe <> Nome_Funcionario.Text Then
            _Controlador_Cli_For.Controlador_Efetuados.Detalhe_Funcionario.Inicializar()
            _Controlador_Cli_For.Controlador_Efetuados.Linha.Ordem_Funcionario = 0
            _Controlador_Cli_For.Controlador_Efetuados.Linha.Codigo_Funcionario = 0
        End If
    End Sub

    Private Sub Text_Funcionario_TextChanged(sender As Object, e As TextChangedEventArgs) Handles Text_Funcionario.TextChanged
        ' Any edit clears the warning and error set by a failed save, so a stale message does not
        ' stay on the field.
        Text_Funcionario.Mensagem_Atencao = ""
        Text_Funcionario.Mensagem_Erro = ""
    End Sub


    Private Sub _DChecker_DirtyChanged(sender As Object, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' Saving is possible exactly while the DirtyChecker reports changes, so the Start calls
        ' after save and New switch the button off.
        B_Gravar_Efetuado.IsEnabled = e.Dirty
    End Sub

    ''' <summary>
    ''' Shortcuts route through the same buttons and checks as a mouse click, and only when the
    ''' button is enabled.
    ''' </summary>
    Private Sub UC_Cli_For_Contatos_Efetuados_Novo_Contato_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        'Tecla F2 - Grava
        If e.Key = Key.F2 Then
            e.Handled = True
            If B_Gravar_Efetuado.IsEnabled Then
                ' Focus moves to the button before saving. This makes the field being edited lose
                ' focus first, so, for example, a code still being typed in Text_Funcionario goes
                ' through its LostFocus lookup before the save runs.
                B_Gravar_Efetuado.Focus()
                B_Gravar_Efetuado.Gravar(False)
            End If
        End If

        'Tecla F5 - Novo
        If e.Key = Key.F5 Then
            e.Handled = True
            If B_Novo_Efetuado.IsEnabled Then
                B_Novo_Efetuado.Focus()
                B_Novo_Click()
            End If
        End If

        'Tecla ESC - Sair
        If e.Key = Key.Escape Then
            e.Handled = True
            If B_Voltar_Efetuado.IsEnabled Then
                ' Esc goes through the same unsaved-changes confirmation as the Voltar button.
                B_Voltar_Click()
            End If
        End If

    End Sub

    Private Sub UC_Cli_For_Contatos_Efetuados_Novo_Contato_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Defaults are applied only to an unsaved line. Start follows so those defaults are not
        ' counted as user changes.
        If _Controlador_Cli_For.Controlador_Efetuados.Linha.Ordem = 0 Then Seta_Valores_Iniciais()
        _DChecker.Start()
        Tipo_Contato.Focus()
    End Sub

    ''' <summary>
    ''' Fills only the date and the current user's name. Ordem_Funcionario and Codigo_Funcionario
    ''' are left as Nova_Linha or the constructor left them.
    ''' </summary>
    Private Sub Seta_Valores_Iniciais()
        _Controlador_Cli_For.Controlador_Efetuados.Linha.Data = Now
        _Controlador_Cli_For.Controlador_Efetuados.Linha.Nome_Funcionario = Usuario_Atual.Instancia.Apelido
    End Sub

    Private Sub B_Novo_Click() Handles B_Novo_Efetuado.Click

        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar_Efetuado, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Return

        ' Paused while the line is replaced and the defaults are written. Start below then takes
        ' the fresh values as the baseline.
        _DChecker.Pausado = True

        ' The new line is tied to the customer or supplier currently open, through its Ordem.
        _Controlador_Cli_For.Controlador_Efetuados.Nova_Linha(_Controlador_Cli_For.Linha.Ordem)
        ' DataContext is set to Nothing and back because the controller is the same object.
        ' Assigning the same instance again would not refresh the bindings to the new Linha.
        DataContext = Nothing
        DataContext = _Controlador_Cli_For.Controlador_Efetuados

        Seta_Valores_Iniciais()

        Limpa_Mensagens_Erro(Me)

        ' The new line has Ordem 0, so the title goes back to "Novo Contato Efetuado".
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Titulo_Tela"))

        _DChecker.Start()
        Tipo_Contato.Focus()

    End Sub

    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar_Efetuado.Valida_Gravacao

        ' The permission checked depends on whether the line is new (Ordem 0, inclusion) or
        ' existing (alteration). Setting e.Ocorreu_Erro tells the save button the save did not
        ' happen.
        If Classe_Segurancas.Consultar_Seguranca(Usuario_Atual.Instancia.Ordem, "Cli_For", If(_Controlador_Cli_For.Controlador_Efetuados.Linha.Ordem = 0, Classe_Segurancas.Tipo_Funcao.Grava_Inclusao, Classe_Segurancas.Tipo_Funcao.Grava_Alteracao), B_Gravar_Efetuado, "", True) = False Then

            e.Ocorreu_Erro = True
            Return
        End If

        'Desabilita o botão gravar para que o usuário não aperte duas vezes e duplique os dados.
        B_Gravar_Efetuado.IsEnabled = False


        Dim Log As String

        ' On an offline base, a parent record whose Alteracoes_Off_Line is 0 blocks the save.
        ' Every failure path below turns the button back on, because it was turned off above.
        If Banco_Dados.Base_OffLine AndAlso _Tela_Pai.Controlador_Cli_For.Linha.Alteracoes_Off_Line = 0 Then
            Dialogo.Exibir(_Tela_Pai.Tela_Raiz, Tela_Em_Si, "Atenção", "Apenas novos cadastros de Clientes/Fornecedores serão exportados para a base online.", _
                           Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Novo_Efetuado, Nothing, "", TextAlignment.Center, False, True, False)
            B_Gravar_Efetuado.IsEnabled = True
            e.Ocorreu_Erro = True
            Return
        End If

        Try

            ' Captured before Gravar_Linha, so the log type reflects whether the line was new
            ' before the save ran.
            Dim Inclusao As Boolean = _Controlador_Cli_For.Controlador_Efetuados.Linha.Ordem = 0

            ' Only edits to existing contacts need ALTERAR_CONTATO_EFETUADO; new contacts skip
            ' this check.
            If Inclusao = False AndAlso _Controlador_Cli_For.Controlador_Permissoes.ALTERAR_CONTATO_EFETUADO = False Then
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "O funcionário '" & Usuario_Atual.Instancia.Apelido & "' não tem permissão para alterar contato.", _
                               Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Gravar_Efetuado, Nothing, "", TextAlignment.Center, False, True, False)
                B_Gravar_Efetuado.IsEnabled = True
                e.Ocorreu_Erro = True
                Return
            End If

            ' Both the save and the reload of the contact list use the parent record's Ordem.
            ' Start then re-baselines, which turns off the save button through DirtyChanged.
            _Controlador_Cli_For.Controlador_Efetuados.Gravar_Linha(_Controlador_Cli_For.Linha.Ordem)

            _Controlador_Cli_For.Controlador_Efetuados.Pesquisar(_Controlador_Cli_For.Linha.Ordem, True)

            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Titulo_Tela"))

            _DChecker.Start()


            ' Keeps the first 30 characters of the description and always adds "...". A
            ' 10-character description also ends with "...".
            Log = "Ordem: " & _Controlador_Cli_For.Controlador_Efetuados.Linha.Ordem & ", Falou Com : " & _Controlador_Cli_For.Controlador_Efetuados.Linha.Falou_Com _
                & " , Descrição: " & Left(_Controlador_Cli_For.Controlador_Efetuados.Linha.Descricao.ToString, 30) & "..."


            If Inclusao Then
                _Tela_Pai.Grava_Log("Gravou um contato. " & Log, S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log.Inclusao_Geral)
            Else
                _Tela_Pai.Grava_Log("Alterou um contato. " & Log, S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log.Alteracao_Geral)
            End If

        Catch ex_MsgBox As Excecoes.Validacao.Campo_Obrigatorio_Branco

            e.Ocorreu_Erro = True

            B_Gravar_Efetuado.IsEnabled = True

            ' The dialog is kept in the WithEvents field, so its close event can return focus to
            ' the field that failed. Field names other than the four below leave _Objeto_Foco
            ' unchanged.
            _Dlg_Erro = New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", ex_MsgBox.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, False, "", True, False)

            If ex_MsgBox.Nome_Campo = "Funcionário" Then
                _Objeto_Foco = Text_Funcionario
                Text_Funcionario.Mensagem_Erro = ex_MsgBox.Message
            End If
            If ex_MsgBox.Nome_Campo = "Falou Com" Then
                _Objeto_Foco = Falou_Com
                Falou_Com.Mensagem_Erro = ex_MsgBox.Message
            End If
            If ex_MsgBox.Nome_Campo = "Descrição" Then
                _Objeto_Foco = Descricao
                Descricao.Mensagem_Erro = ex_MsgBox.Message
            End If
            If ex_MsgBox.Nome_Campo = "Tipo" Then
                _Objeto_Foco = Tipo_Contato
                Tipo_Contato.Mensagem_Erro = ex_MsgBox.Message
            End If

        Catch ex As Exception

            B_Gravar_Efetuado.IsEnabled = True

            e.Ocorreu_Erro = True

            ' Generic errors use a local dialog that is not hooked to Dialogo_Concluido, so no
            ' field gets focus when it closes.
            Dim Dialogo As New Dialogo(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, False, "", True, False)

        End Try

    End Sub

    Private Sub _Dlg_Erro_Dialogo_Concluido(Dialogo As Dialogo, e As Dialogo_Concluido_EventArgs) Handles _Dlg_Erro.Dialogo_Concluido
        ' _Objeto_Foco always holds one of the input controls assigned in the catch, so the cast
        ' to UIElement holds.
        If _Objeto_Foco IsNot Nothing Then DirectCast(_Objeto_Foco, UIElement).Focus()
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private Sub B_Tipo_Click(sender As Object, e As RoutedEventArgs) Handles B_Tipo.Click

        ' Offline bases cannot open the types registry from here; the dialog is shown and the
        ' handler stops.
        If Banco_Dados.Base_OffLine Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Essa base foi configurada para rodar offline. Somente serão aceitos cadastros de novos clientes e novas vendas.", _
                           Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Tipo, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        ' Opens the basic registry for contact types on top of this screen, using the same
        ' Detalhe_Tipo_Contato that the magnifier search on Tipo_Contato uses.
        _Controlador_Cli_For.Controlador_Efetuados.Detalhe_Tipo_Contato.Cadastro_Basico(Tela_Raiz, Tela_Em_Si, New UC_Cadastro_Basico_Inativo, "Tipos de Contatos Efetuados", Data, 25, False, Nothing, 0)


    End Sub

End Class
