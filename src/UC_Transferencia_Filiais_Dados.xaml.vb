' Edits the header of a transfer between branches: customer, outgoing and incoming operation,
' destination branch, transfer type and a price-display toggle, all bound through the parent
' screen held in Tela_Pai. Each magnifier click opens a search screen inside the parent, and its
' result is written into the parent controller's Ordem, Codigo and Nome fields. Text typed by hand
' is resolved on LostFocus through Seta_Cliente or Seta_Operacao, which look the entry up and copy
' the found row back into those fields. The two busy flags make LostFocus do nothing while a
' search is open. Every handler except the price checkbox pair dereferences Tela_Pai, so it must
' be set before the user interacts.
Imports System.Windows
Imports System.Windows.Media.Animation
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Dialogo
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Utilitarios_Dados
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports JaltaRioControls.JaltaRioCheckBox
Partial Public Class UC_Transferencia_Filiais_Dados

#Region "  Variáveis  "

#Region "  Variáveis Dinâmicas  "

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses follow whichever instance is assigned; each click
    ''' on the outgoing operation magnifier assigns a new one, and VB moves the handlers to it.
    ''' </summary>
    Private WithEvents _Pesquisa_Basica_Operacao As S9_Utilitarios_Dados.Tela_Busca_Basicos(Of Operacoes, Operacoes)

    ''' <summary>
    ''' Reassigned on every customer magnifier click; Terminou_Pesquisa is handled through the
    ''' WithEvents binding.
    ''' </summary>
    Private WithEvents _Pesquisa_Cliente As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Cli_For, S9_Classe_Dados.View_Cli_For_Movimento, S9_Classes.Classe_Cli_For, S9_Telas.Tela_Cli_For)

#End Region

#Region "  Variáveis Estaticas  "

    ''' <summary>
    ''' True from the customer magnifier click until Terminou_Pesquisa, so focus leaving the text
    ''' box to enter the search does not resolve half-typed text.
    ''' </summary>
    Private _Buscando_Cli_For As Boolean

    ''' <summary>
    ''' The getter reads this field, not the dependency property, so the handlers only see a value
    ''' assigned through the Tela_Pai setter.
    ''' </summary>
    Private _Tela_Pai As S9_Telas.Tela_Transferencia_Entre_Filiais = Nothing

    ''' <summary>
    ''' True from the outgoing operation magnifier click until a selection arrives or the search
    ''' window closes.
    ''' </summary>
    Private _Buscando_Operacao As Boolean
#End Region

#End Region

#Region "  Propriedades Auxiliares  "

