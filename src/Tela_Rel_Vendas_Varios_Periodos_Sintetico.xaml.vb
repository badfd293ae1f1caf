' Code-behind for a screen that collects a branch, a customer, a salesperson and up to six date
' intervals, then prints a sales report from them. The screen binds to Controlador. Magnifier
' clicks open searches, and their results are written into the controller's detail objects. The
' customer and salesperson searches first grow the screen to the search's minimum size, and their
' Terminou_Pesquisa handlers shrink it back to Tela_Raiz's minimum size. Printing runs
' Controlador.Pesquisar_Vendas, which can throw validation errors; the report itself is opened
' only when the controller raises Pesquisa_Concluida.
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports JaltaRioControls
Imports System.Windows.Controls
Imports System.Windows
Imports System.Windows.Input
Imports S9_Ambiente
Imports S9_Excecao
Imports Log = S9_Classe_Dados.Util.Log

Public Class Tela_Rel_Vendas_Varios_Periodos_Sintetico

  ''' <summary>
  ''' Holds the state the screen edits, including Lista_Datas and the Detalhe_* objects. WithEvents
  ''' lets Controlador_Pesquisa_Concluida attach to it.
  ''' </summary>
  Public WithEvents Controlador As New S9_Classes.Classe_Vendas_Varios_Periodos_Sintetico_Relatorio
  ''' <summary>
  ''' Filled with a new confirmation dialog on each B_Apagar_Datas click. WithEvents makes its
  ''' Dialogo_Concluido reach the removal handler below.
  ''' </summary>
  Private WithEvents _Dlg_Apagar_Filiais As Dialogo
  ''' <summary>
  ''' Replaced on every magnifier click. Because the field is WithEvents, Terminou_Pesquisa is
  ''' always wired to the latest instance.
  ''' </summary>
  Private WithEvents _Pesquisa_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)
  Private WithEvents _Pesquisa_Vendedores As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)

  Sub New()
    InitializeComponent()
    ' Set after InitializeComponent so that the XAML bindings resolve against the controller.
    DataContext = Controlador
  End Sub

  Private Sub Text_Filial_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Filial.Clicou_Lupa
    ' Branch lookup is delegated to the controller's Detalhe_Filial with the field's current text.
    ' Unlike the customer and salesperson lookups, the screen is not resized here.
    Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Text_Cliente, Nothing, Text_Filial.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Text_Filial, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
  End Sub

  Private Sub Text_Cliente_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Cliente.Clicou_Lupa
    Dim JanelaResponsavel As Window
    Dim Elemento As FrameworkElement

    ' A new search is built with three layout templates: simple, medium and complete.
    _Pesquisa_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Clientes - Busca", {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New CustomerSupplierSearchFilterView, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Todas, New Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)

    ' Photo search stays on only while the complete layout is shown. This handler tracks template
    ' switches, and the next statement sets the starting state.
    AddHandler _Pesquisa_Cliente.Alterou_Template,
     Sub(send As Object, Nome_Template As String)
       _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")
     End Sub

    _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = (_Pesquisa_Cliente.Layout_Inicial = "Busca_Completa_CliFor")

    ' The filter is cleared first so values from an earlier search don't carry over. It is then
    ' restricted to active customers only, with 3 records per page.
    With _Pesquisa_Cliente.Controlador.Controlador_Filtro
      .Limpar_Propriedades()
      .Tipo_Cliente = True
      .Tipo_Comissionado = False
      .Tipo_Outros = False
      .Tipo_Revendedor = False
      .Tipo_Fornecedor = False
      .Tipo_Funcionario = False
      .Todos_Ativo_Inativo = False
      .Ativo = True
      .Registros_Pagina = 3
    End With

    ' Captured into locals so the animation completion lambdas below can use them after this
    ' method returns.
    JanelaResponsavel = Janela_Responsavel
    Elemento = Me

    ' Height is animated first to the search's minimum, and its completion fixes the final height
    ' and sizes a JaltaRioJanela_Host window. The width animation's completion opens the search at
    ' opacity 0 and fades it in, so it only appears once the screen has its new size.
    Animar_Altura(Elemento, CInt(Elemento.ActualHeight), CInt(_Pesquisa_Cliente.Altura_Minima), Nothing, 100, 0,
      Sub()
        Elemento.Height = _Pesquisa_Cliente.Altura_Minima
        If TypeOf JanelaResponsavel Is JaltaRioJanela_Host Then
          JanelaResponsavel.Width = _Pesquisa_Cliente.Largura_Minima
        End If
      End Sub, False)

    Animar_Largura(Elemento, CInt(Elemento.ActualWidth), CInt(_Pesquisa_Cliente.Largura_Minima), Nothing, 100, 0,
      Sub()
        _Pesquisa_Cliente.Opacity = 0
        _Pesquisa_Cliente.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Text_Vendedor, Text_Cliente.Text, New Thickness(10, 50, 10, 50), Text_Cliente, False, True, True, True, True)
        JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(_Pesquisa_Cliente, 100, 0, Nothing, True)
        Elemento.Width = _Pesquisa_Cliente.Largura_Minima
        If TypeOf JanelaResponsavel Is JaltaRioJanela_Host Then
          JanelaResponsavel.Height = _Pesquisa_Cliente.Altura_Minima
        End If
      End Sub, False)

  End Sub

  Private Sub Text_Vendedor_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Vendedor.Clicou_Lupa
    Dim JanelaResponsavel As Window
    Dim Elemento As FrameworkElement

    ' Same flow as the customer search, with three differences: the filter is not cleared, photo
    ' search starts unset, and a fixed size is used as the animation target.
    _Pesquisa_Vendedores = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários  - Busca", {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New Tela_Funcionarios_Busca_Filtro, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Todas, New Classe_Funcionarios(False, False), Nothing, Nothing, "", Nothing)
    AddHandler _Pesquisa_Vendedores.Alterou_Template,
      Sub(send As Object, Nome_Template As String)
        _Pesquisa_Vendedores.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_Funcionarios")
      End Sub

    With _Pesquisa_Vendedores.Controlador.Controlador_Filtro

      .Tecnico = False
      .Vendedor_Tecnico = False
      .Vendedor = False
      .Todos_Vendedor_Tecnico = True
      .Registros_Pagina = 3

    End With

    ' These fixed minimums of 532 by 908 are the targets of both animations below, in place of the
    ' search's own Altura_Minima and Largura_Minima.
    _Pesquisa_Vendedores.MinHeight = 532
    _Pesquisa_Vendedores.MinWidth = 908

    JanelaResponsavel = Janela_Responsavel
    Elemento = Me

    Animar_Altura(Elemento, CInt(Elemento.ActualHeight), CInt(_Pesquisa_Vendedores.MinHeight), Nothing, 100, 0,
      Sub()
        Elemento.Height = _Pesquisa_Vendedores.MinHeight
        If TypeOf JanelaResponsavel Is JaltaRioJanela_Host Then
          JanelaResponsavel.Width = _Pesquisa_Vendedores.MinWidth
        End If
      End Sub, False)

    Animar_Largura(Elemento, CInt(Elemento.ActualWidth), CInt(_Pesquisa_Vendedores.MinWidth), Nothing, 100, 0,
      Sub()
        _Pesquisa_Vendedores.Opacity = 0
        _Pesquisa_Vendedores.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, B_Adicionar_Data, Text_Vendedor.Text, New Thickness(10, 50, 10, 50), Text_Vendedor, False, True, True, True, True)
        JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(_Pesquisa_Vendedores, 100, 0, Nothing, True)
        Elemento.Width = _Pesquisa_Vendedores.MinWidth
        If TypeOf JanelaResponsavel Is JaltaRioJanela_Host Then
          JanelaResponsavel.Height = _Pesquisa_Vendedores.MinHeight
        End If
      End Sub, False)

  End Sub

  Private Sub _Pesquisa_Cliente_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Cliente.Terminou_Pesquisa
    Dim Elemento As FrameworkElement = Me

    ' The screen is restored before the result is checked, so a cancelled or empty search still
    ' returns the layout to Tela_Raiz's minimum size.
    Animar_Altura(Elemento, CInt(Elemento.ActualHeight), CInt(Me.Tela_Raiz.MinHeight), Nothing, 100, 0, Sub() Elemento.Height = Me.Tela_Raiz.MinHeight, True)
    Animar_Largura(Elemento, CInt(Elemento.ActualWidth), CInt(Me.Tela_Raiz.MinWidth), Nothing, 100, 0, Sub() Elemento.Width = Me.Tela_Raiz.MinWidth, True)

    If Entidade_Selecionada Is Nothing Then Exit Sub
    If Cancelado Then Exit Sub

    ' Codigo becomes the key, Nome the shown detail, and Ordem the value to save.
    Controlador.Detalhe_Cli_For.Valor_Chave = Entidade_Selecionada.Codigo
    Controlador.Detalhe_Cli_For.Valor_Detalhe = Entidade_Selecionada.Nome
    Controlador.Detalhe_Cli_For.Valor_Salvar = Entidade_Selecionada.Ordem

  End Sub

  Private Sub _Pesquisa_Vendedores_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Vendedores.Terminou_Pesquisa
    Dim Elemento As FrameworkElement = Me

    Animar_Altura(Elemento, CInt(Elemento.ActualHeight), CInt(Me.Tela_Raiz.MinHeight), Nothing, 100, 0, Sub() Elemento.Height = Me.Tela_Raiz.MinHeight, True)
    Animar_Largura(Elemento, CInt(Elemento.ActualWidth), CInt(Me.Tela_Raiz.MinWidth), Nothing, 100, 0, Sub() Elemento.Width = Me.Tela_Raiz.MinWidth, True)

    If Cancelado Then Exit Sub
    If Entidade_Selecionada Is Nothing Then Exit Sub

    ' All three values are assigned while Desabilita_Buscas is True, and it is reset afterwards.
    ' New assignments to Detalhe_Vendedor1 belong inside this bracket.
    Controlador.Detalhe_Vendedor1.Desabilita_Buscas = True
    Controlador.Detalhe_Vendedor1.Valor_Salvar = Entidade_Selecionada.Ordem
    Controlador.Detalhe_Vendedor1.Valor_Chave = Entidade_Selecionada.Codigo
    Controlador.Detalhe_Vendedor1.Valor_Detalhe = Entidade_Selecionada.Apelido
    Controlador.Detalhe_Vendedor1.Desabilita_Buscas = False

  End Sub

  Private Sub btnImprimir_Click() Handles B_Imprimir.Click
    Dim Controle_Foco As Object = B_Imprimir
    Dim Mensagem As String

    Try

      ' Validation happens inside Pesquisar_Vendas, which throws the exceptions caught below. The
      ' log entry is written only when it returns normally.
      Controlador.Pesquisar_Vendas()

      Mensagem = "Imprimiu relatório"

      Log.Log.Escrever(Log.Enum.Modulo.Movimento, Log.Enum.Telas.Relatorio_Venda_Por_Periodo_Sintetico_Vendas_Varios_Periodos, Log.Enum.Acao_INTERMEDIARIO.Imprimir, Mensagem)

    Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Incorreto
      ' Only "Filial Acesso" moves focus and sets an inline error on Text_Filial. Any other field
      ' name leaves focus on B_Imprimir, the starting value of Controle_Foco.
      Select Case ex.Nome_Campo
        Case "Filial Acesso"
          Controle_Foco = Text_Filial
          Text_Filial.Mensagem_Erro = ex.Message
      End Select

      Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Foco_Erro:=Controle_Foco, Tamanho:=Tamanhos_Dialogo_Modal.Pequeno)

    Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
      ' A blank "Datas" field sends focus to B_Adicionar_Data so the user can add an interval.
      Select Case ex.Nome_Campo
        Case "Datas"
          Controle_Foco = B_Adicionar_Data
      End Select

      Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Foco_Erro:=Controle_Foco, Tamanho:=Tamanhos_Dialogo_Modal.Pequeno)

    Catch ex As S9_Excecao.Excecoes.Permissao.Relatorio_Exclusivo_Corporate
      Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Foco_Erro:=Controle_Foco, Tamanho:=Tamanhos_Dialogo_Modal.Pequeno)

    Catch ex As Exception
      ' Any other failure is shown under the title "Erro" instead of "Atenção". Because the
      ' specific catches come first, validation errors never reach this branch.
      Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Foco_Erro:=Controle_Foco, Tamanho:=Tamanhos_Dialogo_Modal.Pequeno)

    End Try

  End Sub

  Private Sub Tela_Rel_Vendas_Varios_Periodos_Sintetico_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown

    ' Handled is set up front and cleared again for every key except Ctrl+P and Escape. A plain P
    ' therefore keeps routing, while Ctrl+P does not.
    e.Handled = True

    Dim Controlando As Boolean = ((Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control)

    Select Case e.Key
      Case Key.P
        If Controlando Then
          ' Printing from the keyboard follows the button's enabled state, so Ctrl+P does nothing
          ' while B_Imprimir is disabled.
          If B_Imprimir.IsEnabled Then btnImprimir_Click()
        Else
          e.Handled = False
        End If

      Case Key.Escape

        Cabecalho.Fechar()

      Case Else
        e.Handled = False
    End Select

  End Sub

  Private Sub Controlador_Pesquisa_Concluida() Handles Controlador.Pesquisa_Concluida
    Dim Espera_Circular_UC As New Espera_Circular

    ' A wait indicator is shown first. Its callback uses Task.Run only to queue a dispatcher call,
    ' so the report opens on the UI thread after the indicator is up, with Retorno_Foco set to
    ' B_Imprimir beforehand.
    Exibir_Tela(Espera_Circular_UC, Tela_Raiz, Tela_Em_Si, False, 100, 0, True,
      Async Sub()
        Await Task.Run(Sub()
                         Dispatcher.BeginInvoke(New UiCallback(Sub()
                                                                 Relatorio.Retorno_Foco = B_Imprimir
                                                                 Controlador.Abrir_Relatorio()
                                                               End Sub))
                       End Sub)
      End Sub, Nothing, True, Nothing)

  End Sub

  Private Sub Tela_Rel_Vendas_Varios_Periodos_Sintetico_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded

    ' A Static local keeps its value between calls. Since Loaded can fire again when the element
    ' is reattached, Text_Filial gets the initial focus only on the first load.
    Static Primeira_Vez As Boolean = True

    If Not Primeira_Vez Then Exit Sub

    Primeira_Vez = False

    Text_Filial.Focus()

  End Sub

  Private Sub B_Adicionar_Data_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Data.Click
    Dim UC_Adicionar_Datas_Multi_Periodo As UC_Adicionar_Datas_Varios_Periodos

    ' At six intervals a warning is shown instead of the add dialog.
    If Controlador.Lista_Datas.Count = 6 Then

      Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "É possível adicionar apenas 6 intervalos de datas.", Foco_Erro:=B_Adicionar_Data, Tamanho:=Tamanhos_Dialogo_Modal.Pequeno)

    Else

      UC_Adicionar_Datas_Multi_Periodo = New UC_Adicionar_Datas_Varios_Periodos

      Exibir_Tela(UC_Adicionar_Datas_Multi_Periodo, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

      AddHandler UC_Adicionar_Datas_Multi_Periodo.Fechou_Sem_Adicionar,
        Sub()

        End Sub

    End If
  End Sub

  Private Sub B_Apagar_Datas_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Datas.Click
    Dim Dlg_Apagar As Dialogo

    ' With nothing selected, building the error dialog is the whole response, and nothing is
    ' removed.
    If Lista_Datas.SelectedItems.Count = 0 Then

      Dlg_Apagar = New Dialogo(Tela_Raiz, Tela_Em_Si, "Erro", "Selecione ao menos um intervalo de data para remover.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Apagar_Datas, False, "", True, False)
      Exit Sub

    End If

    ' "Não" is the default button. The answer arrives through Dialogo_Concluido on the WithEvents
    ' field.
    _Dlg_Apagar_Filiais = New Dialogo(Tela_Raiz, Tela_Em_Si, "Remover", "Deseja realmente remover o(s) intervalo(s) de datas selecionada(s) ?", {"Sim", "Não"},
                                       {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Apagar_Datas, False, "", True, False)

  End Sub

  Private Sub _Dlg_Apagar_Permitidas_Dialogo_Concluido(Dialogo As Dialogo, e As Dialogo_Concluido_EventArgs) Handles _Dlg_Apagar_Filiais.Dialogo_Concluido
    Dim Datas_Remover As New List(Of Classe_Vendas_Por_Periodo_Relatorio_Datas)

    ' Only "Não" aborts, and any other Botao_Selecionado value goes on to remove.
    If Dialogo.Botao_Selecionado = "Não" Then Exit Sub

    ' Adiciona na lista auxiliar as datas que serão removidas
    Datas_Remover.AddRange(From A As Classe_Vendas_Por_Periodo_Relatorio_Datas In Lista_Datas.SelectedItems Select A)

    ' Remove as datas selecionadas
    For Each Data As Classe_Vendas_Por_Periodo_Relatorio_Datas In Datas_Remover
      ' The loop runs over the copied list rather than SelectedItems, so selection changes caused
      ' by Remove_Data cannot disturb it.
      Controlador.Remove_Data(Data)
    Next
  End Sub

End Class
