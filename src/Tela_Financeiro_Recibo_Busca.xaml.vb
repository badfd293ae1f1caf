' Provides the search panel for reprinting receipts, nested inside a parent reprint screen that it
' finds by walking up the visual tree. Filter edits and searches go to the parent's controller.
' The search button fades in a circular wait overlay and then calls Pesquisar. Handlers attached
' on Loaded hide the overlay when the controller reports completion or cancellation, and a
' cancellation also shows a "no records" dialog. Lookup buttons open search screens for employees
' and customers or suppliers, whose Terminou_Pesquisa handlers copy the chosen record's values
' into the controller's filter details.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Utilitarios_Dados

Partial Public Class Tela_Financeiro_Recibo_Busca

    ''' <summary>
    ''' These are WithEvents fields, so the Handles clauses below stay bound even though each lookup
    ''' click assigns a new search screen to the field.
    ''' </summary>
    Private WithEvents _Pesquisa_Fornecedor_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)
    Private WithEvents _Pesquisa_Funcionarios As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)

    ''' <summary>
    ''' The same overlay instance is shown by the search button and hidden by both controller
    ''' handlers and the error path.
    ''' </summary>
    Private _Espera_Circular_Pesquisa As New Espera_Circular

    Public ReadOnly Property Tela_Pai As Tela_Financeiro_Recibo_Reimpressao
        Get
            ' The Static local resolves the parent on the first read and returns that cached value
            ' afterwards, so the first read must happen after this control is inside the parent's
            ' tree.
            Static Valido As Tela_Financeiro_Recibo_Reimpressao = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Financeiro_Recibo_Reimpressao)(Me)
            Return Valido
        End Get
    End Property

#Region "Inicicialização e Finalização: Mod de Tela"

    Private Sub Tela_Recibo_Busca_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' The Static flag makes the controller handlers attach only on the first Loaded. Without
        ' it, each later Loaded would add another pair and produce duplicate dialogs.
        Static Controlador_Visual_Anexado As Boolean = False

        If Controlador_Visual_Anexado Then Exit Sub
        Controlador_Visual_Anexado = True

        ' The dialog opens from the fade-out callback, after the overlay is gone, and its last
        ' argument points back at the search button.
        AddHandler Tela_Pai.Controlador.Pesquisa_Cancelada,
            Sub()
                ' Oculta a barra de espera
                Modulo_Animacoes.Ocultar_Tela(_Espera_Circular_Pesquisa,,,,
                                              CType(Sub() Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Em_Si_Recibos_Busca, "Atenção", "Nenhum registro encontrado.", , , , , , , B_Buscar_Recibos),
                                                    Animacoes.Opacidade_CallBack))
            End Sub

        AddHandler Tela_Pai.Controlador.Pesquisa_Concluida,
            Sub(s As Object, ev As Pesquisa_ConcluidaEventArgs)

                ev.Handled = True

                ' Oculta a barra de espera
                Modulo_Animacoes.Ocultar_Tela(_Espera_Circular_Pesquisa)

            End Sub
        'Seta o foco na Filial
        Me.Filial_Busca.Focus()


    End Sub

#End Region

#Region "Controle do Form"

    ''' <summary>
    ''' Handled is set first and reset only in Case Else, so only these three keys stop routing.
    ''' Each key fires only when its button is enabled, just as a mouse click would.
    ''' </summary>
    Private Sub Tela_Recibos_Reimpressao_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        ' Auto Trava o Evento
        e.Handled = True

        Select Case e.Key
            Case Key.F5 : If Me.B_Limpar_Recibos.IsEnabled Then Me.B_Limpar_Recibos_Click()
            Case Key.F11 : If Me.B_Buscar_Recibos.IsEnabled Then Me.B_Buscar_Recibos_Click()
            Case Key.Escape : If Me.B_Voltar_Recibos.IsEnabled Then Me.B_Voltar_Recibos_Click()
            Case Else : e.Handled = False
        End Select

    End Sub

#End Region

#Region "Botões"

    Private Sub B_Voltar_Recibos_Click() Handles B_Voltar_Recibos.Click

        ' Fades this panel out, then moves focus back to the parent's search button once the
        ' animation ends.
        Modulo_Animacoes.Ocultar_Tela(Me,,,, CType(Sub() Tela_Pai.B_Buscar.Focus(), Animacoes.Opacidade_CallBack))
    End Sub
    Private Sub B_Buscar_Recibos_Click() Handles B_Buscar_Recibos.Click

        ' The search starts in the show-animation callback, so the overlay is fully visible before
        ' Pesquisar runs. An exception thrown by Pesquisar hides the overlay here and shows its
        ' message.
        Modulo_Animacoes.Exibir_Tela(_Espera_Circular_Pesquisa, Me.Tela_Raiz_Recibos_Busca, Me.Tela_Em_Si_Recibos_Busca, False, 80, 0, ,
                                           CType(Sub()
                                                     Try
                                                         Call Tela_Pai.Controlador.Pesquisar()
                                                     Catch ex As Exception
                                                         Modulo_Animacoes.Ocultar_Tela(_Espera_Circular_Pesquisa, 80)
                                                         Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Em_Si_Recibos_Busca, "Atenção", ex.Message, , , , , , , B_Buscar_Recibos)
                                                     End Try
                                                 End Sub, Animacoes.Opacidade_CallBack))


    End Sub
