' Code-behind for a WPF screen that edits one account-plan record at a time and lists the records
' already saved. Form fields bind through DataContext to the record held in Controlador.Linha. A
' DirtyChecker watches Grid_Dados and enables B_Gravar only while there are unsaved edits, so
' every path that loads, clears or saves a record calls _DChecker.Start afterwards to reset its
' baseline. Typing an existing code, or picking a row in Lista_Cadastrados, loads that record
' through Acha1; saving goes through B_Gravar's Valida_Gravacao event. The _Carregando flag is set
' by Codigo_LostFocus and read by that save handler, so the two depend on running in that order.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Classe_Dados.Excecoes
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports S9_Classe_Dados
Imports S9_Ambiente.Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados.Util
Imports S9_Classes
Imports S9_DirtyChecker
Imports S9_Excecao.Excecoes
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes
Imports S9_Funcoes.Dialogo
Imports S9_Funcoes.Seguranca
Imports S9_Utilitarios_Dados

Public Class PlanoContasNivel3Tela
    Implements INotifyPropertyChanged

    Private _Editando As Boolean = False
    ''' <summary>
    ''' Left True by Codigo_LostFocus only when B_Gravar has focus and Busca_Codigo_Repitido
    ''' returned True; the save handler then clears it and cancels the save, so the existing record
    ''' is loaded instead of being overwritten.
    ''' </summary>
    Private _Carregando As Boolean = False
    ''' <summary>
    ''' A new indicator is created for each search in Pesquisar_Planos and hidden in
    ''' _Controlador_Pesquisa_Concluida, so only the latest one is tracked.
    ''' </summary>
    Private _Espera_Pesquisa As Espera_Circular

    ''' <summary>
    ''' Used both for opening help on F1 and as the screen identifier in Grava_Log.
    ''' </summary>
    Public ReadOnly Property Tela_Enum As Tela_Origem_Logs
        Get
            Return Tela_Origem_Logs.Plano_Contas3
        End Get
    End Property

    Public Sub New(Optional Cadastro_Externo As Boolean = False, Optional Borda_Fundo_Modulo As Estilo_Borda_Fundo_Modulos = Nothing, Optional Rec_Desp As String = "")
        InitializeComponent()

        If Not String.IsNullOrEmpty(Rec_Desp) Then
            _Controlador = New Classe_Plano_Contas3(Rec_Desp)
        End If

        ' The checker is attached to Grid_Dados here but only started in the Loaded handler, once
        ' the initial values are in place.
        _DChecker = New DirtyChecker
        _DChecker.Container = Grid_Dados

        ' When the system runs over the internet, searches return smaller pages.
        If Sistema.Instancia.Rodando_Via_Internet Then Controlador.Qtde_Por_Pagina = Sistema.Qtde_Registros_Ler_Internet

        'Setando a opacidade para oculto para que não apareça "Filtro" no campo de filtro 
        Filtro.Opacity = 0

        Me._Cadastro_Externo = Cadastro_Externo
        Me.DataContext = Controlador

        ' Deleting is unavailable while the fiscal module is running.
        If Fiscal.Geral.Executando_Fiscal Then
            B_Apagar.Visibility = Visibility.Collapsed
        End If

        ' The border style is looked up in Bordas_Shapes.xaml using the enum value's name; if no
        ' resource has that key, the default border is kept.
        If Borda_Fundo_Modulo <> Estilo_Borda_Fundo_Modulos.Nenhum Then
            Dim Estilo As Object = Dicionario_Recursos("/S9_Recursos;component/Bordas_Shapes.xaml", Ler_Nome(Borda_Fundo_Modulo))

            If Estilo IsNot Nothing Then
                Me.Border1.Style = Estilo
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads the resource dictionary from the relative pack URI on every call, then returns the
    ''' entry for item, or Nothing when the key is absent.
    ''' </summary>
    Private Function Dicionario_Recursos(url As String, item As String) As Object
        Dim Recurso_Titulo As New Uri(url, UriKind.Relative)
        Dim rd As ResourceDictionary = Application.LoadComponent(Recurso_Titulo)
        Dim Dados As New Object
        Dados = rd(item)
        Return Dados
    End Function

    'Usando essa propriedade para anexar um <<Handle>>.
    Private WithEvents _DChecker As DirtyChecker

    ''' <summary>
    ''' Raised after a successful save, but only when the screen was opened as an external register,
    ''' so the caller receives the saved record.
    ''' </summary>
    Public Event Gravou_Plano3(Plano3 As Plano_Contas3)
    ''' <summary>
    ''' Raised instead of closing the screen when it is hosted as an external register, leaving the
    ''' host to remove it.
    ''' </summary>
    Public Event Fechou_Tela()
    Private _Cadastro_Externo As Boolean

    ReadOnly Property Cadastro_Externo As Boolean
        Get
            Return _Cadastro_Externo
        End Get
    End Property

    Private WithEvents _Controlador As Classe_Plano_Contas3
    ''' <summary>
    ''' Lazily creates a controller with an empty Rec_Desp, so callers never see Nothing.
    ''' </summary>
    Public ReadOnly Property Controlador As Classe_Plano_Contas3
        Get
            If _Controlador Is Nothing Then
                _Controlador = New Classe_Plano_Contas3("")
            End If
            Return _Controlador
        End Get
    End Property

    ''' <summary>
    ''' Checks for duplicate names only on new records (Ordem 0). Busca_Nome_Repetido returns the
    ''' code of the record already using the name, or 0 when there is none. The warning does not
    ''' block saving; it is shown again as a dialog after a save.
    ''' </summary>
    Private Sub Nome_LostFocus(sender As Object, e As RoutedEventArgs) Handles Nome.LostFocus
        Dim Dados_Repetidos As Long

        If Controlador.Linha.Ordem <> 0 Then
            Exit Sub    'Se o registro já existir, o nome repetido poderá ser o mesmo, então não faz a busca.
        End If

        Dados_Repetidos = Controlador.Busca_Nome_Repetido(Nome.Text)

        If Dados_Repetidos = 0 Then

            Nome.Mensagem_Atencao = ""    'Não existe nome repetido, então removemos a mensagem de atenção.

        Else
            'Existe nome repetido, informamos ao usuário e, se ele quiser, ele pode ignorar a mensagem, pois não é
            'obrigatório que o nome seja único, apenas para evitar duplicidade de cadastros.
            Nome.Mensagem_Atencao = "O nome digitado já está em uso pelo código " & Dados_Repetidos & "."

        End If
    End Sub

    ''' <summary>
    ''' Static locals in an instance method are kept per instance in VB, so this setup runs once per
    ''' screen even if Loaded fires again after re-parenting.
    ''' </summary>
    Private Sub Tela_PlanoContas_Nivel1_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Static Tela_Carregada As Boolean = False
        If Tela_Carregada Then Exit Sub
        Tela_Carregada = True

        If Fiscal.Geral.Executando_Fiscal Then Botoes_Controle_Tela.Mostra_Acoplar_Desacoplar = False

        ' A code above 0 sends focus to Nome; an empty field gives Val = 0, which sends focus to
        ' Codigo.
        Setar_Foco(Val(Codigo.Text))
        ' Notifies bindings that read Cadastro_Externo, since that property has no setter that
        ' raises the notification.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Cadastro_Externo"))

        _DChecker.Start()
    End Sub

    ''' <summary>
    ''' Over the internet, an empty filter is refused so that the whole table is not fetched.
    ''' </summary>
    Private Sub Filtro_Clicou_Lupa() Handles Filtro.Clicou_Lupa
        If Trim(Filtro.Text) = "" And Sistema.Instancia.Rodando_Via_Internet Then
            Filtro.Mensagem_Erro = "Campo de filtro deve ser preenchido quando o sistema está sendo utilizado via internet."
            Filtro.Focus()
            Exit Sub
        End If

        Pesquisar_Planos(Filtro.Text)
    End Sub

    ''' <summary>
    ''' Every key starts out marked as handled; only the Case Else branch releases unmapped keys.
    ''' Any key pressed with Ctrl stays handled, not just P.
    ''' </summary>
    Private Sub Tela_Plano_Contas_Nivel1_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        e.Handled = True

        If Teclado.IsKeyDown(Keyboard.PrimaryDevice, Teclado.Teclas_Sistema.Ctrl) Then
            Select Case e.Key
                Case Key.P
                    ' Ctrl+P proposes the next code only when the code field is editable and still
                    ' empty.
                    If Codigo.IsEnabled AndAlso String.IsNullOrWhiteSpace(Codigo.Text) Then Codigo_Clicou_Proximo_Codigo(sender, e)

            End Select
        Else
            Select Case e.Key
                Case Key.F1
                    Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
                Case Key.F2
                    If B_Gravar.IsEnabled Then
                        ' Focusing the button first makes the field being edited lose focus, so
                        ' its LostFocus handlers run, including the B_Gravar branch of
                        ' Codigo_LostFocus, before Gravar starts.
                        B_Gravar.Focus()
                        B_Gravar.Gravar(False)
                    End If
                Case Key.F3
                    ' F3 toggles focus: from the filter back to the form, or otherwise opens the
                    ' list and moves to the filter.
                    If Filtro.IsFocused Then
                        If Codigo.IsEnabled Then
                            Codigo.Focus()
                        ElseIf Nome.IsEnabled Then
                            Nome.Focus()
                        End If
                    Else
                        If Not Expander_Cadastrados.IsExpanded Then Expander_Cadastrados.IsExpanded = True
                        If Filtro.IsEnabled Then Filtro.Focus()
                    End If
                Case Key.F5
                    If B_Novo.IsEnabled Then B_Novo_Click()
                Case Key.Escape
                    B_Voltar_Click()
                Case Else
                    e.Handled = False

            End Select
        End If
    End Sub

    Private Sub Codigo_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Codigo.PreviewTextInput
        ' Verifica_Tecla_Integer returns "" for a character it rejects, so only the accepted
        ' characters reach the code field.
        If Funcoes.Verifica_Tecla_Integer(CChar(e.Text), False) = "" Then e.Handled = True
    End Sub

    ''' <summary>
    ''' Calls Codigo_LostFocus right away so the proposed code goes through the same lookup as a
    ''' code typed by hand.
    ''' </summary>
    Private Sub Codigo_Clicou_Proximo_Codigo(sender As Object, e As RoutedEventArgs) Handles Codigo.Clicou_Proximo_Codigo
        Proximo_Codigo()
        Codigo_LostFocus(sender, e)
    End Sub

    ''' <summary>
    ''' A hosted screen asks its host to close it; a standalone screen closes through
    ''' Botoes_Controle_Tela, which runs the unsaved-changes check in Antes_Fechar.
    ''' </summary>
    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        If Cadastro_Externo Then
            RaiseEvent Fechou_Tela()
        Else
            If Botoes_Controle_Tela.IsEnabled Then Botoes_Controle_Tela.Fechar()
        End If
    End Sub

    ''' <summary>
    ''' Runs only for an editable, numeric code of at least 1. For example, "0", "abc" or a locked
    ''' field returns at once. When the code exists, the record is loaded and the code field is
    ''' locked.
    ''' </summary>
    Private Sub Codigo_LostFocus(sender As Object, e As RoutedEventArgs) Handles Codigo.LostFocus
        If Not Codigo.IsEnabled Or Not IsNumeric(Codigo.Text) Or Val(Codigo.Text) < 1 Then Exit Sub
        Dim Codigo_Selecionado As String

        ' The focused button shows which click caused this focus loss, so the lookup can be
        ' skipped or adjusted.
        If TypeOf Keyboard.FocusedElement Is Button Then

            Dim Nome_Botao As String = DirectCast(Keyboard.FocusedElement, Button).Name

            Select Case Nome_Botao
                Case B_Novo.Name
                    'O botão "Novo" está sendo clicado.
                    'Abandonamos o procedimento para impedir a dupla consulta desnecessária no clique do botão.

                    Exit Sub

                Case B_Gravar.Name
                    'O botão "Gravar" está sendo clicado. 

                    _Carregando = True

                    ' When Busca_Codigo_Repitido returns False, the flag is cleared and the lookup
                    ' skipped, so the save goes ahead normally; when it returns True, the flag
                    ' stays set and the existing record is loaded below.
                    If Not Controlador.Busca_Codigo_Repitido(CLng(Val(Codigo.Text))) Then
                        _Carregando = False

                        'Abandonamos o procedimento para impedir a dupla consulta desnecessária no clique do botão.

                        Exit Sub

                    End If

            End Select
        End If

        If Not IsNumeric(Codigo.Text) Then Exit Sub
        If Val(Codigo.Text) < 0 Then Exit Sub

        ' Atribuir a variável o código que se encontra no campo, para verificar depois se existe ou não, para verificações.
        Codigo_Selecionado = Codigo.Text

        ' Atualiza a propriedade ligada ao campo de código.
        Codigo.GetBindingExpression(TextBox.TextProperty).UpdateSource()

        ' Verifica se o código já existe.
        If Controlador.Acha1(Codigo_Selecionado, False) Then
            Codigo.IsEnabled = False

            _DChecker.Start()

            Animar_Fixo(Controlador.Linha.Fixo)
            Animar_Inativo(Controlador.Linha.Inativo)

            ' Fixo records are shown read-only by disabling the whole data grid.
            Grid_Dados.IsEnabled = If(Controlador.Linha.Fixo, False, True)
            ' Setar_Foco compares this string with 0 numerically, so "12" moves focus to Nome, or
            ' to B_Novo when Nome is disabled.
            Setar_Foco(Codigo_Selecionado)

        End If

    End Sub

    ''' <summary>
    ''' Any resize collapses the list, which also fades out and disables the filter through the
    ''' Collapsed handler.
    ''' </summary>
    Private Sub Tela_Cadastro_Basicos_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged
        Expander_Cadastrados.IsExpanded = False
    End Sub

    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' The save button is enabled exactly while the DirtyChecker reports unsaved edits.
        B_Gravar.IsEnabled = e.Dirty
    End Sub

    ''' <summary>
    ''' Checks permission, saves through Controlador.Gravar_Linha, resets the form state and writes
    ''' the logs. Setting e.Ocorreu_Erro tells B_Gravar the save failed. Known validation exceptions
    ''' are routed to the matching field.
    ''' </summary>
    Private Sub B_Gravar_Valida_Gravacao(ByVal sender As Object, ByVal e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao

        ' Stays on B_Novo unless a required-field error names a specific control.
        Dim Controle_Foco As Control = B_Novo
        Dim Novo_Cadastro As Boolean
        Dim Acao_Cadastro As String
        Dim Log_Descricao As String

        Try

            ' Captured before Gravar_Linha, so the permission check and the log texts use the
            ' record's state before the save.
            Novo_Cadastro = (Controlador.Linha.Ordem = 0)

            If Not Consultar_Seguranca(Usuario_Atual.Instancia.Ordem, "Plano_Contas3", If(Novo_Cadastro, Tipo_Funcao.Cadastrar, Tipo_Funcao.Alterar), B_Gravar, "", True) Then
                e.Ocorreu_Erro = True
                Exit Sub
            End If

            ' A code lookup in Codigo_LostFocus matched an existing record while this save was in
            ' progress; the save is cancelled so that record stays loaded unchanged.
            If _Carregando Then

                _Carregando = False
                e.Ocorreu_Erro = True
                Exit Sub

            End If

            Controlador.Gravar_Linha()

            ' A duplicate-name warning does not stop the save; it is only shown once the record
            ' has been written.
            If Nome.Mensagem_Atencao <> String.Empty Then Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Nome.Mensagem_Atencao, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media_195, Nothing, Nome, Nothing, "", TextAlignment.Center, False, True, False)
            Codigo.IsEnabled = False
            B_Novo.Focus()
            ' Restarting after the save makes the saved values the clean baseline.
            _DChecker.Start()

            Funcoes.Limpa_Mensagens_Erro(Me)

            ' Grava_Log runs only when the current branch enables logging, while the Log.Escrever
            ' call below runs on every successful save.
            If Filial_Atual.Instancia.Gravar_Log Then
                Acao_Cadastro = IIf(Novo_Cadastro, "Gravou um novo registro", "Alterou um registro")
                Grava_Log(Acao_Cadastro & " - Código " & Controlador.Linha.Codigo, Funcoes_Util_Dados.Tipo_Log.Gravacao_Registro)
            End If

            If Novo_Cadastro Then

                Log_Descricao = "Gravou o registro " & Controlador.Linha.Codigo
                S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.E_Cadastros_Basicos, S9_Classe_Dados.Util.Log.[Enum].Telas.Plano_Contas3, S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.Gravacao, Log_Descricao)

            Else

                Log_Descricao = "Alterou o registro " & Controlador.Linha.Codigo
                S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.E_Cadastros_Basicos, S9_Classe_Dados.Util.Log.[Enum].Telas.Plano_Contas3, S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.Gravacao, Log_Descricao)

            End If

            If _Cadastro_Externo Then
                RaiseEvent Gravou_Plano3(Controlador.Linha)
            End If

        Catch ex As Campo_Obrigatorio_Branco
            e.Ocorreu_Erro = True

            Select Case ex.Nome_Campo
                Case "Plano de Contas Nível 2"
                    Controle_Foco = Plano2
                    Plano2.Mensagem_Erro = ex.Message
                Case "Plano de Contas Nível 1"
                    Controle_Foco = Plano1
                    Plano1.Mensagem_Erro = ex.Message
                Case "Código"
                    Controle_Foco = Codigo
                    Codigo.Mensagem_Erro = ex.Message
                Case "Nome"
                    Controle_Foco = Nome
                    Nome.Mensagem_Erro = ex.Message
            End Select
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media_195, Nothing, Controle_Foco, Nothing, "", TextAlignment.Center, False, True, False)

        Catch ex As Chave_Duplicada
            e.Ocorreu_Erro = True

            Codigo.Mensagem_Erro = ex.Frase_Geral_Codigo

            Dim DC = New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Frase_Geral_Codigo,
                                 Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media_195, Nothing, Codigo, False, "", True, False)

        Catch ex As Exception
            e.Ocorreu_Erro = True

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media_195, Nothing, Controle_Foco, Nothing, "", TextAlignment.Center, False, True, False)
        End Try

    End Sub

    ''' <summary>
    ''' If the user refuses to discard unsaved changes, the close is cancelled. When the screen is
    ''' hosted externally, the close is also cancelled, and Fechou_Tela hands the closing to the
    ''' host.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_Antes_Fechar(sender As Object, e As ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar
        e.Cancelar = Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False)

        If Not e.Cancelar AndAlso _Cadastro_Externo Then
            e.Cancelar = True
            RaiseEvent Fechou_Tela()
        End If
    End Sub

    ''' <summary>
    ''' Pausing the checker while Nova_Linha clears the record keeps that reset from counting as an
    ''' edit; Start then takes the empty form as the baseline. _Controlador is already set here
    ''' because the constructor read Controlador.
    ''' </summary>
    Private Sub B_Novo_Click() Handles B_Novo.Click
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Exit Sub

        _DChecker.Pausado = True
        _Controlador.Nova_Linha()
        Funcoes.Limpa_Mensagens_Erro(Me.Grid_Dados)
        Codigo.IsEnabled = True

        Animar_Fixo(False)
        Animar_Inativo(False)

        ' Uses the Fixo flag of the freshly created row to decide whether the grid is editable.
        Grid_Dados.IsEnabled = If(Controlador.Linha.Fixo, False, True)
        Codigo.Focus()
        _DChecker.Start()
    End Sub

    ''' <summary>
    ''' For the two template columns, swaps the cell template so that the field being sorted on,
    ''' code or name, is the one highlighted.
    ''' </summary>
    Private Sub Lista_Cadastrados_Alterou_Ordenacao(sender As Object, e As Alterou_OrdenacaoEventArgs) Handles Lista_Cadastrados.Alterou_Ordenacao
        Dim Campo_Comparacao As String

        If TypeOf e.Coluna Is JaltaRioDataGridColuna_Template Then
            Dim Template As JaltaRioDataGridColuna_Template = CType(e.Coluna, JaltaRioDataGridColuna_Template)

            If e.Coluna.Header = "Plano Nivel 1" Then
                Campo_Comparacao = "Codigo_Plano_Contas1"

                ' Sorting by the code path picks the code-highlight template; any other sort path
                ' on that column picks the name-highlight template.
                If e.SortMemberPath = Campo_Comparacao Then
                    Template.CellTemplate = CType(Me.FindResource("Template_Plano_Contas_1_Destaque_Codigo"), DataTemplate)

                Else
                    Template.CellTemplate = CType(Me.FindResource("Template_Plano_Contas_1_Destaque_Nome"), DataTemplate)

                End If
            End If

            If e.Coluna.Header = "Plano Nivel 2" Then
                Campo_Comparacao = "Codigo_Plano_Contas2"

                If e.SortMemberPath = Campo_Comparacao Then
                    Template.CellTemplate = CType(Me.FindResource("Template_Plano_Contas_2_Destaque_Codigo"), DataTemplate)

                Else
                    Template.CellTemplate = CType(Me.FindResource("Template_Plano_Contas_2_Destaque_Nome"), DataTemplate)

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' MouseUp also handles clicks on the row that is already selected, which raise no
    ''' SelectionChanged and would otherwise not reload it.
    ''' </summary>
    Private Sub Lista_Cadastrados_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles Lista_Cadastrados.MouseUp
        If Lista_Cadastrados.SelectedIndex < 0 Then Exit Sub

        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then
            ' Clearing the selection raises SelectionChanged again, which stops at the
            ' index-below-zero guard.
            Lista_Cadastrados.SelectedIndex = -1
            Exit Sub
        End If

        Selecionar_Item_da_Lista()
    End Sub

    ''' <summary>
    ''' Reloads the clicked record by its Ordem, locks the code field and takes the loaded values as
    ''' the clean baseline.
    ''' </summary>
    Private Sub Selecionar_Item_da_Lista()
        Dim itm As Plano_Contas3 = CType(Lista_Cadastrados.SelectedItem, Plano_Contas3)

        If itm Is Nothing Then
            Exit Sub
        End If

        _Controlador.Acha1(itm.Ordem, True)
        Animar_Fixo(Controlador.Linha.Fixo)
        Animar_Inativo(Controlador.Linha.Inativo)

        Grid_Dados.IsEnabled = If(Controlador.Linha.Fixo, False, True)
        _DChecker.Start()
        Codigo.IsEnabled = False

        Funcoes.Limpa_Mensagens_Erro(Me.Grid_Dados)

        If Filial_Atual.Instancia.Gravar_Log Then
            Grava_Log("Buscou um registro - Código " & Controlador.Linha.Codigo, Funcoes_Util_Dados.Tipo_Log.Selecao_Registro)
        End If
    End Sub

    ''' <summary>
    ''' Both list handlers ask before discarding unsaved edits; on refusal the selection is cleared
    ''' and the current record stays.
    ''' </summary>
    Private Sub Lista_Cadastrados_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Lista_Cadastrados.SelectionChanged
        If Lista_Cadastrados.SelectedIndex < 0 Then Exit Sub

        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then
            Lista_Cadastrados.SelectedIndex = -1
            e.Handled = True
            Exit Sub
        End If

        Selecionar_Item_da_Lista()
    End Sub

    ''' <summary>
    ''' Fading out, disabling and clearing the tooltip keep the hidden filter from taking focus or
    ''' input; focus then goes back to the form.
    ''' </summary>
    Private Sub Expander_Cadastrados_Collapsed(sender As Object, e As RoutedEventArgs) Handles Expander_Cadastrados.Collapsed
        Opacidade.Animar_Opacidade(Me.Filtro, 1, 0, 300, 0, Nothing, True)
        Filtro.IsEnabled = False
        Filtro.ToolTip = Nothing
        Setar_Foco()
    End Sub

    ''' <summary>
    ''' Offline, opening the list searches at once with the current filter; over the internet, the
    ''' user has to type a filter and click the magnifier.
    ''' </summary>
    Private Sub Expander_Cadastrados_Expanded(sender As Object, e As RoutedEventArgs) Handles Expander_Cadastrados.Expanded
        Filtro.IsEnabled = True

        If Sistema.Instancia.Rodando_Via_Internet Then
            Filtro.ToolTip = "Sistema sendo utilizado via internet, busca limitada."
            Filtro.Focus()
        End If

        Opacidade.Animar_Opacidade(Me.Filtro, 0, 1, 300, 0, Nothing, True)

        If Not Sistema.Instancia.Rodando_Via_Internet Then Pesquisar_Planos(Filtro.Text)
    End Sub

    ''' <summary>
    ''' Marking the event handled, then hiding the indicator and reporting any error through
    ''' Dispatcher.BeginInvoke, keeps the UI work on the UI thread whichever thread raised the
    ''' event.
    ''' </summary>
    Private Sub _Controlador_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles _Controlador.Pesquisa_Concluida
        e.Handled = True

        Me.Dispatcher.BeginInvoke(
                Sub()
                    Modulo_Animacoes.Ocultar_Tela(_Espera_Pesquisa, 300, 0, True)
                    If e.Exception IsNot Nothing Then Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media_195, Nothing, Filtro, Nothing, "", TextAlignment.Center, False, True, False)
                End Sub)
    End Sub


    ''' <summary>
    ''' Opens a lookup of level-2 plans, seeded with the text in Plano2. The three field names line
    ''' up, by position, with the three column captions that follow.
    ''' </summary>
    Private Sub Plano2_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Plano2.Clicou_Lupa
        Dim Detalhes As Detalhes_Sub_Tabela(Of View_Plano_Contas2, Plano_Contas3) = Controlador.Detalhe_Plano_Contas2

        Detalhes.Selecionar(Me.Tela_Raiz, Me.Tela_Em_Si, "Planos de Contas Nível 2 - Busca", Me.Plano2, Nothing, Me.Plano2.Text, Nothing, Nothing,
                            New String() {"Nome", "Codigo", "Nome_Plano_Contas1"},
                            "",
                            New String() {"Nome", "Código", "Plano Contas 1"},
                            Nothing, Nothing, Nothing, False, False, Estilo_Borda_Fundo_Modulos.Nenhum, Nothing, 0, True, True, True, "")

    End Sub

    ''' <summary>
    ''' After the permission check, a saved record marked Fixo cannot be deleted; otherwise the
    ''' deletion waits for the confirmation dialog, which defaults to "Não".
    ''' </summary>
    Private Sub B_Apagar_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar.Click
        If Not Consultar_Seguranca(Usuario_Atual.Instancia.Ordem, "Plano_Contas3", Tipo_Funcao.Apagar, B_Apagar, "", True) Then
            Exit Sub
        End If

        If Controlador.Linha.Ordem > 0 AndAlso Controlador.Linha.Fixo Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Esse plano não pode ser apagado.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media_195, Nothing, B_Apagar, Nothing, "", TextAlignment.Center, False, True, False)
        Else
            Dim DC = New Dialogo(Tela_Raiz, Tela_Em_Si, "Apagar", "Deseja apagar esse registro?",
                                 {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Media_195, Nothing, Nothing, False, "", True, False)
            AddHandler DC.Dialogo_Concluido, AddressOf DC_Dialogo_Concluido
        End If
    End Sub

    ''' <summary>
    ''' Any answer other than "Não" deletes the record.
    ''' </summary>
    Private Sub DC_Dialogo_Concluido(d As Dialogo, args As Dialogo_Concluido_EventArgs)
        If d.Botao_Selecionado = "Não" Then
            B_Apagar.Focus()
        Else
            Try
                ' Despite its name, this variable holds Linha.Codigo, so the Grava_Log text shows
                ' the record's code.
                Dim Ordem As Integer = Controlador.Linha.Codigo
                Dim DescricaoOrdem As String
                ' Built before Apagar_Linha, so the audit text has the deleted record's values.
                DescricaoOrdem = "Ordem:" & Controlador.Linha.Ordem & " Código:" & Controlador.Linha.Codigo & " Nome:" & Controlador.Linha.Nome
                _Controlador.Apagar_Linha()

                'Ação para Auditoria Ordem + Log
                Grava_Log("Apagou registro: " & Ordem, Funcoes_Util_Dados.Tipo_Log.Exclusao_Registro)
                S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.E_Cadastros_Basicos, S9_Classe_Dados.Util.Log.[Enum].Telas.Plano_Contas3, S9_Classe_Dados.Util.Log.[Enum].Acao_BASICO.Exclusao,
                                                      DescricaoOrdem)


                ' Resetting the baseline first means B_Novo_Click finds no pending changes and
                ' does not ask before clearing the form.
                _DChecker.Start()
                B_Novo_Click()
            Catch ex As Falha_Insercao
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media_195, Nothing, Codigo, Nothing, "", TextAlignment.Center, False, True, False)

            Catch ex As Falha_Exclusao
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Mensagem_Geral, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media_195, Nothing, B_Apagar, Nothing, "", TextAlignment.Center, False, True, False)

            Catch ex As Exception
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media_195, Nothing, B_Apagar, Nothing, "", TextAlignment.Center, False, True, False)

            End Try
        End If
    End Sub

    Private Sub B_Ajuda_Nao_Mostrar_Rel_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Nao_Mostrar_Rel.MouseUp
        ' The Static reference keeps one popup per screen; a new one is created only when none
        ' exists yet or the previous one is closed.
        Static Ajuda_Nao_Mostrar_Rel As Ajuda_Nao_Mostrar_Rel_Plano_Contas

        If Ajuda_Nao_Mostrar_Rel Is Nothing OrElse Ajuda_Nao_Mostrar_Rel.Situacao = JaltaRioPopup_Situacao.Fechado Then
            Ajuda_Nao_Mostrar_Rel = New Ajuda_Nao_Mostrar_Rel_Plano_Contas

            Ajuda_Nao_Mostrar_Rel.Mostrar(Me, B_Ajuda_Nao_Mostrar_Rel, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Shows a fresh busy indicator over the screen and starts the controller's search; the
    ''' indicator is hidden when Pesquisa_Concluida fires.
    ''' </summary>
    Private Sub Pesquisar_Planos(ByVal Texto As String)
        _Espera_Pesquisa = New Espera_Circular

        Modulo_Animacoes.Exibir_Tela(_Espera_Pesquisa, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

        Controlador.Pesquisar(Texto)
    End Sub

    ''' <summary>
    ''' Procura_Codigo is an Object compared numerically with 0. A positive code means a record is
    ''' loaded, so focus goes to Nome or B_Novo; otherwise it goes to the first enabled control
    ''' among Codigo, Nome and B_Novo.
    ''' </summary>
    Public Sub Setar_Foco(Optional Procura_Codigo As Object = 0, Optional Ignorar_Foco As Boolean = False)
        If Ignorar_Foco Then Exit Sub

        Select Case Procura_Codigo
            Case Is > 0
                If Nome.IsEnabled Then
                    Nome.Focus()
                Else
                    B_Novo.Focus()
                End If

            Case Else
                If Codigo.IsEnabled Then
                    Codigo.Focus()
                ElseIf Nome.IsEnabled Then
                    Nome.Focus()
                Else
                    B_Novo.Focus()
                End If
        End Select

    End Sub


    ''' <summary>
    ''' Does nothing if a code has already been typed; otherwise the controller fills in the next
    ''' code and the cursor moves on to Nome.
    ''' </summary>
    Public Sub Proximo_Codigo()
        Dim Codigo_Recebido As String = Codigo.Text

        If Not (Codigo_Recebido = "") Then
            Exit Sub
        End If

        Controlador.Proximo_Codigo(9999, "Codigo", False, 0, "Ordem_Filial", "", False)

        Nome.Focus()
    End Sub

    ''' <summary>
    ''' Plays the "Desce_Fixo" storyboard for a Fixo record and "Sobe_Fixo" otherwise; if the
    ''' resource is missing, nothing happens.
    ''' </summary>
    Private Sub Animar_Fixo(Desce_Fixo As Boolean)
        Dim Botao_Desce As Storyboard = Nothing

        If Desce_Fixo Then
            Botao_Desce = DirectCast(TryFindResource("Desce_Fixo"), Storyboard)

        Else
            Botao_Desce = DirectCast(TryFindResource("Sobe_Fixo"), Storyboard)

        End If
        If Botao_Desce Is Nothing Then
            Exit Sub
        End If
        Botao_Desce.Begin()

    End Sub

    ''' <summary>
    ''' Same pattern as Animar_Fixo, driven by the Inativo flag.
    ''' </summary>
    Private Sub Animar_Inativo(Desce_Inativo As Boolean)
        Dim Botao_Desce As Storyboard = Nothing

        If Desce_Inativo Then
            Botao_Desce = DirectCast(TryFindResource("Desce_Inativo"), Storyboard)

        Else
            Botao_Desce = DirectCast(TryFindResource("Sobe_Inativo"), Storyboard)

        End If

        If Botao_Desce Is Nothing Then
            Exit Sub
        End If
        Botao_Desce.Begin()
    End Sub

    ''' <summary>
    ''' Writes a light-level entry for this screen and the current branch, tagged with the name of
    ''' the record loaded at call time.
    ''' </summary>
    Public Sub Grava_Log(Descricao As String, Tipo As Funcoes_Util_Dados.Tipo_Log)
        Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.Cadastros_Basicos, Tela_Enum, Tipo, Funcoes_Util_Dados.Nivel_Log.Leve, Descricao,
                                      0, 0, Controlador.Linha.Nome, Filial_Atual.Instancia.Ordem, 0, False)
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Both checkbox handlers read the bound Linha.Inativo rather than the checkbox itself, so the
    ''' animation follows the value held by the controller.
    ''' </summary>
    Private Sub Inativo_After_Checked() Handles Inativo.After_Checked
        Animar_Inativo(Controlador.Linha.Inativo)
    End Sub

    Private Sub Inativo_After_UnChecked() Handles Inativo.After_UnChecked
        Animar_Inativo(Controlador.Linha.Inativo)
    End Sub
End Class
