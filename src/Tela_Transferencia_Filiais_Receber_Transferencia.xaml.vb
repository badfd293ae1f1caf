' Code-behind for the screen that receives a transfer between branches. A single lazily created
' controller is the DataContext and does the work, and the handlers here collect user input and
' report errors. The user picks a .ts9 file or searches for a saved transfer, then validates,
' loads and receives it, with a spinner covering the screen during loading and receiving. Errors
' from these steps become a dialog that returns focus to the relevant field. The supplier search
' resizes the screen (and the host window, when it is a JaltaRioJanela_Host) to the search's
' minimum size, then restores the screen's minimum size when the search ends.
Imports System.Data.Entity
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao
Imports S9_Funcoes
Imports S9_Sync.S9_Sync_Classes
Imports S9_Utilitarios_Dados

Partial Public Class ReceberTransferenciaFiliaisTela

#Region "Propriedades"
  ''' <summary>
  ''' Identifies this screen to shared services; the F1 handler passes it to
  ''' Arquivos_Ajuda.Abrir_Ajuda to open this screen's help.
  ''' </summary>
  Public ReadOnly Property Tela_Enum As Enumerador.Tela_Origem_Logs
    Get
      Return Enumerador.Tela_Origem_Logs.Transferencia_Entre_Filiais_Receber_Transferencia
    End Get
  End Property

  Private WithEvents _Pesquisa_Cliente As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Cli_For, S9_Classe_Dados.View_Cli_For_Movimento, S9_Classes.Classe_Cli_For, S9_Telas.Tela_Cli_For)
  Private _Controlador As S9_Classes.Classe_Transferencia_Entre_Filiais_Receber_Transferencia
  ''' <summary>
  ''' Created on first access, and the constructor touches it while setting DataContext, so the
  ''' bindings and every handler here share one controller instance for the life of the screen.
  ''' </summary>
  Public ReadOnly Property Controlador As Classe_Transferencia_Entre_Filiais_Receber_Transferencia
    Get
      If _Controlador Is Nothing Then
        _Controlador = New Classe_Transferencia_Entre_Filiais_Receber_Transferencia
      End If
      Return _Controlador
    End Get
  End Property

  ''' <summary>
  ''' One spinner instance is shown by Exibir_Espera_Circular and hidden by Ocultar_Espera_Circular,
  ''' so every show must be paired with a hide on the same object.
  ''' </summary>
  Private _Espera_Circular_Receber_Transferencia As New Espera_Circular
  ''' <summary>
  ''' True while the supplier search is open, so the field's LostFocus handler does not run a lookup
  ''' when focus moves into the search.
  ''' </summary>
  Private _Buscando_Cli_For As Boolean
#End Region

#Region "Construtores"
  Public Sub New()
    InitializeComponent()
    ' Bindings resolve against the controller from here on, so controls read and write its
    ' properties directly.
    DataContext = Controlador
  End Sub
#End Region