#End Region
#Region "Clique Lupas"

    Private Sub Filial_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Filial_Busca.Clicou_Lupa

        ' The branch lookup is delegated to the filter's branch detail. It seeds the lookup with
        ' the current text and writes the returned Nome and Código back into Filial_Busca.
        Tela_Pai.Controlador.Filtro.Detalhe_Filial.Selecionar(Tela_Pai.Tela_Raiz, Tela_Em_Si_Recibos_Busca, "Filiais - Busca", Filial_Busca, ,
                                                              Filial_Busca.Text, , , , String.Empty, Campos_Retorno:={"Nome", "Código"}, Controle_Retorno:=Filial_Busca)
    End Sub
    Private Sub Funcionario_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Funcionario_Busca.Clicou_Lupa

        ' A new employee search screen is built on every click, with the simple, medium and full
        ' templates, sorted by Nome.
        _Pesquisa_Funcionarios = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários - Busca",
          {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"},
           "Estilo_Expander_Busca_Financeiro", "Estilo_Borda_Externa_Financeiro", "Nome", New Tela_Funcionarios_Busca_Filtro(), Versao_Shop:=Ambiente.Versao_Shop.Matriz, Controlador:=New Classe_Funcionarios(False, False))

        AddHandler _Pesquisa_Funcionarios.Alterou_Template,
            Sub(send As Object, Nome_Template As String)
                ' Photos are loaded only while the full template is active. Switching back to
                ' simple or medium turns them off again.
                _Pesquisa_Funcionarios.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_Funcionarios"
            End Sub

        With _Pesquisa_Funcionarios.Controlador.Controlador_Filtro
            ' Limits the lookup to 3 records per page.
            .Registros_Pagina = 3
        End With

        ' On a selection focus goes to Origem_Recibo, and on a cancel it goes back to
        ' Funcionario_Busca.
        _Pesquisa_Funcionarios.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Origem_Recibo, Funcionario_Busca.Text, Retorno_Foco_Cancelamento:=Funcionario_Busca)

    End Sub
    Private Sub Cliente_Fornecedor_Codigo_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Cliente_Busca.Clicou_Lupa

        ' Passing False makes this a customer lookup: the title becomes "Clientes - Busca",
        ' Tipo_Cliente is True and Tipo_Fornecedor is False.
        Me.Prepara_Fornecedor_Cliente(Cliente_Busca, Cliente_Busca.Text, Cliente_Busca, False)

    End Sub

#End Region

#Region "Controlador: Selecionou"
    Private Sub _Pesquisa_Funcionarios_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Funcionarios.Terminou_Pesquisa

        ' A cancel or an empty selection leaves the employee filter untouched.
        If Cancelado Then Exit Sub
        If Entidade_Selecionada Is Nothing Then Exit Sub

        ' The three values are written between setting Desabilita_Buscas to True and back to
        ' False. The flag must be reset afterwards or it stays True on the detail.
        Tela_Pai.Controlador.Filtro.Detalhe_Funcionario.Desabilita_Buscas = True

        Tela_Pai.Controlador.Filtro.Detalhe_Funcionario.Valor_Salvar = Entidade_Selecionada.Ordem
        Tela_Pai.Controlador.Filtro.Detalhe_Funcionario.Valor_Chave = Entidade_Selecionada.Codigo
        Tela_Pai.Controlador.Filtro.Detalhe_Funcionario.Valor_Detalhe = Entidade_Selecionada.Apelido

        Tela_Pai.Controlador.Filtro.Detalhe_Funcionario.Desabilita_Buscas = False
    End Sub

    ''' <summary>
    ''' Focus moves to the branch field first, then every filter value is cleared through the
    ''' controller.
    ''' </summary>
    Private Sub B_Limpar_Recibos_Click() Handles B_Limpar_Recibos.Click

        Call Me.Filial_Busca.Focus()
        Tela_Pai.Controlador.Filtro.Limpar()

    End Sub

    ''' <summary>
    ''' Casts the selection to Cli_For to read Codigo, Ordem and Nome, inside the same
    ''' Desabilita_Buscas bracket used for employees.
    ''' </summary>
    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Fornecedor_Cliente.Terminou_Pesquisa

        If Cancelado Then Exit Sub

        Tela_Pai.Controlador.Filtro.Detalhe_Cli_For.Desabilita_Buscas = True

        Tela_Pai.Controlador.Filtro.Detalhe_Cli_For.Valor_Chave = DirectCast(Entidade_Selecionada, Cli_For).Codigo
        Tela_Pai.Controlador.Filtro.Detalhe_Cli_For.Valor_Salvar = DirectCast(Entidade_Selecionada, Cli_For).Ordem
        Tela_Pai.Controlador.Filtro.Detalhe_Cli_For.Valor_Detalhe = DirectCast(Entidade_Selecionada, Cli_For).Nome

        Tela_Pai.Controlador.Filtro.Detalhe_Cli_For.Desabilita_Buscas = False

    End Sub