#Region "  Registros  "

    ''' <summary>The markup's fields bind through Tela_Pai, so it is a dependency property: they follow it once it is set.</summary>
    Public Shared ReadOnly Tela_PaiProperty As DependencyProperty = DependencyProperty.Register("Tela_Pai", GetType(S9_Telas.Tela_Transferencia_Entre_Filiais), GetType(UC_Transferencia_Filiais_Dados))
    Public Property Tela_Pai() As S9_Telas.Tela_Transferencia_Entre_Filiais
        Get
            Return _Tela_Pai
        End Get
        Set(ByVal value As S9_Telas.Tela_Transferencia_Entre_Filiais)
            ' The field is stored before SetValue, so any code that runs on the property change
            ' already reads the new value through the getter.
            _Tela_Pai = value
            SetValue(Tela_PaiProperty, value)
        End Set
    End Property


#End Region

#Region "  Controlador  "

#End Region

#End Region

#Region "  Construtores  "

#End Region

#Region "  Métodos Auxiliares  "

#Region "  Registros  "

#Region "  Clientes  "

    ''' <summary>
    ''' Opens the customer search in steps: build it, narrow the filter, set the busy flag, then
    ''' shrink this control to the search's minimum size. The search itself opens only when the
    ''' width animation completes.
    ''' </summary>
    Private Sub Cliente_Para_Busca_Clicou_Lupa(ByVal sender As Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Cliente_Para_Busca.Clicou_Lupa
        _Pesquisa_Cliente = New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, Cli_For, S9_Classe_Dados.View_Cli_For_Movimento, S9_Classes.Classe_Cli_For, Tela_Cli_For)("Clientes - Busca", {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New CustomerSupplierSearchFilterView(), Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Normal, New S9_Classes.Classe_Cli_For_Movimento(), Nothing, Nothing, "", Nothing)
        ' A new filter on each open, limited to active records of the customer type only; every
        ' other type flag is cleared.
        _Pesquisa_Cliente.Controlador.Controlador_Filtro = New S9_Classes.Classe_Configuracoes_Filtros_Cli_For(False, "Cli_For")
        With _Pesquisa_Cliente.Controlador.Controlador_Filtro
            .Tipo_Cliente = True
            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = False
            .Tipo_Funcionario = False
            .Todos_Ativo_Inativo = False
            .Ativo = True
        End With
        _Buscando_Cli_For = True

        ' Photos are only searched while the full template is shown; the handler is added to the
        ' freshly built instance, so earlier instances keep their own.
        AddHandler _Pesquisa_Cliente.Alterou_Template, Sub(ByVal send As Object, Nome_Template As String)
                                                           _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")
                                                       End Sub

        ' Sets the starting value, because Alterou_Template only fires when the user switches
        ' templates.
        _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = (_Pesquisa_Cliente.Layout_Inicial = "Busca_Completa_CliFor")

        ' Can be Nothing; TypeOf Nothing Is JaltaRioJanela_Host is False, so the window is simply
        ' not resized.
        Dim Window_Pai As Window = Arvore_Visual.Localiza_Visual_Parent(Of Window)(Tela_Pai, Nothing)

        ' On completion, Height is pinned to the search's minimum height and, when the enclosing
        ' window is the host type, that window is resized as well.
        Modulo_Animacoes.Animar_Altura(Me, Me.ActualHeight, _Pesquisa_Cliente.Altura_Minima, Nothing, 100, 0, Sub()
                                                                                              Me.Height = _Pesquisa_Cliente.Altura_Minima
                                                                                              If TypeOf Window_Pai Is JaltaRioJanela_Host Then
                                                                                                  Window_Pai.Width = _Pesquisa_Cliente.Largura_Minima
                                                                                              End If
                                                                                          End Sub, False)

        ' The completion callback opens the selection with the typed text as its starting term.
        ' Opacity is zeroed first so that Exibir can bring the search in from invisible.
        Modulo_Animacoes.Animar_Largura(Me, Me.ActualWidth, _Pesquisa_Cliente.Largura_Minima, Nothing, 100, 0, Sub()
                                                                                              _Pesquisa_Cliente.Opacity = 0
                                                                                              _Pesquisa_Cliente.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Check_Trans_Sem_Estoque, Cliente_Para_Busca.Text, New Thickness(10, 40, 10, 10), Cliente_Para_Busca, False, True, True, True, True)
                                                                                              _Pesquisa_Cliente.Exibir(100, 0, Nothing, True)
                                                                                              Me.Width = _Pesquisa_Cliente.Largura_Minima

                                                                                              If TypeOf Window_Pai Is JaltaRioJanela_Host Then
                                                                                                  Window_Pai.Height = _Pesquisa_Cliente.Altura_Minima
                                                                                              End If
                                                                                          End Sub, False)

    End Sub

    ''' <summary>
    ''' Restores this control and the host window to the parent root's minimum size, then writes the
    ''' result into the parent controller.
    ''' </summary>
    Private Sub _Pesquisa_Cliente_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As S9_Classe_Dados.View_Cli_For_Movimento) Handles _Pesquisa_Cliente.Terminou_Pesquisa

        Dim Animacao_Tempo As Decimal = 100
        Dim Window_Pai As Window = Arvore_Visual.Localiza_Visual_Parent(Of Window)(Tela_Pai, Nothing)

        ' Cleared before anything else, so a LostFocus raised while the control is being restored
        ' already resolves normally.
        _Buscando_Cli_For = False

        Modulo_Animacoes.Animar_Altura(Me, Me.ActualHeight, Tela_Pai.Tela_Raiz.MinHeight, Nothing, Animacao_Tempo, 0, Sub()
                                                                                                         Me.Height = Tela_Pai.Tela_Raiz.MinHeight
                                                                                                         If TypeOf Window_Pai Is JaltaRioJanela_Host Then
                                                                                                             Window_Pai.Height = Tela_Pai.Tela_Raiz.MinHeight
                                                                                                         End If
                                                                                                     End Sub, True)

        Modulo_Animacoes.Animar_Largura(Me, Me.ActualWidth, Tela_Pai.Tela_Raiz.MinWidth, Nothing, Animacao_Tempo, 0, Sub()
                                                                                                       Me.Width = Tela_Pai.Tela_Raiz.MinWidth
                                                                                                       If TypeOf Window_Pai Is JaltaRioJanela_Host Then
                                                                                                           Window_Pai.Width = Tela_Pai.Tela_Raiz.MinWidth
                                                                                                       End If
                                                                                                   End Sub, True)
        ' A cancel, or finishing without a selection, clears the customer to 0, 0 and empty.
        If Cancelado OrElse Entidade_Selecionada Is Nothing Then

            Tela_Pai.Controlador.Ordem_Cli_For = 0
            Tela_Pai.Controlador.Codigo_Cli_For = 0
            Tela_Pai.Controlador.Nome_Cli_For = String.Empty
        Else
            ' The customer controller is positioned on the chosen code before the fields are
            ' copied. LostFocus later compares Linha.Codigo with Codigo_Cli_For, finds them equal,
            ' and skips a second lookup.
            Tela_Pai.Controlador.Controlador_Cli_For.Acha1_Movimento_Codigo(Entidade_Selecionada.Codigo, False, False, 0, False)
            Tela_Pai.Controlador.Ordem_Cli_For = Entidade_Selecionada.Ordem
            Tela_Pai.Controlador.Codigo_Cli_For = Entidade_Selecionada.Codigo
            Tela_Pai.Controlador.Nome_Cli_For = Entidade_Selecionada.Nome
        End If
    End Sub

    ''' <summary>
    ''' Resolves hand-typed customer text. Non-numeric text zeroes Ordem and Codigo, the binding
    ''' then writes the text to its source, and a lookup runs only when the loaded row's code
    ''' differs from Codigo_Cli_For.
    ''' </summary>
    Private Sub Cliente_Para_Busca_LostFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Cliente_Para_Busca.LostFocus

        ' Does nothing while the search opened by the magnifier is active.
        If _Buscando_Cli_For Then Exit Sub

        If Not IsNumeric(Cliente_Para_Busca.Text) Then

            Tela_Pai.Controlador.Ordem_Cli_For = 0
            Tela_Pai.Controlador.Codigo_Cli_For = 0
        End If

        ' Must run after the zeroing and before the comparison, so the comparison sees whatever
        ' the binding wrote.
        Cliente_Para_Busca.GetBindingExpression(TextBox.TextProperty).UpdateSource()


        ' When the loaded row already carries this code, the selection is left as it stands.
        If Tela_Pai.Controlador.Controlador_Cli_For.Linha.Codigo = Tela_Pai.Controlador.Codigo_Cli_For Then

        Else

            ' Zeroing Ordem sends Seta_Cliente to the lookup-by-code branch. For example, row code
            ' 12 against Codigo_Cli_For 15 becomes Seta_Cliente(0, 15).
            Tela_Pai.Controlador.Ordem_Cli_For = 0
            Seta_Cliente(Tela_Pai.Controlador.Ordem_Cli_For, Tela_Pai.Controlador.Codigo_Cli_For)
        End If


    End Sub

#End Region

#Region "  Operações de Saída  "

    ''' <summary>
    ''' The flag is set before the search is built, so focus moving into it does not trigger a
    ''' lookup. The only operations shown are outgoing ("S") operations of type "TRS" with a
    ''' positive code and order.
    ''' </summary>
    Private Sub Operacao_Saida_Busca_Clicou_Lupa(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Operacao_Saida_Busca.Clicou_Lupa

        _Buscando_Operacao = True
        _Pesquisa_Basica_Operacao = New S9_Utilitarios_Dados.Tela_Busca_Basicos(Of Operacoes, Operacoes)(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Operações de Saída - Busca", Check_Trans_Sem_Estoque, Nothing, Operacao_Saida_Busca.Text, Nothing,
                                                                                Function(Operacao) Operacao.Entrada_Saida = "S" And Operacao.Tipo = "TRS" AndAlso Operacao.Codigo > 0 AndAlso Operacao.Ordem > 0,
                                                                                Nothing, "", Nothing, Nothing, New Thickness(200, 70, 200, 70), Operacao_Saida_Busca, False, False, Nothing, Nothing, Ambiente.Estilo_Borda_Fundo_Modulos.Movimentos, 0, True, True, True, "", Nothing, S9DbContext.Modelo_Base.Principal, Nothing)

    End Sub


    ''' <summary>
    ''' Closing without choosing only clears the flag; the operation fields keep their previous
    ''' values.
    ''' </summary>
    Private Sub _Pesquisa_Basica_Operacao_Fechou_Janela() Handles _Pesquisa_Basica_Operacao.Fechou_Janela
        _Buscando_Operacao = False
    End Sub

    ''' <summary>
    ''' Only the first selected operation is used; a null or empty list clears the operation to 0, 0
    ''' and empty.
    ''' </summary>
    Private Sub _Pesquisa_Basica_Operacao_Selecionou_Entidade(ByVal Entidades_Selecionada As System.Collections.Generic.List(Of Operacoes)) Handles _Pesquisa_Basica_Operacao.Selecionou_Entidade
        _Buscando_Operacao = False
        If Entidades_Selecionada Is Nothing OrElse Entidades_Selecionada.Count = 0 Then

            Tela_Pai.Controlador.Ordem_Operacao = 0
            Tela_Pai.Controlador.Codigo_Operacao = 0
            Tela_Pai.Controlador.Nome_Operacao = String.Empty
        Else
            ' The operations controller is positioned first, so Linha.Codigo matches
            ' Codigo_Operacao and the next LostFocus makes no new lookup.
            Tela_Pai.Controlador.Controlador_Operacoes.Acha1_Movimento_Codigo(Entidades_Selecionada.First.Codigo)
            Tela_Pai.Controlador.Ordem_Operacao = Entidades_Selecionada.First.Ordem
            Tela_Pai.Controlador.Codigo_Operacao = Entidades_Selecionada.First.Codigo
            Tela_Pai.Controlador.Nome_Operacao = Entidades_Selecionada.First.Nome
        End If
    End Sub

    ''' <summary>
    ''' Same resolution as the customer field: skip while searching, zero on non-numeric text, push
    ''' the text to its source, and look up only when the loaded row's code differs.
    ''' </summary>
    Private Sub Operacao_Saida_Busca_LostFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Operacao_Saida_Busca.LostFocus

        If _Buscando_Operacao Then Exit Sub
        If Not IsNumeric(Operacao_Saida_Busca.Text) Then
            Tela_Pai.Controlador.Ordem_Operacao = 0
            Tela_Pai.Controlador.Codigo_Operacao = 0
        End If
        Operacao_Saida_Busca.GetBindingExpression(TextBox.TextProperty).UpdateSource()
        If Tela_Pai.Controlador.Controlador_Operacoes.Linha.Codigo <> Tela_Pai.Controlador.Codigo_Operacao Then
            Tela_Pai.Controlador.Ordem_Operacao = 0
            Seta_Operacao(Tela_Pai.Controlador.Ordem_Operacao, Tela_Pai.Controlador.Codigo_Operacao)
        End If
    End Sub

#End Region

#Region "  Operações de Entrada  "

    ''' <summary>
    ''' The incoming operation search is delegated to the transfer controller's
    ''' Detalhe_Operacao_Entrada, which receives the result; this field uses no busy flag.
    ''' </summary>
    Private Sub Operacao_Entrada_Busca_Clicou_Lupa(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Operacao_Entrada_Busca.Clicou_Lupa

        Tela_Pai.Controlador.Controlador_Saida_Transferencia.Detalhe_Operacao_Entrada.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Operações de Entrada - Busca", Operacao_Saida_Busca, Nothing, Operacao_Entrada_Busca.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(200, 70, 200, 70), Operacao_Entrada_Busca, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimentos, Nothing, 0, True, True, True, "")
        Exit Sub

    End Sub


#End Region


#End Region

#End Region

#Region "  Seta Entidades  "

    ''' <summary>
    ''' Ordem takes precedence over Codigo: both zero clears, Ordem zero looks up by code, and
    ''' otherwise the lookup is by order. Whichever branch runs, the final three lines copy Ordem,
    ''' Codigo and Nome from Linha, so the fields always mirror the controller row.
    ''' </summary>
    Public Sub Seta_Cliente(ByVal Ordem As Long, ByVal Codigo As Long)

        If Ordem = 0 And Codigo = 0 Then
            Tela_Pai.Controlador.Controlador_Cli_For.Nova_Linha()
            Tela_Pai.Controlador.Ordem_Cli_For = 0
            Tela_Pai.Controlador.Codigo_Cli_For = 0
            Tela_Pai.Controlador.Nome_Cli_For = String.Empty
        ElseIf Ordem = 0 Then

            ' A code that is not found resets the controller to a new row. The closing copy then
            ' overwrites the zeros with that new row's values.
            If Not Tela_Pai.Controlador.Controlador_Cli_For.Acha1_Movimento_Codigo(Codigo, False, False, 0, False) Then
                Tela_Pai.Controlador.Controlador_Cli_For.Nova_Linha()
                Tela_Pai.Controlador.Ordem_Cli_For = 0
                Tela_Pai.Controlador.Codigo_Cli_For = 0
                Tela_Pai.Controlador.Nome_Cli_For = String.Empty
            End If
        Else ' Ordem <> 0

            If Not Tela_Pai.Controlador.Controlador_Cli_For.Acha1_Movimento_Ordem(Ordem, False, False, 0, False, True) Then
                Tela_Pai.Controlador.Controlador_Cli_For.Nova_Linha()
                Tela_Pai.Controlador.Ordem_Cli_For = 0
                Tela_Pai.Controlador.Codigo_Cli_For = 0
                Tela_Pai.Controlador.Nome_Cli_For = String.Empty
            End If
        End If

        ' These copies run on every path, including the clearing ones, and replace the values set
        ' above.
        Tela_Pai.Controlador.Ordem_Cli_For = (Tela_Pai.Controlador.Controlador_Cli_For.Linha.Ordem)
        Tela_Pai.Controlador.Codigo_Cli_For = Tela_Pai.Controlador.Controlador_Cli_For.Linha.Codigo
        Tela_Pai.Controlador.Nome_Cli_For = Tela_Pai.Controlador.Controlador_Cli_For.Linha.Nome
    End Sub

    ''' <summary>
    ''' Same three-way resolution as Seta_Cliente. Here both lookups are limited to operations whose
    ''' type matches the code read from the Transferencia outgoing operation enum.
    ''' </summary>
    Public Sub Seta_Operacao(ByVal Ordem As Integer, ByVal Codigo As Integer)


        If Ordem = 0 And Codigo = 0 Then
            Tela_Pai.Controlador.Controlador_Operacoes.Nova_Linha()
            Tela_Pai.Controlador.Ordem_Operacao = 0
            Tela_Pai.Controlador.Codigo_Operacao = 0
            Tela_Pai.Controlador.Nome_Operacao = String.Empty

        ElseIf Ordem = 0 Then

            ' Wrapped in a one-element list because the lookup takes a list of accepted type
            ' codes.
            If Not Tela_Pai.Controlador.Controlador_Operacoes.Acha1_Movimento_Codigo(Codigo, New String() {Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.Transferencia)}.ToList) Then
                Tela_Pai.Controlador.Controlador_Operacoes.Nova_Linha()
                Tela_Pai.Controlador.Ordem_Operacao = 0
                Tela_Pai.Controlador.Codigo_Operacao = 0
                Tela_Pai.Controlador.Nome_Operacao = String.Empty
            End If
        Else ' Ordem <> 0

            If Not Tela_Pai.Controlador.Controlador_Operacoes.Acha1_Movimento_Ordem(Ordem, New String() {Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.Transferencia)}.ToList) Then
                Tela_Pai.Controlador.Controlador_Operacoes.Nova_Linha()
                Tela_Pai.Controlador.Ordem_Operacao = 0
                Tela_Pai.Controlador.Codigo_Operacao = 0
                Tela_Pai.Controlador.Nome_Operacao = String.Empty
            End If

        End If

        ' As in Seta_Cliente, this final copy makes the fields reflect
        ' Controlador_Operacoes.Linha, whichever branch ran.
        Tela_Pai.Controlador.Ordem_Operacao = Tela_Pai.Controlador.Controlador_Operacoes.Linha.Ordem
        Tela_Pai.Controlador.Codigo_Operacao = Tela_Pai.Controlador.Controlador_Operacoes.Linha.Codigo
        Tela_Pai.Controlador.Nome_Operacao = Tela_Pai.Controlador.Controlador_Operacoes.Linha.Nome
    End Sub
#End Region

#Region "  Eventos Componentes  "


#Region " Filiais (Origem/Destino)"


    ''' <summary>
    ''' Destination branch selection is delegated to Detalhes_Filial_Para, which receives the
    ''' result; unlike the operation searches, it passes no margin.
    ''' </summary>
    Private Sub Filial_Para_Busca_Clicou_Lupa(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Filial_Para_Busca.Clicou_Lupa


        Tela_Pai.Controlador.Controlador_Saida_Transferencia.Detalhes_Filial_Para.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Filiais - Busca", Check_Trans_Sem_Estoque, Nothing, Filial_Para_Busca.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Filial_Para_Busca, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimentos, Nothing, 0, True, True, True, "")
        Exit Sub

    End Sub


#End Region

#Region "  Tipo Transaferência  "


    ''' <summary>
    ''' Rejects items whose Adicional flag is set while the security flag is off and the parent
    ''' row's Ordem is 0. The selection is cleared and a dialog explains why.
    ''' </summary>
    Private Sub Tipo_Transferencia_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles Tipo_Transferencia.SelectionChanged
        If Not Ambiente.Seguranca.Habilita_Corporate_Plus AndAlso e.AddedItems.Count > 0 AndAlso TypeOf e.AddedItems.Item(0) Is Enum_Combo AndAlso
            (CType(e.AddedItems.Item(0), Enum_Combo).Adicional And Tela_Pai.Controlador.Linha.Ordem = 0) Then
            ' Clearing the selection raises SelectionChanged again, but that event's AddedItems is
            ' empty, so the Count > 0 test stops it from looping.
            Tipo_Transferencia.SelectedIndex = -1
            e.Handled = True
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Este tipo de transferência é exclusivo da versão Corporate Plus.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Tipo_Transferencia, Nothing, "", TextAlignment.Center, False, True, False)
        End If
    End Sub




#End Region

#End Region

#Region "  Componentes  "

#End Region

#Region "  Eventos Outros Mouse Keyboard  "

#End Region

#Region "  Eventos  "

#End Region

#Region "  Objetos Tela  "

#Region "  Grids  "

#End Region

#Region "  ADD  "

#End Region

#Region "  Consultas  "

#End Region

#End Region

#Region "  POPUPS  "

    ''' <summary>
    ''' Kept so that repeated clicks do not stack popups while one is still open.
    ''' </summary>
    Dim _Ajuda_Sequencia As Ajuda_Sequencia_Transf_Filiais

    Private Sub B_Ajuda_Sequencia_Transf_Filiais_MouseUp(Sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Sequencia_Transf_Filiais.MouseUp
        ' A new popup is built only when none exists or the last one reports Fechado; a click
        ' while it is open is ignored.
        If _Ajuda_Sequencia Is Nothing OrElse _Ajuda_Sequencia.Situacao = JaltaRioPopup_Situacao.Fechado Then
            _Ajuda_Sequencia = New Ajuda_Sequencia_Transf_Filiais
            _Ajuda_Sequencia.Mostrar(Me, B_Ajuda_Sequencia_Transf_Filiais, Nothing)
        End If
    End Sub

#End Region

#Region "  PostIT  "

#End Region

    ''' <summary>
    ''' Enables both editing and viewing of the unit price in the products header configuration.
    ''' Unlike the other handlers, it tolerates Tela_Pai not being set yet.
    ''' </summary>
    Private Sub Check_Mostrar_Preco_After_Checked() Handles Check_Mostrar_Preco.After_Checked
        If Tela_Pai IsNot Nothing Then
            Tela_Pai.UC_Transferencia_Produtos.UC_Prod_Serv_Cabecalho.Controlador_Configuracoes_Prod_Serv_Cabecalho.ALTERA_PROD_SERV_PRECO_UNITARIO = True
            Tela_Pai.UC_Transferencia_Produtos.UC_Prod_Serv_Cabecalho.Controlador_Configuracoes_Prod_Serv_Cabecalho.VISUALIZAR_PROD_SERV_PRECO_UNITARIO = True
        End If
    End Sub


    ''' <summary>
    ''' Mirror of the checked handler: unchecking turns off both editing and viewing of the unit
    ''' price.
    ''' </summary>
    Private Sub Check_Mostrar_Preco_After_UnChecked() Handles Check_Mostrar_Preco.After_UnChecked
        If Tela_Pai IsNot Nothing Then
            Tela_Pai.UC_Transferencia_Produtos.UC_Prod_Serv_Cabecalho.Controlador_Configuracoes_Prod_Serv_Cabecalho.ALTERA_PROD_SERV_PRECO_UNITARIO = False
            Tela_Pai.UC_Transferencia_Produtos.UC_Prod_Serv_Cabecalho.Controlador_Configuracoes_Prod_Serv_Cabecalho.VISUALIZAR_PROD_SERV_PRECO_UNITARIO = False
        End If
    End Sub
End Class
