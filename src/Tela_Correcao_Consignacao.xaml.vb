' A WPF screen for correcting consignment records. It creates one Classe_Correcao_Consignacoes,
' binds it as the DataContext and hands every action to it: search, paging, saving, marking, and
' picking the client or supplier and the three operation codes. Search and save run asynchronously
' behind an item on the root screen's progress bar. A failure cancels that item and shows the
' exception message. Quantity edits inside the list recalculate the row's open balance. The
' controller's Entrada_Saida value sets the titles and filters of every lookup.
Imports System.Data.Entity
Imports System.Data.Entity.Validation
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Ambiente
Imports S9_Funcoes
Imports S9_Recursos
Imports S9_Classe_Dados
Imports S9_Classes.Outros.Correcao_Erros.Correcao_Consignacoes

Partial Public Class CorrecaoConsignacaoScreen
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

#Region " Propriedades "

    ''' <summary>
    ''' All screen actions go through this controller. It is set once in the constructor and also
    ''' serves as the DataContext, so the XAML bindings read the same instance.
    ''' </summary>
    Public Property Controlador As Classe_Correcao_Consignacoes


    ''' <summary>
    ''' Declared WithEvents so that Terminou_Pesquisa is handled. A new search screen is assigned on
    ''' each lookup click, and Handles follows the field to the new instance.
    ''' </summary>
    Private WithEvents _Tela_Busca_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, S9_Classes.Classe_Cli_For, Tela_Cli_For)

#End Region