#End Region

#Region "Validações"

    Private Sub Numero_Recibo_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Numero_Recibo.PreviewTextInput
        ' An empty result from Verifica_Tecla_Integer marks the character as non-digit, so it is
        ' discarded before reaching the box. For example, typing "7" is kept and typing "a" is
        ' dropped.
        If Funcoes.Verifica_Tecla_Integer(e.Text) = "" Then e.Handled = True
    End Sub
    ''' <summary>
    ''' Controle is typed Object, so Focus and Mensagem_Erro are resolved at run time on whatever
    ''' control is passed. A checked box moves focus to the field. An unchecked or null box clears
    ''' the field's error text.
    ''' </summary>
    Public Sub Verifica_Visibilidade_Seta_Foco_Ou_Limpa_Mensagens_Erro(ByRef Check As CheckBox, ByRef Controle As Object)
        If Check.IsChecked Then
            Controle.Focus()
        Else
            Controle.Mensagem_Erro = ""
        End If
    End Sub
    ''' <summary>
    ''' Each filter field is paired with the checkbox that controls whether it is used.
    ''' </summary>
    Private Sub Cliente_Busca_IsVisibleChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs) Handles Cliente_Busca.IsVisibleChanged
        Me.Verifica_Visibilidade_Seta_Foco_Ou_Limpa_Mensagens_Erro(Me.Check_Cli_For, Cliente_Busca)
    End Sub
    Private Sub Valor_Opcoes_IsVisibleChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs) Handles Valor_Opcoes.IsVisibleChanged
        Me.Verifica_Visibilidade_Seta_Foco_Ou_Limpa_Mensagens_Erro(Me.Check_Valor, Valor_Opcoes)
    End Sub
    Private Sub Data_Impressao_Inicio_IsVisibleChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs) Handles Data_Impressao_Inicio.IsVisibleChanged
        Me.Verifica_Visibilidade_Seta_Foco_Ou_Limpa_Mensagens_Erro(Me.Check_Data_Impressao, Data_Impressao_Inicio)
    End Sub
    Private Sub Numero_Recibo_IsVisibleChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs) Handles Numero_Recibo.IsVisibleChanged
        Me.Verifica_Visibilidade_Seta_Foco_Ou_Limpa_Mensagens_Erro(Me.Check_Numero, Numero_Recibo)
    End Sub
#End Region

#Region "Metodos Auxiliares"
    Private Sub Prepara_Fornecedor_Cliente(ByVal Retorno_Foco As Control, ByVal Texto_Inicial As String, ByVal Retorno_Foco_Cancelamento As Control,
                                           Optional Fornecedor As Boolean = True)
        ' For example, Fornecedor = True gives "Fornecedores - Busca" and False gives "Clientes -
        ' Busca".
        Dim Titulo As String = IIf(Fornecedor, "Fornecedores", "Clientes") & " - Busca"

        _Pesquisa_Fornecedor_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)(Titulo,
           {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
            "Estilo_Expander_Busca_Financeiro", "Estilo_Borda_Externa_Financeiro", "Nome", New CustomerSupplierSearchFilterView, Versao_Shop:=Ambiente.Versao_Shop.Matriz, Controlador:=New Classe_Cli_For(False, False))

        ' Any template change turns photo loading on, unlike the employee lookup, which follows
        ' the template name.
        AddHandler _Pesquisa_Fornecedor_Cliente.Alterou_Template, Sub() _Pesquisa_Fornecedor_Cliente.Controlador.Pesquisar_Fotos = True

        With _Pesquisa_Fornecedor_Cliente.Controlador.Controlador_Filtro
            ' Earlier filter values are cleared first. Then exactly one of the customer and
            ' supplier types is enabled, and only active records are searched.
            .Limpar_Propriedades()

            .Tipo_Cliente = Not Fornecedor
            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = Fornecedor
            .Tipo_Funcionario = False

            .Ativo = True
            .Registros_Pagina = 3

        End With

        ' The starting photo setting follows the initial layout, before any template change
        ' occurs.
        _Pesquisa_Fornecedor_Cliente.Controlador.Pesquisar_Fotos = _Pesquisa_Fornecedor_Cliente.Layout_Inicial = "Busca_Completa_CliFor"

        ' The lookup is at least as large as this panel's current rendered size.
        _Pesquisa_Fornecedor_Cliente.MinHeight = Me.ActualHeight
        _Pesquisa_Fornecedor_Cliente.MinWidth = Me.ActualWidth

        _Pesquisa_Fornecedor_Cliente.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Retorno_Foco, Texto_Inicial, Retorno_Foco_Cancelamento:=Retorno_Foco_Cancelamento)

    End Sub

#End Region

End Class