#Region "Tela"

  Private Sub MenuItem_Opcoes_Transferencia_Click(sender As Object, e As RoutedEventArgs) Handles MenuItem_Opcoes_Transferencia.Click
    ' Without the configuration permission the dialog names the current user's Apelido and the
    ' options screen is not opened.
    If Not S9_Classes.Classe_Permissoes_Telas_Configuracao.TRANSFERENCIA Then
      Call Dialogo.Exibir(Tela_Raiz_Receber_Transferencia, Tela_Em_Si_Receber_Transferencia, "Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para acessar a tela de configurações.", , , False, , Tamanhos_Dialogo_Modal.Pequeno, , , Sub() MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next)))
      Exit Sub
    End If

    ' The options screen receives this screen as its constructor argument and gets focus once it
    ' has been shown.
    Dim Tela_Configuracao As New UC_Transferencia_Filiais_Receber_Transferencia_Configuracoes(Me)
    Modulo_Animacoes.Exibir_Tela(Tela_Configuracao, Tela_Raiz_Receber_Transferencia, Tela_Em_Si_Receber_Transferencia, True, 300, , , Sub() Tela_Configuracao.MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next)))
  End Sub

  Private Sub B_Escolher_Arquivo_Click(sender As Object, e As RoutedEventArgs) Handles B_Escolher_Arquivo.Click
    Dim Arquivo As New System.Windows.Forms.OpenFileDialog With {
      .InitialDirectory = Ambiente.Sistema.StartUpPath,
      .Filter = "Arquivo Transferência Shop9 (*.ts9) | *.ts9"
    }

    ' ShowDialog returns OK or Cancel rather than None, so the empty FileName check is what
    ' decides whether a path was chosen.
    If Not Arquivo.ShowDialog() = Windows.Forms.DialogResult.None Then
      If Not Arquivo.FileName = String.Empty Then
        Caminho_Arquivo.Text = Arquivo.FileName
        ' Setting Text in code does not by itself guarantee the source property is written, so the
        ' binding is pushed now and the controller sees the chosen path at once.
        Caminho_Arquivo.GetBindingExpression(TextBox.TextProperty).UpdateSource()

        ' Clears any error left on the path field by an earlier failed step.
        Caminho_Arquivo.Mensagem_Erro = String.Empty
      End If
    End If
  End Sub

  Private Sub B_Receber_Transf_Click(sender As Object, e As RoutedEventArgs) Handles B_Receber_Transf.Click
    Receber_Transferencia()
  End Sub

#Region " Busca Transferência "

  Private Sub Buscar_Transferencia_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Buscar_Transferencia.Clicou_Lupa
    ' Opens a search over saved transfers. On a selection, the chosen movement's Ordem_Movimento
    ' is stored as the transfer detail's Valor_Salvar, and a cancel leaves the current value
    ' unchanged.
    With New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Movimento_Transferencias, S9_Classe_Dados.Movimento_Transferencia_Detalhes, S9_Classes.Classe_Transferencia_Entre_Filiais_Receber_Transferencia, Tela_Transferencia_Entre_Filiais)("Receber Transferência - Busca",
                                                                                                                                                                                                                            New String() {"Busca_Receber_Transferencia_Filiais"},
                                                                                                                                                                                                                            "Estilo_Expander_Busca_Movimento",
                                                                                                                                                                                                                            "Estilo_Borda_Externa_Movimento",
                                                                                                                                                                                                                            "Nome")
      AddHandler .Terminou_Pesquisa, Sub(Cancelado, Item_Selecionado)
                                       If Cancelado Then
                                         Exit Sub
                                       End If

                                       Controlador.Detalhes_Transferencia.Valor_Salvar = Item_Selecionado.Ordem_Movimento
                                     End Sub

      ' The text already typed in the transfer field is passed along with the field itself, and
      ' the search is placed inside the screen with the given margins.
      .Abrir_Selecao(Tela_Raiz_Receber_Transferencia, Tela_Em_Si_Receber_Transferencia, B_Receber_Transf, Buscar_Transferencia.Text, New Thickness(70, 40, 70, 40), Buscar_Transferencia)
    End With
  End Sub

  Private Sub B_Validar_Arquivo_Click(sender As Object, e As RoutedEventArgs) Handles B_Validar_Arquivo.Click
    Validar_Arquivo_Transferencia()
  End Sub

  ''' <summary>
  ''' The default focus target after an error is the receive button. A blank required
  ''' "Transferência" field instead marks the transfer search field and sends focus there.
  ''' </summary>
  Private Sub B_Carregar_Transferencia_Click(sender As Object, e As RoutedEventArgs) Handles B_Carregar_Transferencia.Click
    Dim Msg_Erro = ""
    Dim Controle_Foco As System.Windows.Controls.Control = B_Receber_Transf

    Try
      Exibir_Espera_Circular()
      ' Runs after the spinner is shown. Any exception only records its message, so the spinner is
      ' always hidden afterwards.
      Controlador.Carregar_Transferencia_Confirmacao()

    Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
      Msg_Erro = ex.Message

      Select Case ex.Nome_Campo
        Case "Transferência"
          Buscar_Transferencia.Mensagem_Erro = Msg_Erro
          Controle_Foco = Buscar_Transferencia
      End Select

    Catch ex As Exception
      Msg_Erro = ex.Message
    End Try

    ' The error dialog opens from the hide callback, so it appears only after the spinner has
    ' gone.
    Ocultar_Espera_Circular(
      Sub()
        If Msg_Erro.Length > 0 Then
          Call Dialogo.Exibir(Tela_Raiz_Receber_Transferencia, Tela_Em_Si_Receber_Transferencia, "Atenção", Msg_Erro, , , False,, Tamanhos_Dialogo_Modal.Pequeno,, Controle_Foco)
        End If
      End Sub)
  End Sub