#Region " Construtor "

    Public Sub New()

        ' Esta chamada é requerida para o designer.
        InitializeComponent()

        ' Must exist before DataContext is set and before any handler below runs, since each of
        ' them dereferences Controlador.
        Controlador = New S9_Classes.Outros.Correcao_Erros.Correcao_Consignacoes.Classe_Correcao_Consignacoes

        DataContext = Controlador

        Dim MSG As String = "Através desta tela será possível realizar ajustes nas Consignações que estiverem sendo mostradas de forma incorreta no sistema."
        MSG += vbNewLine & "Antes de realizar qualquer ação É ALTAMENTE RECOMENDÁVEL FAZER UM BACKUP do sistema."
        MSG += vbNewLine & "Utilize esta tela somente após recomendação do Suporte Técnico da JaltaRio."
        ' The warning is shown every time the screen is built. Busca_Codigo_Cliente is the last
        ' argument, as in every other message on this screen.
        Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Correção de Consignações", MSG, Me.Busca_Codigo_Cliente)

        ' A single handler on the list catches LostFocus from any numeric text box inside its item
        ' templates, because the routed event bubbles up to Lista_Consignacoes.
        Lista_Consignacoes.AddHandler(JaltaRioControls.JaltaRioTextBoxNumerico.LostFocusEvent, New RoutedEventHandler(AddressOf Calcular_Saldo_Consignacoes))
    End Sub

    Private Sub Calcular_Saldo_Consignacoes(sender As Object, e As RoutedEventArgs)
        ' Other descendants also raise this bubbling event, so anything that is not a numeric text
        ' box is ignored.
        If Not (TypeOf e.OriginalSource Is JaltaRioControls.JaltaRioTextBoxNumerico) Then Return
        Dim Item As Detalhe.Correcao_ConsignacaoDetalhe
        Dim Txt_Quantidade As JaltaRioControls.JaltaRioTextBoxNumerico = CType(e.OriginalSource, JaltaRioControls.JaltaRioTextBoxNumerico)
        Dim Lista As ListBox = Nothing
        ' Finds the nearest ListBox above the text box. The method returns quietly if the box sits
        ' outside any list.
        Lista = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of ListBox)(CType(e.OriginalSource, JaltaRioControls.JaltaRioTextBoxNumerico), Nothing)

        If Lista Is Nothing Then Return

        Dim Lista_Item As ListBoxItem = Nothing
        ' The search starts from the ListBox found above, not from the text box, so the item taken
        ' is the one that contains that ListBox.
        Lista_Item = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of ListBoxItem)(Lista, Nothing)

        If Lista_Item Is Nothing Then Return

        ' CType throws if the item's DataContext is not a Correcao_ConsignacaoDetalhe.
        Item = CType(Lista_Item.DataContext, Detalhe.Correcao_ConsignacaoDetalhe)

        ' The row balance is recalculated first, so that Verificar_Obrigatoriedade_Operacoes sees
        ' the updated value.
        Item.Calcular_Saldo_Consignacoes_Abertas()
        Controlador.Verificar_Obrigatoriedade_Operacoes()
    End Sub

    ''' <summary>
    ''' This is an Async Sub that callers never await, so any exception would escape unobserved if
    ''' it were not caught here. Pagina and Recomecar are passed unchanged to the controller.
    ''' </summary>
    Private Async Sub Localizar(Pagina As Integer, Recomecar As Boolean)
        Dim item As JaltaRioControls.JaltaRioProgressoItem
        item = Tela_Raiz.Barra_Progresso.Criar_Item("Buscando Consignações")
        Try
            Await Controlador.Localizar(Pagina, Recomecar)
            ' The progress item is removed normally only on success. The catch path removes it and
            ' marks it cancelled instead.
            Tela_Raiz.Barra_Progresso.Remover_Item(item)
        Catch ex As Exception
            item.Remover()
            item.Cancelado = True
            ' What stopped it is told, as the screen's other messages are.
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Correção de Consignações", ex.Message, Me.Busca_Codigo_Cliente)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as Localizar, applied to saving through Controlador.Concluir.
    ''' </summary>
    Private Async Sub Concluir()
        Dim item As JaltaRioControls.JaltaRioProgressoItem
        item = Tela_Raiz.Barra_Progresso.Criar_Item("Gravando Consignações")
        Try
            Await Controlador.Concluir()
            Tela_Raiz.Barra_Progresso.Remover_Item(item)
        Catch ex As Exception
            item.Remover()
            item.Cancelado = True
            ' What stopped it is told, as the screen's other messages are.
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Correção de Consignações", ex.Message, Me.Busca_Codigo_Cliente)
        End Try
    End Sub

    ''' <summary>
    ''' The Static local keeps the popup between clicks. A new one is created only when none exists
    ''' or the previous one is closed, so repeated clicks never stack duplicates.
    ''' </summary>
    Private Sub B_Ajuda_Exclui_Retirar_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Exclui_Retirar.MouseUp
        Static _ajudaExcluirRetirar As Ajuda_Excluir_Retirar
        If _ajudaExcluirRetirar Is Nothing OrElse _ajudaExcluirRetirar.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            _ajudaExcluirRetirar = New Ajuda_Excluir_Retirar
            _ajudaExcluirRetirar.Mostrar(Me, Me.B_Ajuda_Exclui_Retirar, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Same single-instance popup pattern as the excluir/retirar help.
    ''' </summary>
    Private Sub B_Ajuda_Concluir_Todas_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Concluir_Todas.MouseUp
        Static _ajudaConcluirTodas As Ajuda_Concluir_Todas
        If _ajudaConcluirTodas Is Nothing OrElse _ajudaConcluirTodas.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            _ajudaConcluirTodas = New Ajuda_Concluir_Todas
            _ajudaConcluirTodas.Mostrar(Me, Me.B_Ajuda_Concluir_Todas, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Same single-instance popup pattern, here taking MouseEventArgs.
    ''' </summary>
    Private Sub B_Ajuda_Concluir_Retirar_MouseUp(sender As Object, e As MouseEventArgs) Handles B_Ajuda_Concluir_Retirar.MouseUp
        Static _ajudaConcluirRetirar As Ajuda_Concluir_Retirar
        If _ajudaConcluirRetirar Is Nothing OrElse _ajudaConcluirRetirar.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            _ajudaConcluirRetirar = New Ajuda_Concluir_Retirar
            _ajudaConcluirRetirar.Mostrar(Me, Me.B_Ajuda_Concluir_Retirar, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Same single-instance popup pattern for the general correction help.
    ''' </summary>
    Private Sub B_Ajuda_Correcao_Consignacao_MouseUp(sender As Object, e As MouseEventArgs) Handles B_Ajuda_Correcao_Consignacao.MouseUp
        Static _ajudaCorrecaoConsignacao As Ajuda_Correcao_Consignacao
        If _ajudaCorrecaoConsignacao Is Nothing OrElse _ajudaCorrecaoConsignacao.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            _ajudaCorrecaoConsignacao = New Ajuda_Correcao_Consignacao
            _ajudaCorrecaoConsignacao.Mostrar(Me, Me.B_Ajuda_Correcao_Consignacao, Nothing)
        End If
    End Sub

#End Region

#Region " KeyDown "

    Private Sub Tela_Correcao_Consignacao_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' The key is marked handled up front, and only Case Else clears it. The listed keys
        ' therefore stop here even when their button is disabled and nothing runs.
        e.Handled = True
        Select Case e.Key
            Case Key.F2
                ' Each shortcut acts only when its button is enabled, so the keyboard follows the
                ' same state as the mouse. Focus moves to the button before the action runs.
                If Me.B_Confirmar.IsEnabled Then
                    Me.B_Confirmar.Focus()
                    ' Calls Concluir directly rather than going through B_Confirmar_Click, with
                    ' the same result.
                    Concluir()
                End If
            Case Key.F7
                If Me.B_Volta_Pagina.IsEnabled Then
                    Me.B_Volta_Pagina.Focus()
                    B_Volta_Pagina_Click()
                End If

            Case Key.F8
                If Me.B_Avanca_Pagina.IsEnabled Then
                    Me.B_Avanca_Pagina.Focus()
                    B_Avanca_Pagina_Click()
                End If

            Case Key.F11
                If Me.B_Busca_Consignacao.IsEnabled Then
                    Me.B_Busca_Consignacao.Focus()
                    ' F11 behaves like the search button: it restarts at page 1 with Recomecar
                    ' True.
                    Localizar(1, True)
                End If

            Case Key.Escape
                ' Escape closes the screen through its header.
                Me.Cabecalho.Fechar()
            Case Else
                e.Handled = False
        End Select
    End Sub

#End Region

#Region " Botão Consignação > Buscar "

    Private Sub B_Busca_Consignacao_Click() Handles B_Busca_Consignacao.Click
        ' A new search always starts at page 1 and asks the controller to restart.
        Localizar(1, True)
    End Sub

#End Region

#Region " Menu Data "

    Private Sub M_Data_SubmenuClosed(sender As Object, e As RoutedEventArgs) Handles M_Data.SubmenuClosed
        'Atualiza as Datas da tela
        Me.Periodo_Inicio.Atualiza_Data()
        ' Both period fields are refreshed when the date menu closes, so they show whatever date
        ' the menu chose.
        Me.Periodo_Fim.Atualiza_Data()
    End Sub

#End Region

#Region " Botão Consignação > Concluir "

    Private Sub B_Confirmar_Click(sender As Object, e As RoutedEventArgs) Handles B_Confirmar.Click
        Concluir()
    End Sub

#End Region

#Region " Pagincação "

    Private Sub B_Avanca_Pagina_Click() Handles B_Avanca_Pagina.Click
        ' Stops at the last page. Otherwise, for example, Pagina_Atual 3 leads to Localizar(4,
        ' False), which keeps the current search.
        If Controlador.Ultima_Pagina Then Return
        Localizar(Controlador.Pagina_Atual + 1, False)
    End Sub

    Private Sub B_Volta_Pagina_Click() Handles B_Volta_Pagina.Click
        ' Page 1 and below stay put. From Pagina_Atual 3 it loads page 2.
        If Controlador.Pagina_Atual <= 1 Then Return
        Localizar(Controlador.Pagina_Atual - 1, False)
    End Sub

#End Region

#Region " Botão Operações "

    Private Sub Busca_Codigo_Operacao_Consignacao_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Busca_Codigo_Operacao_Consignacao.Clicou_Lupa
        Dim Tp_Operacao As String
        Dim Margins As Thickness
        ' The title uses the enum name of Entrada_Saida. Margins is left at its default Thickness,
        ' with every side zero.
        Tp_Operacao = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Nome(Controlador.Entrada_Saida)

        ' The fifth argument chains the controls: consignment passes the efetivação field,
        ' efetivação passes devolução, and devolução passes B_Confirmar.
        Controlador.Opcoes.Detalhe_Operacao_Consignacao.Selecionar(Me.Tela_Raiz, Me.Tela_Em_Si, String.Format("Operações de {0} - Busca", Tp_Operacao), Me.Busca_Codigo_Operacao_Efetivacao, Nothing, Me.Busca_Codigo_Operacao_Consignacao.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Margins, Me.Busca_Codigo_Operacao_Consignacao, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")

    End Sub

    Private Sub Busca_Codigo_Operacao_Devolucao_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Busca_Codigo_Operacao_Devolucao.Clicou_Lupa
        Dim Tp_Operacao As String = ""
        ' A return runs opposite to the movement. A name of "Entrada" gives "Saida", and any other
        ' name gives "Entrada".
        If JaltaRio_Funcoes.Ex_Enumeradores.Ler_Nome(Controlador.Entrada_Saida) = "Entrada" Then
            Tp_Operacao = "Saida"
        Else
            Tp_Operacao = "Entrada"
        End If

        Dim Margins As Thickness

        Controlador.Opcoes.Detalhe_Operacao_Devolucao.Selecionar(Me.Tela_Raiz, Me.Tela_Em_Si, String.Format("Operações de {0} - Busca", Tp_Operacao), Me.B_Confirmar, Nothing, Me.Busca_Codigo_Operacao_Devolucao.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Margins, Me.Busca_Codigo_Operacao_Devolucao, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Busca_Codigo_Operacao_Efetivacao_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Busca_Codigo_Operacao_Efetivacao.Clicou_Lupa
        Dim Tp_Operacao As String
        Dim Margins As Thickness

        Tp_Operacao = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Nome(Controlador.Entrada_Saida)

        Controlador.Opcoes.Detalhe_Operacao_Efetivacao.Selecionar(Me.Tela_Raiz, Me.Tela_Em_Si, String.Format("Operações de {0} - Busca", Tp_Operacao), Me.Busca_Codigo_Operacao_Devolucao, Nothing, Me.Busca_Codigo_Operacao_Efetivacao.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Margins, Me.Busca_Codigo_Operacao_Efetivacao, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
    End Sub

#End Region

#Region " Botão Cliente "

    Private Sub Cliente_Clicou_Lupa(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Busca_Codigo_Cliente.Clicou_Lupa
        Dim Tp_Operacao As String
        ' Entrada searches clients. Any other type searches suppliers.
        Tp_Operacao = If(Controlador.Entrada_Saida = Enumerador.Tipos_Operacao.Entrada, "Clientes", "Fornecedores")
        ' A fresh search screen is built on every click and replaces the previous one in the
        ' WithEvents field. It offers three layouts, simple, medium and complete.
        Me._Tela_Busca_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, S9_Classes.Classe_Cli_For, Tela_Cli_For)(Tp_Operacao & " - Busca",
                                                                                                                       New String() {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
                                                                                                                       "Estilo_Expander_Busca_Movimento",
                                                                                                                       "Estilo_Borda_Externa_Movimento",
                                                                                                                       "Nome",
                                                                                                                       New CustomerSupplierSearchFilterView,
                                                                                                                       Nothing, Nothing, True, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False,
                                                                                                                       Ambiente.Versao_Shop.Padrao,
                                                                                                                       New S9_Classes.Classe_Cli_For(False, False),
                                                                                                                       Nothing, Nothing, "", Nothing)
        ' Photos are searched only while the complete layout is active. The handler is attached to
        ' each newly built instance.
        AddHandler _Tela_Busca_Cliente.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                             _Tela_Busca_Cliente.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")
                                                         End Sub
        ' The filter is cleared, then only the client or the supplier type is switched on,
        ' following Entrada_Saida. Results are limited to active records, 3 per page.
        With _Tela_Busca_Cliente.Controlador.Controlador_Filtro
            .Limpar_Propriedades()
            .Tipo_Cliente = Controlador.Entrada_Saida = Enumerador.Tipos_Operacao.Entrada
            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = Controlador.Entrada_Saida = Enumerador.Tipos_Operacao.Saida
            .Tipo_Funcionario = False
            .Todos_Ativo_Inativo = False
            .Ativo = True
            .Registros_Pagina = 3
        End With

        'Define se deve ou não mostrar a foto
        _Tela_Busca_Cliente.Controlador.Pesquisar_Fotos = (Me._Tela_Busca_Cliente.Layout_Inicial = "Busca_Completa_CliFor")

        ' Opens the selection with the field's current text as the starting search.
        _Tela_Busca_Cliente.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Busca_Codigo_Cliente, Busca_Codigo_Cliente.Text, New Thickness(100),
                                              Busca_Codigo_Cliente, False, True, True, True, True)
    End Sub

    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As Cli_For_Movimento) Handles _Tela_Busca_Cliente.Terminou_Pesquisa
        ' A cancelled search leaves the current client or supplier as it was.
        If Cancelado Then Return

        ' Desabilita_Buscas is True around the three assignments and set back to False right after
        ' them.
        Controlador.Detalhe_Cli_For.Desabilita_Buscas = True
        ' The selected entity comes as Cli_For_Movimento and is cast to Cli_For. Codigo, Ordem and
        ' Nome then fill the key, saved value and description.
        With CType(Entidade_Selecionada, Cli_For)
            Controlador.Detalhe_Cli_For.Valor_Chave = .Codigo
            Controlador.Detalhe_Cli_For.Valor_Salvar = .Ordem
            Controlador.Detalhe_Cli_For.Valor_Detalhe = .Nome
        End With
        Controlador.Detalhe_Cli_For.Desabilita_Buscas = False
    End Sub

#End Region

#Region " Combo de Tipo de Operação "

    Private Sub Combo_Tipo_Movimentacao_SelectionChanged() Handles Combo_Tipo_Movimentacao.SelectionChanged
        ' Passes the controller's current Entrada_Saida to the option set whenever the combo
        ' selection changes.
        Controlador.Opcoes.Alterar_Tipo_Operacao(Controlador.Entrada_Saida)
    End Sub

#End Region

#Region " Marcar/Corrigir "

    Private Sub B_Marcar_Corrigir_Click(sender As Object, e As RoutedEventArgs) Handles B_Marcar_Corrigir.Click
        ' Marking and correcting happen entirely in the controller. The button only forwards the
        ' click.
        Controlador.Marcar_Corrigir()
    End Sub

#End Region

End Class
