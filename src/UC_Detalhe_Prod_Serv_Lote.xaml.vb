' A WPF user control edits the lot breakdown of one movement item. The user types or picks lots
' with quantity and fabrication and validity dates, adds them to a grid, removes one or all, and
' can confirm only when the lots add up to the required quantity. All data flows through
' Item_Atual. Its Controlador_Movimento_Item_Lote holds the row being edited (Linha), writes it,
' deletes lots and looks lots up by number, and the grid is refreshed by hand after each change.
' The magnifier opens a Tela_Busca_Basicos over existing stock lots, and its selection event fills
' the current row. Selecionar or Voltar hides the control, then raises Concluido or Cancelou and
' returns focus to the caller's control.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Classes
Imports S9_Ambiente
Imports S9_Ambiente.Ambiente
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports S9_Utilitarios_Dados
Imports S9_Classe_Dados

Public Class ProdServLoteDetail
    Inherits UserControl
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Raised only after the lots exactly match the required quantity and the hide animation has
    ''' finished.
    ''' </summary>
    Public Event Concluido()
    ''' <summary>
    ''' Raised after the control is hidden through Voltar or Escape.
    ''' </summary>
    Public Event Cancelou()
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' A new instance is created each time the lot search opens, and the Adiciona_Filtro handler
    ''' reads its checkbox.
    ''' </summary>
    Private _UC_Filtro_Busca As UC_Detalhe_Prod_Serv_Lote_Filtro_Busca
    ''' <summary>
    ''' WithEvents lets the Handles clauses below attach to whichever search instance is currently
    ''' assigned here.
    ''' </summary>
    Private WithEvents _Tela_Pesquisa As Tela_Busca_Basicos(Of View_Prod_Serv_Lotes, View_Prod_Serv_Lotes)

    ''' <summary>
    ''' Control that receives focus once this control hides; it may be Nothing, in which case focus
    ''' is left alone.
    ''' </summary>
    Public _Retorno_Foco As Control

    Private _Item_Atual As Movimento_Item
    ''' <summary>
    ''' Must be set before the user interacts: every button, search and focus handler dereferences
    ''' it and its lot controller without a null check.
    ''' </summary>
    Public Property Item_Atual As Movimento_Item
        Get
            Return _Item_Atual
        End Get
        Set(value As Movimento_Item)
            _Item_Atual = value

            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Item_Atual"))
        End Set
    End Property

    Private _Label_Quantidade_Entrada As String = "Quantidade"
    Public Property Label_Quantidade_Entrada As String
        Get
            Return _Label_Quantidade_Entrada
        End Get
        Set(value As String)
            _Label_Quantidade_Entrada = value

            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Label_Quantidade_Entrada"))
            ' Label_Quantidade is derived from this field, so bound labels must be told it changed
            ' too.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Label_Quantidade"))
        End Set
    End Property

    Private _Label_Quantidade_Saida As String = "Quantidade"
    Public Property Label_Quantidade_Saida As String
        Get
            Return _Label_Quantidade_Saida
        End Get
        Set(value As String)
            _Label_Quantidade_Saida = value

            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Label_Quantidade_Saida"))
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Label_Quantidade"))
        End Set
    End Property

    ''' <summary>
    ''' Chooses the entry label only when Tela_Entrada is True; in every other case, including both
    ''' flags False, the exit label is used. Both default to "Quantidade".
    ''' </summary>
    Public ReadOnly Property Label_Quantidade As String
        Get
            If _Tela_Entrada Then
                Return _Label_Quantidade_Entrada
            Else
                Return _Label_Quantidade_Saida
            End If
        End Get
    End Property

    Protected _Tela_Entrada As Boolean = False
    Public Property Tela_Entrada As Boolean
        Get
            Return _Tela_Entrada
        End Get
        Set(value As Boolean)
            _Tela_Entrada = value

            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Tela_Entrada"))
            ' Label_Quantidade depends on this flag, so it is re-announced; Tela_Saida does not
            ' affect the label and raises only its own name.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Label_Quantidade"))
        End Set
    End Property

    Protected _Tela_Saida As Boolean = False
    Public Property Tela_Saida As Boolean
        Get
            Return _Tela_Saida
        End Get
        Set(value As Boolean)
            _Tela_Saida = value

            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Tela_Saida"))
        End Set
    End Property

    ''' <summary>
    ''' In this file it only decides where focus lands on Loaded; other effects come through XAML
    ''' bindings.
    ''' </summary>
    Private _Somente_Leitura As Boolean
    Public Property Somente_Leitura As Boolean
        Get
            Return _Somente_Leitura
        End Get
        Set(value As Boolean)
            _Somente_Leitura = value

            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Somente_Leitura"))
        End Set
    End Property

    ''' <summary>
    ''' Fixed at construction; there is no setter, so it cannot change for the life of the control.
    ''' </summary>
    Private _Obriga_Quantidade_Exata_Lancados As Boolean
    Public ReadOnly Property Obriga_Quantidade_Exata_Lancados As Boolean
        Get
            Return _Obriga_Quantidade_Exata_Lancados
        End Get
    End Property

    ''' <summary>
    ''' Hook for subclasses, empty here. Anything it throws is caught in B_Adicionar_Click before
    ''' the row is written, so throwing is how an override rejects the row.
    ''' </summary>
    Public Overridable Sub Valida_Item(Item As View_Movimento_Prod_Serv_Lote)

    End Sub

    ''' <summary>
    ''' A non-blank result is shown as a warning only; B_Adicionar_Click still writes the row
    ''' afterwards, so this cannot block adding a lot.
    ''' </summary>
    Public Overridable Function Validar_Vencimento_Lote(Item As View_Movimento_Prod_Serv_Lote) As String
        Return ""
    End Function


    Public Sub New(Optional Retorno_Foco As Control = Nothing, Optional Obriga_Quantidade_Exata_Lancados As Boolean = False)
        ' InitializeComponent must run first so the named XAML elements exist before
        ' Stack_Botoes_Laterais is used below.
        Me.InitializeComponent()

        _Retorno_Foco = Retorno_Foco

        _Obriga_Quantidade_Exata_Lancados = Obriga_Quantidade_Exata_Lancados

        ' Bindings in the XAML resolve against this control's own properties, which is why they
        ' raise PropertyChanged.
        Me.DataContext = Me

        Me.Stack_Botoes_Laterais.DataContext = Me
    End Sub

    Private Sub B_Selecionar_Click() Handles B_Selecionar.Click
        ' The sign of Quantidade_Falta_Lote decides the case: a value such as -2 means too many
        ' lots, 3 means too few, and only exactly 0 lets the control close.
        If Item_Atual.Linha_Banco_Dados.Quantidade_Falta_Lote < 0 Then
            Dialogo_Modal.Mostrar("Atenção", "Você lançou mais lotes do que deveria. Favor corrigir.", Me.B_Selecionar, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Bem_Pequeno)
            Exit Sub
        ElseIf Item_Atual.Linha_Banco_Dados.Quantidade_Falta_Lote > 0 Then
            Dialogo_Modal.Mostrar("Atenção", "Você lançou menos lotes do que deveria. Favor corrigir.", Me.B_Selecionar, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Bem_Pequeno)
            Exit Sub
        End If

        ' The callback runs after hiding; here Concluido is raised before focus returns, the
        ' reverse of the order used in B_Voltar_Click.
        Ocultar_Tela(Me, 300, 0, True, Sub()
                                           RaiseEvent Concluido()
                                           If _Retorno_Foco IsNot Nothing Then _Retorno_Foco.Focus()
                                       End Sub, False, Nothing)
    End Sub

    Private Sub B_Adicionar_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar.Click
        ' Starts as the button and is swapped for the offending field when a known validation
        ' exception names one, so the dialog returns focus there.
        Dim _Controle As Object = Me.B_Adicionar
        Try

            ' Order matters: validate, warn about expiry, write, refresh, then refocus Numero_Lote
            ' for the next lot. Any exception skips the write and the refresh.
            Valida_Item(_Item_Atual.Controlador_Movimento_Item_Lote.Linha)


            Dim Retorno As String = Validar_Vencimento_Lote(_Item_Atual.Controlador_Movimento_Item_Lote.Linha)
            If String.IsNullOrWhiteSpace(Retorno) = False Then
                Dialogo_Modal.Mostrar("Atenção", Retorno, Me.B_Adicionar, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Bem_Pequeno)
            End If

            Me._Item_Atual.Controlador_Movimento_Item_Lote.Gravar_Linha()
            ' The grid is not refreshed automatically by the controller, so without this call the
            ' new lot would not appear.
            Grid_Produtos.Items.Refresh()

            Numero_Lote.Focus()

        Catch ex As Campo_Obrigatorio_Branco
            ' Nome_Campo must match these strings exactly; an unmatched name marks no field and
            ' leaves focus returning to B_Adicionar.
            Select Case ex.Nome_Campo
                Case "Lote"
                    _Controle = Numero_Lote
                    Numero_Lote.Mensagem_Erro = ex.Message
                Case "Quantidade"
                    _Controle = Quantidade
                    Quantidade.Mensagem_Erro = ex.Message
                Case "Fabricação"
                    _Controle = Data_Fabricacao
                    Data_Fabricacao.Mensagem_Erro = ex.Message
                Case "Validade"
                    _Controle = Data_Validade
                    Data_Validade.Mensagem_Erro = ex.Message
            End Select
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Bem_Pequeno, Nothing, _Controle, Nothing, "", TextAlignment.Center, False, True, False)

        Catch ex As Campo_Incorreto
            ' Same mapping for wrongly filled fields; only "Data Fabricação" and
            ' "Lotes-Quantidade" are recognised here.
            Select Case ex.Nome_Campo
                Case "Data Fabricação"
                    _Controle = Data_Fabricacao
                    Data_Fabricacao.Mensagem_Erro = ex.Message
                Case "Lotes-Quantidade"
                    _Controle = Quantidade
                    Quantidade.Mensagem_Erro = ex.Message
            End Select
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Bem_Pequeno, Nothing, _Controle, Nothing, "", TextAlignment.Center, False, True, False)

        Catch ex As Exception
            ' Any other failure, including one from Gravar_Linha, shows its message with focus
            ' returning to the Adicionar button.
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Bem_Pequeno, Nothing, Me.B_Adicionar, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        Ocultar_Tela(Me, 300, 0, True, Sub()
                                           If _Retorno_Foco IsNot Nothing Then _Retorno_Foco.Focus()
                                           RaiseEvent Cancelou()
                                       End Sub, False, Nothing)
    End Sub

    Private Sub B_Apagar_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar.Click
        ' Only the grid's single SelectedItem is taken; with no selection a notice is shown and
        ' nothing is removed.
        Dim Lote_Selecionado As View_Movimento_Prod_Serv_Lote = Grid_Produtos.SelectedItem

        If Lote_Selecionado Is Nothing Then
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_em_Si, "Remover", "Selecione ao menos um lote para remover.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Bem_Pequeno, Nothing, Me.B_Apagar, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        Dim _Dialogo As New Dialogo(Me.Tela_Raiz, Me.Tela_em_Si, "Remover", "Deseja realmente remover o(s) lote(s) selecionado(s)?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Bem_Pequeno, Nothing, Me.B_Apagar, False, "", True, False)
        ' Runs when the confirmation closes; "Não" is also the dialog's default choice, so nothing
        ' is deleted unless "Sim" is chosen.
        AddHandler _Dialogo.Dialogo_Concluido, Sub(d, args)
                                                   If d.Botao_Selecionado = "Não" Then Exit Sub
                                                   Me._Item_Atual.Controlador_Movimento_Item_Lote.Apagar_Lote(Lote_Selecionado)
                                                   Grid_Produtos.Items.Refresh()
                                                   ' When the last lot is gone, focus goes to
                                                   ' Numero_Lote instead of back to the delete button,
                                                   ' ready for a new entry.
                                                   If Me._Item_Atual.Linha_Banco_Dados.NView_Movimento_Prod_Serv_Lote.Count = 0 Then
                                                       d.Retorno_Foco = Me.Numero_Lote
                                                   End If
                                               End Sub


    End Sub

    Private Sub B_Apagar_Tudo_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Tudo.Click
        ' The count comes from the grid's items, so an empty grid returns at once without asking
        ' for confirmation.
        Dim _Total_Itens_Grid As Int32 = Me.Grid_Produtos.Items.Count

        If _Total_Itens_Grid <= 0 Then Exit Sub

        Dim _Dialogo As New Dialogo(Me.Tela_Raiz, Me.Tela_em_Si, "Remover", "Deseja realmente remover todos os lotes?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Bem_Pequeno, Nothing, Me.B_Apagar_Tudo, False, "", True, False)
        AddHandler _Dialogo.Dialogo_Concluido, Sub(d, args)
                                                   If d.Botao_Selecionado = "Não" Then Exit Sub
                                                   ' The controller clears the whole lot list, and the
                                                   ' grid is refreshed to show the now empty list.
                                                   Me._Item_Atual.Controlador_Movimento_Item_Lote.Apagar_Lista()
                                                   Grid_Produtos.Items.Refresh()
                                               End Sub

    End Sub

    'Replicar no Override, coloquei virtual apra evitar de esquecer
    Protected Overridable Sub Quantidade_KeyDown(sender As Object, e As KeyEventArgs) Handles Quantidade.KeyDown

    End Sub

    ''' <summary>
    ''' Empty key hook for subclasses, wired through Handles so an override receives the event.
    ''' </summary>
    Protected Overridable Sub Data_Validade_KeyDown(sender As Object, e As KeyEventArgs) Handles Data_Validade.KeyDown

    End Sub

    ''' <summary>
    ''' Empty key hook for subclasses, wired through Handles so an override receives the event.
    ''' </summary>
    Protected Overridable Sub B_Adicionar_KeyDown(sender As Object, e As KeyEventArgs) Handles B_Adicionar.KeyDown

    End Sub

    Private Sub Numero_Lote_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Numero_Lote.Clicou_Lupa
        ' And binds looser than =, so the search is skipped only for a pure entry screen
        ' (Tela_Entrada True and Tela_Saida False); entry screens create lots rather than pick
        ' existing ones.
        If Me.Tela_Entrada And Me.Tela_Saida = False Then Exit Sub

        ' Columns are rebuilt on every search. They are read-only, sortable and bound to
        ' View_Prod_Serv_Lotes properties by name, so a renamed property would leave a column
        ' blank.
        Dim _Coluna_Lote As New JaltaRioDataGridColuna_Texto
        Dim _Coluna_Fabricacao As New JaltaRioDataGridColuna_DataHora
        Dim _Coluna_Validade As New JaltaRioDataGridColuna_DataHora
        Dim _Coluna_Quantidade As New JaltaRioDataGridColuna_Numerica

        With _Coluna_Lote
            .IsReadOnly = True
            .Header = "Lote"
            .MinWidth = 100
            .Binding = New Binding("Lote")
            .ClipboardContentBinding = New Binding("Lote")
            .CanUserSort = True
            .SortMemberPath = "Lote"
        End With

        With _Coluna_Fabricacao
            .IsReadOnly = True
            .Header = "Fabricação"
            .MinWidth = 80
            .Binding = New Binding("Data_Fabricacao")
            .ClipboardContentBinding = New Binding("Data_Fabricacao")
            .CanUserSort = True
            .SortMemberPath = "Data_Fabricacao"
        End With

        With _Coluna_Validade
            .IsReadOnly = True
            .Header = "Validade"
            .MinWidth = 80
            .Binding = New Binding("Data_Validade")
            .ClipboardContentBinding = New Binding("Data_Validade")
            .CanUserSort = True
            .SortMemberPath = "Data_Validade"
        End With

        With _Coluna_Quantidade
            .IsReadOnly = True
            .Header = "Qtde."
            .MinWidth = 80
            .Binding = New Binding("Quantidade")
            .ClipboardContentBinding = New Binding("Quantidade")
            .CanUserSort = True
            ' The quantity column shows as many decimals as the current item allows for fractional
            ' quantities.
            .Casas_Decimais = Item_Atual.Linha_Banco_Dados.Qtde_Fracionada_Casas_Decimais
            .SortMemberPath = "Quantidade"
        End With


        _UC_Filtro_Busca = New UC_Detalhe_Prod_Serv_Lote_Filtro_Busca

        ' The branch number is read once into a local, so the search predicate compares against
        ' the branch current when the search opened.
        Dim Ordem_Filial As Integer = Filial_Atual.Instancia.Ordem
        ' The search starts from the text already typed in Numero_Lote and is given two
        ' predicates: lots with positive stock, and lots of this item's product in the current
        ' branch. Focus returns to B_Adicionar.
        _Tela_Pesquisa = New Tela_Busca_Basicos(Of View_Prod_Serv_Lotes, View_Prod_Serv_Lotes)(
            Me.Tela_Raiz, Me.Tela_em_Si, "Lotes - Busca", Me.B_Adicionar, Nothing,
            Me.Numero_Lote.Text,
            Function(L) L.Quantidade > 0,
            Function(L) L.Ordem_Prod_Serv = Me.Item_Atual.Linha_Banco_Dados.Ordem_Prod_Serv And L.Ordem_Filial = Ordem_Filial,
            {"Lote", "Data_Fabricacao", "Data_Validade", "Ordem", "Quantidade"},
            "Lote", Nothing, Nothing,
            New Thickness(5), Nothing, False, False,
            {_Coluna_Lote,
             _Coluna_Fabricacao,
             _Coluna_Validade,
             _Coluna_Quantidade},
            Nothing, Estilo_Borda_Fundo_Modulos.Padrao, 0, True, False, True, "",
            _UC_Filtro_Busca, S9DbContext.Modelo_Base.Principal, Nothing
        )

    End Sub

    Private Sub Tela_Pesquisa_Adiciona_Filtro(e As Tela_Busca_Basica_Adiciona_FiltroEventArgs(Of View_Prod_Serv_Lotes)) Handles _Tela_Pesquisa.Adiciona_Filtro
        ' When the checkbox is checked the filter keeps only lots with positive stock; when
        ' unchecked, e.Filtro is left as the search supplied it.
        If _UC_Filtro_Busca.CheckBox_Somente_Com_Estoque.IsChecked.GetValueOrDefault = True Then
            e.Filtro = Function(L) L.Quantidade > 0
        End If
    End Sub

    Private Sub _Tela_Pesquisa_Fechou_Janela() Handles _Tela_Pesquisa.Fechou_Janela
        ' Returns the user to the lot field whenever the search closes, whether or not something
        ' was chosen.
        Me.Numero_Lote.Focus()
    End Sub

    Private Sub _Tela_Pesquisa_Selecionou_Entidade(Entidades_Selecionada As System.Collections.Generic.List(Of View_Prod_Serv_Lotes)) Handles _Tela_Pesquisa.Selecionou_Entidade
        If IsNothing(Entidades_Selecionada) Then Exit Sub
        ' A null or empty selection ends here, and only the first selected lot is used even if
        ' several are returned.
        If Entidades_Selecionada.Count = 0 Then Exit Sub

        Dim _Lote_Selecionado As View_Prod_Serv_Lotes = Entidades_Selecionada.FirstOrDefault

        If IsNothing(_Lote_Selecionado) Then Exit Sub

        'Adiciona o Lote Selecionado Via lupa
        Me._Item_Atual.Controlador_Movimento_Item_Lote.Nova_Linha()
        ' Nova_Linha starts a fresh row, which is then filled with the chosen lot's identity,
        ' dates and available stock. Quantidade is left for the user, and nothing is stored until
        ' Adicionar writes the row.
        Me._Item_Atual.Controlador_Movimento_Item_Lote.Linha.Ordem_Prod_Serv_Lote = _Lote_Selecionado.Ordem
        Me._Item_Atual.Controlador_Movimento_Item_Lote.Linha.Ordem_Prod_Serv = _Lote_Selecionado.Ordem_Prod_Serv
        Me._Item_Atual.Controlador_Movimento_Item_Lote.Linha.Lote = _Lote_Selecionado.Lote
        Me._Item_Atual.Controlador_Movimento_Item_Lote.Linha.Data_Fabricacao = _Lote_Selecionado.Data_Fabricacao
        Me._Item_Atual.Controlador_Movimento_Item_Lote.Linha.Data_Validade = _Lote_Selecionado.Data_Validade
        Me._Item_Atual.Controlador_Movimento_Item_Lote.Linha.Quantidade_Disponivel = _Lote_Selecionado.Quantidade

        Me.Quantidade.Focus()
    End Sub

    ''' <summary>
    ''' Each time the lot field loses focus, the controller looks up the typed number; subclasses
    ''' may replace this lookup.
    ''' </summary>
    Protected Overridable Sub Numero_Lote_LostFocus(sender As Object, e As RoutedEventArgs) Handles Numero_Lote.LostFocus
        'Pesquisa o lote se ele existir
        Me._Item_Atual.Controlador_Movimento_Item_Lote.Localiza(Me.Numero_Lote.Text)
    End Sub

#Region "Teclas de Atalho"
    Private Sub UC_Detalhe_Prod_Serv_Lote_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' The key is marked handled up front and released in Case Else, so only F2 and Escape stop
        ' routing.
        e.Handled = True
        Select Case e.Key
            Case Key.F2
                If B_Selecionar.IsEnabled Then
                    ' Focus moves first so any pending LostFocus logic, such as the lot lookup on
                    ' Numero_Lote, runs before the click logic.
                    B_Selecionar.Focus()
                    B_Selecionar_Click()
                End If
            Case Key.Escape
                If Me.B_Voltar.IsEnabled Then
                    Me.B_Voltar.Focus()
                    Me.B_Voltar_Click()
                End If
            Case Else
                e.Handled = False
        End Select

    End Sub
#End Region

    Private Sub UC_Detalhe_Prod_Serv_Lote_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A read-only control, or one whose lot field is disabled, starts on Voltar; otherwise
        ' typing begins in the lot field.
        If Somente_Leitura Then
            Me.B_Voltar.Focus()
        ElseIf Me.Numero_Lote.IsEnabled Then
            Me.Numero_Lote.Focus()
        Else
            Me.B_Voltar.Focus()
        End If
    End Sub

End Class
