' WPF user control for entering or editing one employee's sales goal. The parent screen in
' Tela_Pai owns the data: its controller's Controlador_Meta_Funcionario supplies the bound row,
' and its own Linha identifies the goal the row belongs to. The dirty checker enables Save only
' while something has changed, and it is restarted after Load, Save, New and a duplicate-employee
' check. The employee is picked through a search screen, whose result is written into the
' controller's Detalhe_Funcionario. Keyboard shortcuts call the same handlers as the buttons.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRio_Funcoes
Imports S9_DirtyChecker
Imports S9_Excecao.Excecoes
Imports S9_Funcoes
Imports S9_Funcoes.Seguranca
Imports S9_Classes
Imports S9_Classe_Dados

Imports S9_Utilitarios_Dados
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classe_Dados.Util.Log

Public Class UC_Meta_Vendas_Nova_Meta
    ''' <summary>
    ''' Must be set before the control loads, because Loaded and every handler dereference it with
    ''' no Nothing check.
    ''' </summary>
    Property Tela_Pai As Tela_Meta_Vendas

    Private WithEvents _DChecker As New DirtyChecker

    WithEvents _Pesquisa_Funcionario As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)

    Private Inicializacao_Completa As Boolean

    Private Sub Funcionario_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Funcionario.Clicou_Lupa
        ' The search is rebuilt on each magnifier click, with three templates ordered by "Nome"
        ' and a Tela_Funcionarios_Busca_Filtro filter.
        _Pesquisa_Funcionario = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários - Busca", New String() {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New Tela_Funcionarios_Busca_Filtro, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Tablet, New Classe_Funcionarios(False, False), Nothing, Nothing, "", Nothing)
        _Pesquisa_Funcionario.Controlador.Controlador_Filtro.Registros_Pagina = 3

        AddHandler _Pesquisa_Funcionario.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                                ' Photos are searched only while the full template
                                                                ' is shown, so the simple and medium views skip
                                                                ' loading them.
                                                                _Pesquisa_Funcionario.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_Funcionarios")
                                                            End Sub
        ' The current text of the employee field is passed along, and the selection comes back
        ' through _Pesquisa_Funcionario_Terminou_Pesquisa.
        _Pesquisa_Funcionario.Abrir_Selecao(Tela_Pai.Tela_Raiz_Meta, Tela_Pai.Tela_Em_Si_Meta, Meta_De_Venda, Funcionario.Text, Nothing, Funcionario, False, True, True, True, True)


    End Sub
    Private Sub B_Gravar_Nova_Meta_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar_Nova_Meta.Valida_Gravacao
        ' This is where focus returns after an error dialog, unless a missing required field below
        ' picks that field instead.
        Dim ControleFoco As Control = B_Voltar_Nova_Meta
        Try
            Funcoes.Limpa_Mensagens_Erro(Me)

            ' An Ordem of 0 marks a row that has never been saved, so it is checked against the
            ' Inclusao permission, and a saved row against Alteracao.
            Dim Incluir As Boolean = (Tela_Pai.Controlador.Controlador_Meta_Funcionario.Linha.Ordem = 0)

            If Not Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Meta_Vendas_Cadastro", If(Incluir, Tipo_Funcao.Inclusao, Tipo_Funcao.Alteracao), B_Gravar_Nova_Meta, "", True) Then
                e.Ocorreu_Erro = True
                Exit Sub
            End If

            Tela_Pai.Controlador.Controlador_Meta_Funcionario.Gravar_Linha()

            ' After the save, the employee's code and nickname are copied onto the row so it can
            ' show them.
            Tela_Pai.Controlador.Controlador_Meta_Funcionario.Linha.Codigo = Tela_Pai.Controlador.Controlador_Meta_Funcionario.Detalhe_Funcionario.Valor_Chave

            Tela_Pai.Controlador.Controlador_Meta_Funcionario.Linha.Apelido = Tela_Pai.Controlador.Controlador_Meta_Funcionario.Detalhe_Funcionario.Valor_Detalhe

            If Incluir Then

                Dim aaa = (From Meta_Funcionario In Tela_Pai.Controlador.Controlador_Meta_Funcionario.Contexto_Lista.Set(Of View_Meta_Funcionarios)()
                           Where Meta_Funcionario.Ordem = Tela_Pai.Controlador.Controlador_Meta_Funcionario.Linha.Ordem
                           Select Meta_Funcionario).FirstOrDefault

                ' When no list has been loaded yet, it is searched using the row's Ordem.
                If Tela_Pai.Controlador.Controlador_Meta_Funcionario.Lista Is Nothing Then
                    Tela_Pai.Controlador.Controlador_Meta_Funcionario.Pesquisar(Tela_Pai.Controlador.Controlador_Meta_Funcionario.Linha.Ordem)
                End If

            Else

                ' When editing, the list entry with the same Ordem is found and passed to
                ' Transfere_Dados along with the edited row.
                Dim aaa = (From Meta_Func As View_Meta_Funcionarios In Tela_Pai.Controlador.Controlador_Meta_Funcionario.Lista
                           Where Meta_Func.Ordem = Tela_Pai.Controlador.Controlador_Meta_Funcionario.Linha.Ordem).FirstOrDefault

                If aaa IsNot Nothing Then
                    Transfere_Dados(Of View_Meta_Funcionarios, View_Meta_Funcionarios)(Tela_Pai.Controlador.Controlador_Meta_Funcionario.Linha, aaa, Nothing, Nothing, False)

                End If

            End If

            B_Novo_Nova_Meta.Focus()

            'após salvar volta a verificar Dirty
            _DChecker.Start()

            'LOG
            Dim log_descricao As String = ""

            log_descricao = "Alterou meta de venda " & Tela_Pai.Controlador.Linha.Descricao

            Log.Escrever([Enum].Modulo.Cadastros, [Enum].Telas.MetaVendas, [Enum].Acao_INTERMEDIARIO.Salvou, log_descricao)


        Catch ex As Validacao.Campo_Obrigatorio_Branco
            e.Ocorreu_Erro = True

            ' Only these two field names move focus and get an inline message, and any other name
            ' leaves focus on the Back button.
            Select Case ex.Nome_Campo
                Case "Funcionário"
                    ControleFoco = Funcionario
                    Funcionario.Mensagem_Erro = ex.Message
                Case "Meta de Venda"
                    ControleFoco = Meta_De_Venda
                    Meta_De_Venda.Mensagem_Erro = ex.Message
            End Select

            Dim Dialogo As New Dialogo(Tela_Raiz_Nova_Meta, Tela_Em_Si_Nova_Meta, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Normal, Nothing, ControleFoco, False, "", True, False)
        Catch ex As Exception
            e.Ocorreu_Erro = True

            Dim Dialogo As New Dialogo(Tela_Raiz_Nova_Meta, Tela_Em_Si_Nova_Meta, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Normal, Nothing, ControleFoco, False, "", True, False)
        End Try
    End Sub

    Private Sub B_Novo_Nova_Meta_Click() Handles B_Novo_Nova_Meta.Click

        ' If the user declines to discard unsaved changes, the current row is kept.
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar_Nova_Meta, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then
            Exit Sub
        End If

        ' The checker is paused while the row is replaced and started again once the new row is
        ' filled in.
        _DChecker.Pausado = True

        Dim Meta_De_Vendas As Decimal


        ' A pinned goal value carries over, so if Meta was 1500 when pinned, the new row also
        ' starts with 1500.
        If Lbl_Meta_De_Vendas.Pinado Then
            Meta_De_Vendas = Tela_Pai.Controlador.Controlador_Meta_Funcionario.Linha.Meta
        End If

        ' The new row is created under the parent goal's Ordem.
        Tela_Pai.Controlador.Controlador_Meta_Funcionario.Nova_Linha(Tela_Pai.Controlador.Linha.Ordem)

        Funcoes.Limpa_Mensagens_Erro(Me)

        If Lbl_Meta_De_Vendas.Pinado Then
            Tela_Pai.Controlador.Controlador_Meta_Funcionario.Linha.Meta = Meta_De_Vendas
        End If

        _DChecker.Start()
        Funcionario.Focus()

    End Sub

    Private Sub B_Voltar_Nova_Meta_Click() Handles B_Voltar_Nova_Meta.Click

        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar_Nova_Meta, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then
            Exit Sub
        End If


        ' Closing only happens after the same discard confirmation that New uses.
        Tela_Pai.Remove_Tela_Meta_Funcionario()

    End Sub

    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged

        ' Save is enabled only while the checker reports the form as dirty.
        B_Gravar_Nova_Meta.IsEnabled = e.Dirty

    End Sub

    Private Sub UC_Meta_Vendas_Nova_Meta_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Loaded can fire again when the control is reattached, and this flag stops the handlers
        ' below from being added twice.
        If Inicializacao_Completa Then Exit Sub
        ' The fields edit the employee goal the parent's controller holds.
        DataContext = Tela_Pai.Controlador.Controlador_Meta_Funcionario

        ' If the employee field is disabled, focus starts on the goal value instead.
        If Funcionario.IsEnabled Then
            Funcionario.Focus()
        Else
            Meta_De_Venda.Focus()
        End If


        Inicializacao_Completa = True


        ' The handler is attached to the Detalhe_Funcionario object that exists at load time.
        AddHandler Tela_Pai.Controlador.Controlador_Meta_Funcionario.Detalhe_Funcionario.Valor_SalvarChanged, AddressOf Detalhe_Funcionario_Valor_Salvar_Changed

        'Se alterar o funcionário
        AddHandler Tela_Pai.Controlador.Controlador_Meta_Funcionario.PropertyChanged, Sub(Objeto As Object, ev As PropertyChangedEventArgs)
                                                                             ' Detalhe_Funcionario can be replaced by a new
                                                                             ' object, so the handler is attached again to the
                                                                             ' replacement, and the property name is compared
                                                                             ' case-insensitively.
                                                                             If ev.PropertyName.ToLower = "detalhe_funcionario" Then
                                                                                 AddHandler Tela_Pai.Controlador.Controlador_Meta_Funcionario.Detalhe_Funcionario.Valor_SalvarChanged, AddressOf Detalhe_Funcionario_Valor_Salvar_Changed
                                                                             End If
                                                                         End Sub

        ' Only the controls inside this grid are watched for changes.
        _DChecker.Container = Grid_Conteudo_Meta_Funcionario

        _DChecker.Start()
    End Sub
    Private Sub Detalhe_Funcionario_Valor_Salvar_Changed()
        Dim ordem_meta_venda As Integer = Tela_Pai.Controlador.Linha.Ordem
        ' Valor_Salvar holds the chosen employee's Ordem, as set in
        ' _Pesquisa_Funcionario_Terminou_Pesquisa.
        Dim ordem_funcionario As Integer = Tela_Pai.Controlador.Controlador_Meta_Funcionario.Detalhe_Funcionario.Valor_Salvar

        ' Acha1 looks for an existing row that pairs this employee with this goal.
        Dim Func_Repetido = Tela_Pai.Controlador.Controlador_Meta_Funcionario.Acha1(Function(Meta_Funcionario) Meta_Funcionario.Ordem_Funcionario = ordem_funcionario AndAlso Meta_Funcionario.Ordem_Meta = ordem_meta_venda, Nothing, True)

        ' When such a row is found, the checker is restarted in the same way as after a save.
        If Func_Repetido Then
            _DChecker.Start()
        End If
    End Sub


    Private Sub UC_Meta_Vendas_Nova_Meta_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
        ' Keys coming from non-UIElement sources, such as text content elements, are ignored.
        If TypeOf (e.OriginalSource) IsNot UIElement Then Exit Sub

        Dim Dialogo = Localiza_Visual_Parent(Of Dialogo)(DirectCast(e.OriginalSource, UIElement), Nothing)

        ' Keys typed inside a dialog are left to the dialog.
        If Dialogo IsNot Nothing Then Exit Sub

        Dim Usuarios = Localiza_Visual_Parent(Of UC_Meta_Vendas_Nova_Meta)(DirectCast(e.OriginalSource, UIElement), Nothing)

        If Usuarios IsNot Nothing Then

            ' The key is marked handled up front, and Case Else undoes this for keys other than
            ' F2, F5 and Escape.
            e.Handled = True

            Select Case e.Key
                Case Key.F2
                    If Usuarios.B_Gravar_Nova_Meta.IsEnabled Then
                        ' Focus moves to the button before saving, as it would with a mouse click.
                        Usuarios.B_Gravar_Nova_Meta.Focus()
                        Usuarios.B_Gravar_Nova_Meta.Gravar(False)

                    End If
                Case Key.F5
                    If Usuarios.B_Novo_Nova_Meta.IsEnabled Then
                        Usuarios.B_Novo_Nova_Meta_Click()
                    End If
                Case Key.Escape
                    ' Escape always runs the Back handler, which still asks before discarding
                    ' changes.
                    Usuarios.B_Voltar_Nova_Meta.Focus()
                    Usuarios.B_Voltar_Nova_Meta_Click()
                Case Else
                    e.Handled = False
            End Select
        End If
    End Sub

    Private Sub _Pesquisa_Funcionario_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Funcionario.Terminou_Pesquisa
        ' A cancelled or empty selection leaves the employee field unchanged.
        If Cancelado Then Exit Sub

        If Entidade_Selecionada Is Nothing Then Exit Sub
        ' Searches are turned off while the three values are written, then turned back on once all
        ' are set.
        Tela_Pai.Controlador.Controlador_Meta_Funcionario.Detalhe_Funcionario.Desabilita_Buscas = True

        Tela_Pai.Controlador.Controlador_Meta_Funcionario.Detalhe_Funcionario.Valor_Salvar = Entidade_Selecionada.Ordem
        Tela_Pai.Controlador.Controlador_Meta_Funcionario.Detalhe_Funcionario.Valor_Chave = Entidade_Selecionada.Codigo
        Tela_Pai.Controlador.Controlador_Meta_Funcionario.Detalhe_Funcionario.Valor_Detalhe = Entidade_Selecionada.Apelido


        Tela_Pai.Controlador.Controlador_Meta_Funcionario.Detalhe_Funcionario.Desabilita_Buscas = False

    End Sub


    Sub New(Optional Editando As Boolean = False)

        ' Esta chamada é necessária para o Designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().

    End Sub


End Class
