' Drives the general filter panel of the mail-merge email selection screen. The panel fades the
' receivables due-date section in and out, opens lookup dialogs for interest groups, client
' classes, branches, salespeople and cities, and writes each choice into the parent screen's
' selection controller. It also opens the help popups, keeps the two paste-option checkboxes
' mutually exclusive, and clears a stale start-date error. Every lookup reads the parent's
' controller, root screen and own screen through Tela_Pai, so that property must be set before the
' user clicks any magnifier.
Imports System.Windows.Controls.Primitives
Imports S9_Utilitarios_Dados
Imports S9_Classes
Imports S9_Classe_Dados
Imports JaltaRioControls
Imports S9_Funcoes
Imports System.Data.Linq.SqlClient
Imports System.Windows.Media.Animation
Imports System.Data.Linq
Imports S9_Recursos


Partial Public Class UC_MalaDireta_Email_Selecao_Geral

  ''' <summary>
  ''' Declared WithEvents so Selecionou_Entidade reaches the handler below. It is replaced each time
  ''' the city lookup opens, so only the latest search screen's selection is handled.
  ''' </summary>
  Private WithEvents _Busca_Cidades As Tela_Busca_Basicos(Of S9_Classe_Dados.Cidades, S9_Classe_Dados.Cidades)

  Public Property Tela_Pai As Tela_MalaDireta_Email_Selecao


  ''' <summary>
  ''' Completion callback for the fade-out started on uncheck, so the section collapses only after
  ''' its opacity reaches 0.
  ''' </summary>
  Public Sub Terminou_Esconder()
    Me.Contas_Receber_Vencimento.Visibility = Visibility.Collapsed
  End Sub
  Private Sub Possui_Contas_Receber_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Possui_Contas_Receber.Checked
    ' Made visible before the fade from 0 to 1 starts, since a collapsed element would stay unseen
    ' while its opacity rises.
    Me.Contas_Receber_Vencimento.Visibility = Visibility.Visible
    JaltaRio_Funcoes.Opacidade.Animar_Opacidade(Contas_Receber_Vencimento, 0, 1, 150, 0, Nothing, True)
  End Sub

  Private Sub Possui_Contas_Receber_Unchecked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Possui_Contas_Receber.Unchecked
    ' Fades from 1 to 0 and passes Terminou_Esconder as the callback, which collapses the section
    ' afterwards.
    JaltaRio_Funcoes.Opacidade.Animar_Opacidade(Contas_Receber_Vencimento, 1, 0, 150, 0, AddressOf Terminou_Esconder, True)
  End Sub


  ''' <summary>
  ''' Seeds the lookup with the field's current text and passes the field itself as the target of
  ''' the selection. The branch and client-class handlers below use the same call shape.
  ''' </summary>
  Private Sub Interesse_Clicou_Lupa(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Interesse.Clicou_Lupa
    Tela_Pai.Controlador_MalaDireta_Selecao.Detalhe_Grupo_Interesse.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Grupos de Mala Direta - Busca", Interesse, Nothing, Interesse.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(200, 70, 200, 70), Nothing, False, False, Nothing, Nothing, 0, True, True, True, "")
  End Sub
  Private Sub Classe_Cli_Clicou_Lupa(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Classe_Cli.Clicou_Lupa
    Tela_Pai.Controlador_MalaDireta_Selecao.Detalhe_Classe_Cli_For.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Classes de Clientes - Busca", Classe_Cli, Nothing, Classe_Cli.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(200, 70, 200, 70), Nothing, False, False, Nothing, Nothing, 0, True, True, True, "")
  End Sub
  Private Sub Filial_Clicou_Lupa(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Filial.Clicou_Lupa
    Tela_Pai.Controlador_MalaDireta_Selecao.Detalhe_Filial.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Filiais - Busca", Filial, Nothing, Filial.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(200, 70, 200, 70), Nothing, False, False, Nothing, Nothing, 0, True, True, True, "")
  End Sub
  Private Sub Vendedor_Clicou_Lupa(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Vendedor.Clicou_Lupa
    ' Builds a generic employee search with three template names. The selected template later
    ' decides whether photos are searched.
    Dim _Tela_Bsca As New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários - Busca", New String() {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"})
    With _Tela_Bsca.Controlador.Controlador_Filtro
      .Limpar_Propriedades()
      .Todos_Ativo_Inativo = False
      .Todos_Vendedor_Tecnico = False
      .Vendedor_Tecnico = False
      .Vendedor = True
      .Ativo = True
      .Registros_Pagina = 3
    End With
    AddHandler _Tela_Bsca.Alterou_Template, Sub(send, Nome_Template)
                                              ' Photos are fetched only while the complete
                                              ' template is active.
                                              _Tela_Bsca.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_Funcionarios")
                                            End Sub
    AddHandler _Tela_Bsca.Terminou_Pesquisa, Sub(Cancelado As Boolean, Entidade_Selecionada As Funcionarios)
                                               ' A cancelled search sets the key to 0, which clears
                                               ' the salesperson choice.
                                               If Cancelado Then
                                                 Tela_Pai.Controlador_MalaDireta_Selecao.Detalhe_Vendedor.Valor_Chave = 0
                                                 Exit Sub
                                               End If
                                               ' The key, description and save value are assigned
                                               ' while Desabilita_Buscas is True, then searches are
                                               ' re-enabled. The employee's Codigo becomes the key
                                               ' and its Ordem becomes the saved value.
                                               Tela_Pai.Controlador_MalaDireta_Selecao.Detalhe_Vendedor.Desabilita_Buscas = True
                                               Tela_Pai.Controlador_MalaDireta_Selecao.Detalhe_Vendedor.Valor_Chave = Entidade_Selecionada.Codigo
                                               Tela_Pai.Controlador_MalaDireta_Selecao.Detalhe_Vendedor.Valor_Detalhe = Entidade_Selecionada.Apelido
                                               Tela_Pai.Controlador_MalaDireta_Selecao.Detalhe_Vendedor.Valor_Salvar = Entidade_Selecionada.Ordem
                                               Tela_Pai.Controlador_MalaDireta_Selecao.Detalhe_Vendedor.Desabilita_Buscas = False
                                             End Sub
    _Tela_Bsca.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Vendedor, Vendedor.Text, New Thickness(200, 70, 200, 70), Vendedor, False)
  End Sub

  Private Janela_Ajuda_Filtros_Basicos As Ajuda_Filtros_Basicos_MalaDireta_Email
  Private Sub B_Ajuda_Filtros_Basicos_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Filtros_Basicos.MouseUp
    ' A new popup is created only when none exists or the previous one is closing, so repeated
    ' clicks do not stack popups.
    If Janela_Ajuda_Filtros_Basicos Is Nothing OrElse Janela_Ajuda_Filtros_Basicos.Situacao = JaltaRioPopup_Situacao.Fechando Then
      Janela_Ajuda_Filtros_Basicos = New Ajuda_Filtros_Basicos_MalaDireta_Email
      Janela_Ajuda_Filtros_Basicos.Mostrar(Me, Me.B_Ajuda_Filtros_Basicos)
    End If
  End Sub


  Private Janela_Ajuda_Filtros_Avancados As Ajuda_Filtros_Avancados_MalaDireta_Email
  Private Sub B_Ajuda_Filtros_Avancados_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Filtros_Avancados.MouseUp
    ' Follows the same reuse rule as the basic-filters help popup.
    If Janela_Ajuda_Filtros_Avancados Is Nothing OrElse Janela_Ajuda_Filtros_Avancados.Situacao = JaltaRioPopup_Situacao.Fechando Then
      Janela_Ajuda_Filtros_Avancados = New Ajuda_Filtros_Avancados_MalaDireta_Email
      Janela_Ajuda_Filtros_Avancados.Mostrar(Me, Me.B_Ajuda_Filtros_Avancados)
    End If
  End Sub

  Private Sub Cidade_Clicou_Lupa(ByVal sender As System.Object, ByVal e As Clicou_LupaEventArgs) Handles Cidade.Clicou_Lupa
    ' The click does nothing unless the corporate security flag is enabled.
    If Not S9_Ambiente.Ambiente.Seguranca.Habilita_Corporate Then Exit Sub

    ' The filter drops cities with Ordem of 0 or less and cities with an empty name. The margins
    ' work out to 200 horizontally ((1024-624)/2) and 50 vertically ((768-668)/2). The state field
    ' is also passed to the search.
    _Busca_Cidades = New S9_Utilitarios_Dados.Tela_Busca_Basicos(Of S9_Classe_Dados.Cidades, S9_Classe_Dados.Cidades)(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Cidades - Busca", Me.Estado, , Me.Cidade.Text, , Function(F) F.Ordem > 0 AndAlso F.Cidade <> "",
                                                                                                                        New String() {"Cidade", "UF", "Ordem"}, "Cidade", New String() {"Cidade", "Estado"}, {300, 100}, New Thickness((1024 - 624) / 2, (768 - 668) / 2, (1024 - 624) / 2, (768 - 668) / 2), Me.Cidade)
  End Sub


  Private Sub Colar_Area_Transf_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Colar_Area_Transf.Checked
    ' Checking either option unchecks the other. Setting IsChecked to False raises Unchecked, not
    ' Checked, so the two handlers do not loop. Unchecking one option does not recheck the other.
    Colar_Area_Transf_Virgula.IsChecked = Not Colar_Area_Transf.IsChecked
  End Sub
  Private Sub Colar_Area_Transf_Virgula_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Colar_Area_Transf_Virgula.Checked
    Colar_Area_Transf.IsChecked = Not Colar_Area_Transf_Virgula.IsChecked
  End Sub

  Private Sub _Busca_Cidades_Selecionou_Cidade(Cidade_Selecionada As List(Of S9_Classe_Dados.Cidades)) Handles _Busca_Cidades.Selecionou_Entidade
    ' Only the first entry of the list is used. The list must hold at least one city, because
    ' First throws on an empty list.
    Tela_Pai.Controlador_MalaDireta_Selecao.Controlador_Selecao.Cidade = Cidade_Selecionada.First.Cidade
    Tela_Pai.Controlador_MalaDireta_Selecao.Controlador_Selecao.Estado = Cidade_Selecionada.First.UF
  End Sub

  Private Sub Venc_Fim_Clientes_Data_Selecionada_Changed(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Venc_Fim.Data_Selecionada_Changed
    ' When the end date changes, any error on the start date is cleared together with its warning.
    ' Nothing happens if there is no error message.
    If Not String.IsNullOrEmpty(Venc_Inicio.Mensagem_Erro) Then
      Venc_Inicio.Mensagem_Erro = ""
      Venc_Inicio.Mensagem_Atencao = ""
    End If
  End Sub

End Class