#End Region

#Region "Key Down"

  Private Sub Tela_Transferencia_Filiais_Receber_Transferencia_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
    ' Every key is marked handled up front and Case Else clears the flag, so only F1, Escape and
    ' F5 stop here and other keys keep routing.
    e.Handled = True

    Select Case e.Key
      Case Key.F1
        Call Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)

      Case Key.Escape
        Cabecalho.Fechar()

      Case Key.F5
        If B_Limpar.IsEnabled Then
          ' Moving focus to the button first makes the field being edited lose focus and run its
          ' LostFocus handling before the fields are cleared.
          B_Limpar.Focus()
          B_Limpar_Click()
        End If

      Case Else
        e.Handled = False
    End Select
  End Sub

#End Region

#Region "Operação de Entrada"

  Private Sub Operacao_Entrada_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Operacao_Entrada_Busca.Clicou_Lupa
    ' Delegates the choice of the entry operation to the controller's detail object, seeding the
    ' search with the text typed in the field.
    Controlador.Detalhe_Operacao_Entrada.Selecionar(Tela_Raiz_Receber_Transferencia, Tela_Em_Si_Receber_Transferencia,
                                                    "Operações de Entrada - Busca",
                                                    B_Validar_Arquivo,,
                                                    Operacao_Entrada_Busca.Text,,,,
                                                    "Nome",,,,
                                                    Operacao_Entrada_Busca)
  End Sub

#End Region

