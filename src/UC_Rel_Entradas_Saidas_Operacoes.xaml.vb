' Lets the user choose the operations that filter an entries/exits report shown on an enclosing
' report screen. The Add button builds an operation search set up for the parent's movement type.
' The search's multiple-selection result goes to the parent's controller, which keeps the list of
' selected operations. The Remove button asks for confirmation and then has the same controller
' drop the highlighted rows. Every dialog and the search open over the parent's root and its own
' screen, so Tela_Pai must resolve before any button is used.
Imports System.Windows.Controls
Imports S9_Funcoes
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports System.Windows
Imports System.Windows.Media.Animation
Imports JaltaRioControls.JaltaRioPopup
Imports S9_Classes
Imports S9_Classe_Dados.Fabrica_Entidades
Imports JaltaRioControls
Imports S9_Classe_Dados
Imports JaltaRio_Funcoes

Public Class UC_Rel_Entradas_Saidas_Operacoes

    ''' <summary>
    ''' Cache for the parent screen, filled on the first read of Tela_Pai or by its setter.
    ''' </summary>
    Private _Tela_Pai As Tela_Rel_Entradas_Saidas

    ''' <summary>
    ''' Declared WithEvents so the Handles clause below receives the search's selection result. Each
    ''' Add click assigns a new instance, and VB detaches the handler from the previous one.
    ''' </summary>
    Private WithEvents _Pesquisa_Operacoes As Tela_Busca_Simples(Of S9DbContext, Operacoes, Operacoes, Classe_Operacoes, Tela_Operacoes)

    Public Property Tela_Pai As Tela_Rel_Entradas_Saidas
        Get
            ' Walks up the visual tree for the nearest Tela_Rel_Entradas_Saidas ancestor. If none
            ' is found, the field stays Nothing and the lookup runs again on the next read.
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Rel_Entradas_Saidas)(Me, Nothing)
            End If
            Return _Tela_Pai
        End Get
        Set(value As Tela_Rel_Entradas_Saidas)
            _Tela_Pai = value
        End Set
    End Property

    Private Sub B_Adicionar_Operacao_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles B_Adicionar_Operacao.Click

        Dim Nome_Busca As String = ""
        ' Holds the enum's default value until assigned, and only the exit branch below assigns
        ' it.
        Dim Tipo_Operacao As Tipos_Operacao = Nothing

        If Tela_Pai.Tipo_Movimento = Relatorios.Tipo_Relatorio_Movimento_Tipo_Movimento.Entrada Then
            Nome_Busca = "Operações de Entrada - Busca"
        Else
            Nome_Busca = "Operações de Saída - Busca"
            Tipo_Operacao = Tipos_Operacao.Saida
        End If

        ' Margem de 10 pixels da esquerda
        ' Margem de 1 pixel da direita
        ' Margem de 40 pixels de cima
        ' Margem de 40 pixels de baixo

        If Tipo_Operacao = Tipos_Operacao.Entrada Then
            ' Runs only when Tipo_Operacao equals Tipos_Operacao.Entrada, and builds the search
            ' with the entry filter.
            _Pesquisa_Operacoes = New Tela_Busca_Simples(Of S9DbContext, Operacoes, Operacoes, Classe_Operacoes, Tela_Operacoes)(Nome_Busca, {"Busca_Simples"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New Tela_Operacoes_Entrada_Busca_Filtro With {.Nao_Altera_Filtro = True}, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Shop9, Nothing, Nothing, Nothing, "", Nothing)
            ' The controller's operation type is set before its permissions are refreshed for that
            ' same type. Then the entry filter defaults to active operations only, all types, and
            ' 3 records per page.
            _Pesquisa_Operacoes.Controlador.Operacao = Tipos_Operacao.Entrada
            _Pesquisa_Operacoes.Controlador.Atualiza_Permissoes_Configuracoes(Tipos_Operacao.Entrada)
            With _Pesquisa_Operacoes.Controlador.Controlador_Filtro_Entrada
                .Ativo = True
                .Inativo = False
                .Todos_Ativo_Inativo = False
                .Tipo_Todas = True
                .Registros_Pagina = 3
            End With

        Else
            ' Every other value, including the Saida assigned above, builds the search with the
            ' exit filter. The settings that follow mirror the entry branch.
            _Pesquisa_Operacoes = New Tela_Busca_Simples(Of S9DbContext, Operacoes, Operacoes, Classe_Operacoes, Tela_Operacoes)(Nome_Busca, {"Busca_Simples"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New Tela_Operacoes_Saida_Busca_Filtro With {.Nao_Altera_Filtro = True}, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Shop9, Nothing, Nothing, Nothing, "", Nothing)
            _Pesquisa_Operacoes.Controlador.Operacao = Tipos_Operacao.Saida
            _Pesquisa_Operacoes.Controlador.Atualiza_Permissoes_Configuracoes(Tipos_Operacao.Saida)
            With _Pesquisa_Operacoes.Controlador.Controlador_Filtro_Saida
                .Ativo = True
                .Inativo = False
                .Todos_Ativo_Inativo = False
                .Tipo_Todas = True
                .Registros_Pagina = 3
            End With

        End If

        ' The chosen operations arrive later through Terminou_Pesquisa_Selecao_Multipla, not as a
        ' return value of this call.
        _Pesquisa_Operacoes.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, B_Apagar_Operacao, "", New Thickness(10, 40, 1, 40), Me.B_Adicionar_Operacao, True, True, True, True, True)


    End Sub


    Private Sub B_Apagar_Operacao_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles B_Apagar_Operacao.Click

        ' An empty selection only shows a notice and never opens the confirmation.
        If Me.Lista_Operacoes.SelectedItems.Count = 0 Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Remover", "Selecione ao menos uma operação para remover.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Me.B_Apagar_Operacao, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        ' The removal itself happens in the Dialogo_Concluido handler attached below, after the
        ' user answers.
        Dim _Dialogo_Apagar = New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Remover", "Deseja realmente remover a(s) operação(ões) selecionada(s)?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Me.B_Apagar_Operacao, False, "", True, False)

        AddHandler _Dialogo_Apagar.Dialogo_Concluido, Sub(Dialogo As Dialogo, args As Dialogo_Concluido_EventArgs)


                                                          If Dialogo.Botao_Selecionado = "Não" Then
                                                              Exit Sub
                                                          End If

                                                          ' The selected rows are cast to Operacoes and handed
                                                          ' as one batch to the controller, which performs the
                                                          ' removal.
                                                          Dim Lista As IEnumerable(Of Operacoes) = Me.Lista_Operacoes.SelectedItems.Cast(Of Operacoes)

                                                          Me.Tela_Pai.Controlador.Remover_Operacao_Lista_Selecionadas(Lista)

                                                          ' When the controller's list is left empty, focus
                                                          ' returns to the Add button because nothing remains
                                                          ' to remove.
                                                          If Me.Tela_Pai.Controlador.Lista_Operacoes_Selecionadas.Count = 0 Then
                                                              Dialogo.Retorno_Foco = Me.B_Adicionar_Operacao
                                                          End If

                                                      End Sub
    End Sub

    Private Sub _Pesquisa_Operacoes_Terminou_Pesquisa_Selecao_Multipla(Cancelado As Boolean, Entidades_Selecionadas As System.Collections.Generic.List(Of S9_Classe_Dados.Operacoes)) Handles _Pesquisa_Operacoes.Terminou_Pesquisa_Selecao_Multipla

        ' A cancelled search leaves the selected list unchanged.
        If Cancelado Then Exit Sub

        ' The controller returns a message text, and only text that is non-blank after trimming is
        ' shown to the user.
        Dim Erro As String = Tela_Pai.Controlador.Adicionar_Operacao_Lista_Selecionadas(Entidades_Selecionadas)

        If Erro.Trim.Length > 0 Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", Erro, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Me.B_Adicionar_Operacao, Nothing, "", TextAlignment.Center, False, True, False)
        End If

    End Sub

    Dim _Ajuda_Entrada_Saida_Operacoes As Ajuda_Rel_Entradas_Saidas_Operacoes

    Private Sub B_Ajuda_Operacoes_Click(sender As Object, e As RoutedEventArgs) Handles B_Ajuda_Operacoes.Click

        ' A new help popup is created only when none exists or the previous one has closed, so a
        ' click while it is open does nothing.
        If _Ajuda_Entrada_Saida_Operacoes Is Nothing OrElse _Ajuda_Entrada_Saida_Operacoes.Situacao = JaltaRioPopup_Situacao.Fechado Then
            _Ajuda_Entrada_Saida_Operacoes = New Ajuda_Rel_Entradas_Saidas_Operacoes(Tela_Pai.Tipo_Movimento) ' Cria nova instancia de Popup de Ajuda
            _Ajuda_Entrada_Saida_Operacoes.Mostrar(Me, Me.B_Ajuda_Operacoes, Nothing) ' Exibe popup de ajuda
        End If

    End Sub

End Class