#Region " Funções Gerais "

  ''' <summary>
  ''' Clears through the controller, which the bindings reflect, then puts focus back on the first
  ''' field, as the first load does.
  ''' </summary>
  Private Sub Limpar_Campos()
    Controlador.Limpar_Campos()
    Tipo_Transferencia.Focus()
  End Sub

  Private Async Sub Validar_Arquivo_Transferencia()
    Dim Msg_Erro = ""
    Dim Controle_Foco As System.Windows.Controls.Control

    Try
      ' Runs with no spinner and passes the products grid's Dispatcher to the controller, so the
      ' dialog below opens straight away when a message was recorded.
      Controlador.Validar_Itens_Arquivo_Transferencia(Grid_Produtos.Dispatcher)

    Catch ex As Exception
      Msg_Erro = ex.Message
      Controle_Foco = B_Validar_Arquivo
    End Try

    If Msg_Erro.Length > 0 Then
      Call Dialogo.Exibir(Tela_Raiz_Receber_Transferencia, Tela_Em_Si_Receber_Transferencia, "Atenção", Msg_Erro, , , False,, Tamanhos_Dialogo_Modal.Pequeno,, Controle_Foco)
    End If
  End Sub

  ''' <summary>
  ''' Same error pattern as loading, but the default focus target is the transfer search field,
  ''' which a blank "Transferência" error also selects and marks.
  ''' </summary>
  Private Async Sub Receber_Transferencia()
    Dim Msg_Erro = ""
    Dim Controle_Foco As System.Windows.Controls.Control = Buscar_Transferencia

    Try
      Exibir_Espera_Circular()
      ' The screen's own Dispatcher is handed to the controller for the receive step.
      Controlador.Receber_Transferencia(Dispatcher)

    Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
      Msg_Erro = ex.Message

      Select Case ex.Nome_Campo
        Case "Transferência"
          Buscar_Transferencia.Mensagem_Erro = Msg_Erro
          Controle_Foco = Buscar_Transferencia
      End Select

    Catch ex As Exception
      Msg_Erro = ex.Message
    End Try

    Ocultar_Espera_Circular(
      Sub()
        If Msg_Erro.Length > 0 Then
          Call Dialogo.Exibir(Tela_Raiz_Receber_Transferencia, Tela_Em_Si_Receber_Transferencia, "Atenção", Msg_Erro, , , False,, Tamanhos_Dialogo_Modal.Pequeno,, Controle_Foco)
        End If
      End Sub)
  End Sub

  Private Sub Exibir_Espera_Circular()
    Call Modulo_Animacoes.Exibir_Tela(_Espera_Circular_Receber_Transferencia, Tela_Raiz_Receber_Transferencia, Tela_Em_Si_Receber_Transferencia)
  End Sub

  Private Sub Ocultar_Espera_Circular(Callback As Animacoes.Opacidade_CallBack)
    ' Passing the callback through lets callers run code only after the spinner's hide animation
    ' ends.
    Call Modulo_Animacoes.Ocultar_Tela(_Espera_Circular_Receber_Transferencia, Callback:=Callback)
  End Sub

  Private Sub Tela_Transferencia_Filiais_Receber_Transferencia_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
    ' Loaded can fire again whenever the screen is put back into the visual tree. The per-instance
    ' Static flag keeps initial focus from being reset after the first time.
    Static _telaCarregada As Boolean
    If _telaCarregada Then Exit Sub
    _telaCarregada = True

    Tipo_Transferencia.Focus()
  End Sub

  Private Sub B_Limpar_Click() Handles B_Limpar.Click
    Limpar_Campos()
  End Sub

  ''' <summary>
  ''' After a sort, template columns get a cell template that highlights the part being sorted by.
  ''' Matching is on the header text and the sort path strings, so renaming either leaves the old
  ''' template in place.
  ''' </summary>
  Private Sub Grid_Produtos_Alterou_Ordenacao(coluna As Object, e As Alterou_OrdenacaoEventArgs) Handles Grid_Produtos.Alterou_Ordenacao
    If Not TypeOf e.Coluna Is JaltaRioDataGridColuna_Template Then
      Exit Sub
    End If

    Dim Coluna_Padrao_Detalhes As JaltaRioDataGridColuna_Template = DirectCast(e.Coluna, JaltaRioDataGridColuna_Template)

    Select Case Coluna_Padrao_Detalhes.Header
      Case "Produto"
        ' For example, sorting "Produto" by "Linha_Banco_Dados.Codigo" picks
        ' Template_Produto_Destaque_Codigo, and any other sort path on that column picks the name
        ' template. FindResource throws if a key is missing from the resources.
        If e.SortMemberPath = "Linha_Banco_Dados.Codigo" Then
          Coluna_Padrao_Detalhes.CellTemplate = FindResource("Template_Produto_Destaque_Codigo")
        Else
          Coluna_Padrao_Detalhes.CellTemplate = FindResource("Template_Produto_Destaque_Nome")
        End If

      Case "Tamanho"
        If e.SortMemberPath = "Codigo_Tamanho" Then
          Coluna_Padrao_Detalhes.CellTemplate = FindResource("Template_Tamanho_Destaque_Codigo")
        Else
          Coluna_Padrao_Detalhes.CellTemplate = FindResource("Template_Tamanho_Destaque_Nome")
        End If

      Case "Cor"
        If e.SortMemberPath = "Codigo_Cor" Then
          Coluna_Padrao_Detalhes.CellTemplate = FindResource("Template_Cor_Destaque_Codigo")
        Else
          Coluna_Padrao_Detalhes.CellTemplate = FindResource("Template_Cor_Destaque_Nome")
        End If

      Case "Edição"
        If e.SortMemberPath = "Codigo_Edicao" Then
          Coluna_Padrao_Detalhes.CellTemplate = FindResource("Template_Edicao_Destaque_Codigo")
        Else
          Coluna_Padrao_Detalhes.CellTemplate = FindResource("Template_Edicao_Destaque_Nome")
        End If
    End Select
  End Sub

#End Region

#End Region

#Region " Cliente Destino "

  Private Sub Cliente_Para_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Cliente_Para_Busca.Clicou_Lupa
    ' A new search instance is built on each click, with three layouts and a supplier filter view.
    ' Its Terminou_Pesquisa event is handled through the WithEvents field.
    _Pesquisa_Cliente = New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Cli_For, S9_Classe_Dados.View_Cli_For_Movimento, S9_Classes.Classe_Cli_For, S9_Telas.Tela_Cli_For)("Fornecedores - Busca",
                                                         New String() {"Busca_Simples_CliFor",
                                                                       "Busca_Media_CliFor",
                                                                       "Busca_Completa_CliFor"},
                                                         "Estilo_Expander_Busca_Movimento",
                                                         "Estilo_Borda_Externa_Movimento",
                                                         "Nome",
                                                         New CustomerSupplierSearchFilterView, , , , , , , , , , , , , New Classe_Cli_For_Movimento)

    ' The filter is replaced before it is configured, so this search lists only active suppliers
    ' and excludes every other party type.
    _Pesquisa_Cliente.Controlador.Controlador_Filtro = New Classe_Configuracoes_Filtros_Cli_For(False, "Cli_For")
    With _Pesquisa_Cliente.Controlador.Controlador_Filtro
      .Tipo_Cliente = False
      .Tipo_Comissionado = False
      .Tipo_Outros = False
      .Tipo_Revendedor = False
      .Tipo_Fornecedor = True
      .Tipo_Funcionario = False
      .Todos_Ativo_Inativo = False
      .Ativo = True
    End With

    _Buscando_Cli_For = True
    ' Photos are searched only in the "Busca_Completa_CliFor" layout. They are set for the
    ' starting layout and updated whenever the user switches layouts.
    AddHandler _Pesquisa_Cliente.Alterou_Template, Sub(send, Nome_Template) _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = If(Nome_Template = "Busca_Completa_CliFor", True, False)
    _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = If(_Pesquisa_Cliente.Layout_Inicial = "Busca_Completa_CliFor", True, False)

    ' Looked up once and captured by both animation callbacks below.
    Dim Janela = Arvore_Visual.Localiza_Visual_Parent(Of Window)(Me)
    Dim Elemento As FrameworkElement = Me

    ' The screen is resized to the search's minimum size before it opens. The host window is
    ' resized only when it is a JaltaRioJanela_Host.
    Call Animar_Altura(Elemento,
                       Altura_Inicial:=Elemento.ActualHeight,
                       Altura_Final:=_Pesquisa_Cliente.Altura_Minima,
                       CallBack:=Sub()
                                   Elemento.Height = _Pesquisa_Cliente.Altura_Minima
                                   If TypeOf Janela Is JaltaRioJanela_Host Then
                                     Janela.Width = _Pesquisa_Cliente.Largura_Minima
                                   End If
                                 End Sub)

    ' The height and width animations are started together. The search is opened, at opacity 0 and
    ' then shown with Exibir(100), only in the width animation's callback, after the screen has
    ' reached the search's minimum width.
    Call Animar_Largura(Elemento,
                        Largura_Inicial:=Elemento.ActualWidth,
                        Largura_Final:=_Pesquisa_Cliente.Largura_Minima,
                        CallBack:=Sub()
                                    _Pesquisa_Cliente.Opacity = 0
                                    _Pesquisa_Cliente.Abrir_Selecao(Tela_Raiz_Receber_Transferencia, Tela_Em_Si_Receber_Transferencia, B_Receber_Transf, Cliente_Para_Busca.Text, New Thickness(10, 40, 10, 10), Cliente_Para_Busca)
                                    _Pesquisa_Cliente.Exibir(100)
                                    Elemento.Width = _Pesquisa_Cliente.Largura_Minima
                                    If TypeOf Janela Is JaltaRioJanela_Host Then
                                      Janela.Height = _Pesquisa_Cliente.Altura_Minima
                                    End If
                                  End Sub)
  End Sub


  Private Sub _Pesquisa_Cliente_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As View_Cli_For_Movimento) Handles _Pesquisa_Cliente.Terminou_Pesquisa
    Const DURACAO_RETORNO_ANIMACAO As Decimal = 100
    ' Cleared first so that the field's LostFocus handling resumes once the search has closed.
    _Buscando_Cli_For = False

    Dim Janela = Arvore_Visual.Localiza_Visual_Parent(Of Window)(Me)
    Dim Elemento As FrameworkElement = Me

    ' Height and width animate back over 100 to the root element's MinHeight and MinWidth, and the
    ' callbacks also set the final values on the screen and, for a JaltaRioJanela_Host, on the
    ' window.
    Call Animar_Altura(Elemento,
                       Altura_Inicial:=Elemento.ActualHeight,
                       Altura_Final:=Tela_Raiz_Receber_Transferencia.MinHeight,
                       Duracao:=CInt(DURACAO_RETORNO_ANIMACAO),
                       CallBack:=Sub()
                                   Elemento.Height = Tela_Raiz_Receber_Transferencia.MinHeight
                                   If TypeOf Janela Is JaltaRioJanela_Host Then
                                     Janela.Height = Tela_Raiz_Receber_Transferencia.MinHeight
                                   End If
                                 End Sub, _redimensionar:=True)


    Call Animar_Largura(Elemento,
                        Largura_Inicial:=Elemento.ActualWidth,
                        Largura_Final:=Tela_Raiz_Receber_Transferencia.MinWidth,
                        Duracao:=CInt(DURACAO_RETORNO_ANIMACAO),
                        CallBack:=Sub()
                                    Elemento.Width = Tela_Raiz_Receber_Transferencia.MinWidth
                                    If TypeOf Janela Is JaltaRioJanela_Host Then
                                      Janela.Width = Tela_Raiz_Receber_Transferencia.MinWidth
                                    End If
                                  End Sub, _redimensionar:=True)

    ' A cancelled search or one with no selection clears the supplier's order, code and name
    ' rather than keeping the previous supplier.
    If Cancelado OrElse Entidade_Selecionada Is Nothing Then
      Controlador.Controlador_Transferencia.Ordem_Cli_For = 0
      Controlador.Controlador_Transferencia.Codigo_Cli_For = 0
      Controlador.Controlador_Transferencia.Nome_Cli_For = String.Empty
      Exit Sub
    End If

    ' Positions the supplier controller on the chosen code before the order, code and name are
    ' copied from the selected view row.
    Controlador.Controlador_Transferencia.Controlador_Cli_For.Acha1_Movimento_Codigo(Entidade_Selecionada.Codigo)
    Controlador.Controlador_Transferencia.Ordem_Cli_For = Entidade_Selecionada.Ordem
    Controlador.Controlador_Transferencia.Codigo_Cli_For = Entidade_Selecionada.Codigo
    Controlador.Controlador_Transferencia.Nome_Cli_For = Entidade_Selecionada.Nome
  End Sub

  Private Sub Cliente_Para_Busca_LostFocus(sender As Object, e As RoutedEventArgs) Handles Cliente_Para_Busca.LostFocus
    ' Skipped while the supplier search is open, since focus moving into the search also raises
    ' this event.
    If _Buscando_Cli_For Then Exit Sub

    ' Text that is not a number cannot be a supplier code, so order and code are zeroed before the
    ' binding is pushed.
    If IsNumeric(Cliente_Para_Busca.Text) = False Then
      Controlador.Controlador_Transferencia.Ordem_Cli_For = 0
      Controlador.Controlador_Transferencia.Codigo_Cli_For = 0
    End If

    Call Cliente_Para_Busca.GetBindingExpression(TextBox.TextProperty).UpdateSource()

    ' A lookup runs only when the loaded supplier row's code differs from Codigo_Cli_For after the
    ' binding update. Zeroing the order forces Seta_Cliente to look up by code: a typed 15 with
    ' row code 12 calls Seta_Cliente(0, 15).
    If Controlador.Controlador_Transferencia.Controlador_Cli_For.Linha.Codigo <> Controlador.Controlador_Transferencia.Codigo_Cli_For Then
      Controlador.Controlador_Transferencia.Ordem_Cli_For = 0
      Seta_Cliente(Controlador.Controlador_Transferencia.Ordem_Cli_For, Controlador.Controlador_Transferencia.Codigo_Cli_For)
    End If
  End Sub

  ''' <summary>
  ''' With both arguments zero the supplier controller starts a new row. With order zero the lookup
  ''' is by code, otherwise by order, and a failed lookup also starts a new row.
  ''' </summary>
  Public Sub Seta_Cliente(Ordem As Int64, Codigo As Int64)
    If Ordem = 0 AndAlso Codigo = 0 Then
      Controlador.Controlador_Transferencia.Controlador_Cli_For.Nova_Linha
      Controlador.Controlador_Transferencia.Ordem_Cli_For = 0
      Controlador.Controlador_Transferencia.Codigo_Cli_For = 0
      Controlador.Controlador_Transferencia.Nome_Cli_For = String.Empty
      GoTo FIM
    End If

    If Ordem = 0 Then
      If Controlador.Controlador_Transferencia.Controlador_Cli_For.Acha1_Movimento_Codigo(Codigo) = False Then
        Controlador.Controlador_Transferencia.Controlador_Cli_For.Nova_Linha()
        Controlador.Controlador_Transferencia.Ordem_Cli_For = 0
        Controlador.Controlador_Transferencia.Codigo_Cli_For = 0
        Controlador.Controlador_Transferencia.Nome_Cli_For = String.Empty

      End If
    Else
      If Controlador.Controlador_Transferencia.Controlador_Cli_For.Acha1_Movimento_Ordem(Ordem) = False Then
        Controlador.Controlador_Transferencia.Controlador_Cli_For.Nova_Linha()
        Controlador.Controlador_Transferencia.Ordem_Cli_For = 0
        Controlador.Controlador_Transferencia.Codigo_Cli_For = 0
        Controlador.Controlador_Transferencia.Nome_Cli_For = String.Empty

      End If
    End If

FIM:
    ' Whichever branch ran, the final order, code and name come from the controller's current row,
    ' so after a failed lookup they are the new row's values.
    Controlador.Controlador_Transferencia.Ordem_Cli_For = Controlador.Controlador_Transferencia.Controlador_Cli_For.Linha.Ordem
    Controlador.Controlador_Transferencia.Codigo_Cli_For = Controlador.Controlador_Transferencia.Controlador_Cli_For.Linha.Codigo
    Controlador.Controlador_Transferencia.Nome_Cli_For = Controlador.Controlador_Transferencia.Controlador_Cli_For.Linha.Nome
  End Sub
#End Region

End Class
