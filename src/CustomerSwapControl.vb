' A WPF control lets the user pick a replacement customer or supplier, or a commissioned party,
' for the parent movement screen, and reports the choice through Concluiu_Troca. A record reaches
' Cliente in one of two ways: the magnifier opens a search screen whose Terminou_Pesquisa handler
' copies the selection in, or leaving the field with a typed code makes Busca_Cliente load the
' record through the internal controller. Confirming with the button or F2 runs the checks in a
' fixed order, hides the control, then raises the event. Backing out raises it with Nothing.
' Subclasses supply the search title, the filter setup and the operation configured for the chosen
' record.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports System.ComponentModel
Imports System.Windows.Input
Imports JaltaRio_Mensagens
Imports S9_Classe_Dados
Imports S9_Telas.Consultas_S9
Imports JaltaRio_Funcoes
Imports S9_Funcoes
Imports S9_Funcoes.Dialogo
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Estilos_Controles
Imports S9_Funcoes.Enumeradores
Imports S9_Classes
Imports S9_Classe_Dados.Enumeradores
Imports S9_Ambiente

Partial Public MustInherit Class CustomerSwapControl
  Implements INotifyPropertyChanged

#Region "INotifyProperty"
  ''' <summary>
  ''' Raised only by the Cliente and Codigo setters.
  ''' </summary>
  Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
#End Region

#Region "Eventos Públicos"
  ''' <summary>
  ''' Raised only from the callback run after the control is hidden. Backing out passes Nothing for
  ''' both arguments, so a handler must test Cliente for Nothing before using it.
  ''' </summary>
  Public Event Concluiu_Troca(Cliente As View_Cli_For_Movimento, Referente_Comissionado As Boolean)
#End Region

#Region "Variaveis"
  ''' <summary>
  ''' Set once by the constructor. The control uses it for the movement controller, for the default
  ''' dialog containers and for moving focus once the control closes.
  ''' </summary>
  Private _Tela_Pai As ITela_Movimento

  Public ReadOnly Property Tela_Pai As ITela_Movimento
    Get
      Return _Tela_Pai
    End Get
  End Property

  Private ReadOnly Property Controlador_Movimento As Classe_Movimento
    Get
      Return _Tela_Pai.Controlador_Movimento
    End Get
  End Property

  ''' <summary>
  ''' Only the typed-code path uses this. Its Linha keeps the last record loaded by code, and
  ''' LostFocus compares against it so the same code is not fetched twice.
  ''' </summary>
  Private _Controlador_Interno As New Classe_Cli_For_Movimento
  Private ReadOnly Property Controlador_Interno As Classe_Cli_For_Movimento
    Get
      Return _Controlador_Interno
    End Get
  End Property

  ''' <summary>
  ''' True while the search screen is open, so the focus loss caused by opening it does not start a
  ''' lookup by code.
  ''' </summary>
  Protected _Buscando_Cliente As Boolean
  Private _Cliente As New View_Cli_For_Movimento
  Private _Codigo As String
  Protected _Referente_Comissionado As Boolean

  ''' <summary>
  ''' The setter notifies only when a new instance is assigned. The callers assign a fresh instance
  ''' first and then copy data into it, so that copy raises nothing from here.
  ''' </summary>
  Public Property Cliente As View_Cli_For_Movimento
    Get
      Return _Cliente
    End Get
    Set(value As View_Cli_For_Movimento)
      _Cliente = value
      RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Cliente"))
    End Set
  End Property

  Public Property Codigo As String
    Get
      Return _Codigo
    End Get
    Set(value As String)
      ' A code of "0" is stored as an empty string, so setting Codigo to "0" leaves the field
      ' blank.
      If value = "0" Then
        _Codigo = ""
      Else
        _Codigo = value
      End If
      RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Codigo"))
    End Set
  End Property

  ''' <summary>
  ''' These host the dialogs and the search screen and mark the grid to disable. When unset, they
  ''' are filled in on first use with the parent's Grid_Raiz and Tela_Em_Si.
  ''' </summary>
  Public Property Container As Grid
  Public Property Container_Desabilitar As Grid
#End Region

#Region "Métodos Privados"

#Region "Cliente"

  Protected MustOverride ReadOnly Property Titulo_Busca As String

  Private Sub Cliente_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles JaltaRioTextBox_Cliente.Clicou_Lupa
    ' The flag is raised before the search screen is built and opened, because opening it takes
    ' focus from the text box.
    _Buscando_Cliente = True
    _Tela_Busca_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, View_Cli_For_MovimentoBase, Classe_Cli_For, Tela_Cli_For)("" & Titulo_Busca & " - " & "Busca", {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New CustomerSupplierSearchFilterView, Nothing, Nothing, True, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, S9_Ambiente.Ambiente.Versao_Shop.Simular_Db_Shop, New Classe_Cli_For_Movimento, Nothing, Nothing, "", Nothing)

    ' Photos are searched only in the complete template. The handler keeps this in step when the
    ' user switches templates, and the next line sets it for the initial layout.
    AddHandler _Tela_Busca_Cliente.Alterou_Template, Sub(send As Object, Nome_Template As String) _Tela_Busca_Cliente.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_CliFor"
    _Tela_Busca_Cliente.Controlador.Pesquisar_Fotos = _Tela_Busca_Cliente.Layout_Inicial = "Busca_Completa_CliFor"
    ' The subclass hook runs after the search screen exists and before it opens, so it can adjust
    ' that screen's filter.
    Configura_Filtro_Cliente()

    If Container Is Nothing Then Container = _Tela_Pai.Grid_Raiz
    If Container_Desabilitar Is Nothing Then Container_Desabilitar = Tela_Em_Si

    _Tela_Busca_Cliente.Abrir_Selecao(Container, Container_Desabilitar, JaltaRioTextBox_Cliente, JaltaRioTextBox_Cliente.Text, New Thickness(30, 45, 30, 45), JaltaRioTextBox_Cliente, False, True, True, True, True)

  End Sub

  Protected WithEvents _Tela_Busca_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, View_Cli_For_MovimentoBase, Classe_Cli_For, Tela_Cli_For)

  Private Sub _Tela_Busca_Cliente_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As View_Cli_For_Movimento) Handles _Tela_Busca_Cliente.Terminou_Pesquisa
    ' Cliente is replaced before the cancel test, so cancelling leaves an empty record even though
    ' Codigo is not cleared on that path.
    _Buscando_Cliente = False
    Cliente = New View_Cli_For_Movimento

    If Cancelado Then
      JaltaRioTextBox_Cliente.Focus()
      Exit Sub
    End If

    Objetos.Transfere_Dados(Entidade_Selecionada, Cliente, Nothing, Nothing, True)
    ' Codigo is synced from the copied record so the typed-code path sees the same value.
    Codigo = Cliente.Codigo

  End Sub

  Private Sub Cliente_LostFocus(sender As Object, e As RoutedEventArgs) Handles JaltaRioTextBox_Cliente.LostFocus
    ' Focus loss that comes from opening the search screen is ignored.
    If _Buscando_Cliente Then Exit Sub

    ' Non-numeric text clears the record and the code. For example, "abc" gives Codigo "" and so
    ' Cod_Nr 0.
    If Not IsNumeric(JaltaRioTextBox_Cliente.Text) Then
      Cliente = New View_Cli_For_Movimento
      Codigo = ""
    End If

    ' Text longer than 12 characters is discarded the same way, even when it is all digits.
    If Len(JaltaRioTextBox_Cliente.Text) > 12 Then
      Cliente = New View_Cli_For_Movimento
      Codigo = ""
    End If

    Dim Cod_Nr As Long
    ' The lookup is driven by the Codigo property, not the raw text. An empty or non-numeric value
    ' becomes 0, which Busca_Cliente treats as "no record".
    If IsNumeric(Codigo) Then
      Cod_Nr = CLng(Codigo)
    Else
      Cod_Nr = 0
    End If

    ' A lookup runs only when the code differs from the last one loaded. For example, with the
    ' internal line at 0, an empty field does nothing, but typing 15 loads record 15.
    If Controlador_Interno.Linha.Codigo <> Cod_Nr Then
      Busca_Cliente(Cod_Nr)
    End If
  End Sub

  ''' <summary>
  ''' A code of 0, or a code that is not found, both leave a new blank line. The lookup passes the
  ''' movement's settings for checking overdue accounts and the number of days that counts as
  ''' overdue.
  ''' </summary>
  Public Sub Busca_Cliente(Codigo As Long)
    If Codigo = 0 Then
      Controlador_Interno.Nova_Linha()
    ElseIf Not Controlador_Interno.Acha1_Movimento_Codigo(Codigo, Nothing, Controlador_Movimento.Pesquisar_Contas_Atrasadas_Cli_For, Controlador_Movimento.Prazo_Dias_Considerar_Atraso_Contas, False) Then
      Controlador_Interno.Nova_Linha()
    End If

    ' Whatever line results, found or blank, is copied into the current Cliente, and Codigo is
    ' synced from it.
    Objetos.Transfere_Dados(Controlador_Interno.Linha, Cliente, Nothing, Nothing, False)
    Me.Codigo = Cliente.Codigo

  End Sub
#End Region

#End Region

#Region "Métodos Protegidos"

  Public Sub New(Tela_Pai As ITela_Movimento, Optional Representa_Comissionado As Boolean = False)
    InitializeComponent()
    _Tela_Pai = Tela_Pai
    _Referente_Comissionado = Representa_Comissionado
  End Sub

  Protected MustOverride Sub Configura_Filtro_Cliente()

  ''' <summary>
  ''' The check is skipped when the operation's tax regime reads as 0. Otherwise the regime must
  ''' equal the record's regime, or a dialog is shown, the message is left as the field error and
  ''' the function returns False.
  ''' </summary>
  Protected Function Validar_Regime_Tributario_Operacao(Operacao As Operacoes, Operacao_Cli_For As Boolean) As Boolean
    If Ex_Enumeradores.Ler_Item(Of Enumerador.Tipos_Regime_Tributario, String)(Operacao.CRT_Cli_For, False) <> 0 AndAlso Operacao.CRT_Cli_For <> Cliente.Regime_Tributario Then
      ' Placeholder {0} becomes "fornecedor" for incoming movements and "cliente" otherwise, and
      ' {1} becomes the regime text read from the operation.
      Dim mensagem As String = "A operação selecionada está configurada com o Regime Tributário '{1}', diferente do definido para o {0} informado. Favor corrigir."

      If Operacao_Cli_For Then
        mensagem = "Atenção, O {0} possui uma operação configurada em seu cadastro que exige o Regime Tributário {1}. Favor corrigir."
      End If

      mensagem = String.Format(mensagem, If(Controlador_Movimento.Tipo_Operacao = Enumerador.Tipos_Operacao.Entrada, "fornecedor", "cliente"), Ex_Enumeradores.Ler_Item(Of Enumerador.Tipos_Regime_Tributario, String)(Operacao.CRT_Cli_For, False))
      Dialogo.Exibir(Container, Container_Desabilitar, "Atenção", mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, JaltaRioTextBox_Cliente, Nothing, "", TextAlignment.Center, False, True, False)
      JaltaRioTextBox_Cliente.Mensagem_Erro = mensagem
      Return False
    End If
    Return True
  End Function

#End Region

#Region "Métodos Públicos"

  ''' <summary>
  ''' The checks run in order and the first failure exits: empty record, same record already in use,
  ''' blocked, tax regime on outgoing movements, and branch exclusivity. The commissioned path skips
  ''' the blocked and tax-regime checks.
  ''' </summary>
  Private Sub B_Trocar_Click() Handles B_Trocar.Click
    If Container Is Nothing Then Container = _Tela_Pai.Grid_Raiz
    If Container_Desabilitar Is Nothing Then Container_Desabilitar = Tela_Em_Si

    ' Ordem 0 means no record was loaded, which covers both blank and unknown codes after
    ' Busca_Cliente.
    If Cliente.Ordem = 0 Then
      If _Referente_Comissionado = False Then
        Dialogo.Exibir(Container, Container_Desabilitar, "Atenção", "O campo '" & Controlador_Movimento.Titulo_Cli_For & "' deve ser preenchido.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, JaltaRioTextBox_Cliente, Nothing, "", TextAlignment.Center, False, True, False)
      Else
        Dialogo.Exibir(Container, Container_Desabilitar, "Atenção", "O campo '" & S9_Ambiente.Ambiente.Sistema.Texto_Editavel_Comissionado & "' deve ser preenchido.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, JaltaRioTextBox_Cliente, Nothing, "", TextAlignment.Center, False, True, False)
      End If

      Exit Sub
    End If

    If _Referente_Comissionado Then
      ' Each path compares against its own current record: the commissioned controller or the
      ' customer/supplier controller.
      If Cliente.Ordem = _Tela_Pai.Controlador_Movimento.Controlador_Comissionado.Linha.Ordem Then
        Dialogo.Exibir(Container, Container_Desabilitar, "Atenção", "Esta " & Controlador_Movimento.Entrada_Saida_Minusculo & " já utiliza o comissionado selecionado.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, JaltaRioTextBox_Cliente, Nothing, "", TextAlignment.Center, False, True, False)
        Exit Sub
      End If
    Else
      If Cliente.Ordem = _Tela_Pai.Controlador_Movimento.Controlador_Cli_For.Linha.Ordem Then
        Dialogo.Exibir(Container, Container_Desabilitar, "Atenção", "Esta " & Controlador_Movimento.Entrada_Saida_Minusculo & " já utiliza o " & Controlador_Movimento.Titulo_Cli_For & " selecionado.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, JaltaRioTextBox_Cliente, Nothing, "", TextAlignment.Center, False, True, False)
        Exit Sub
      End If

      If Cliente.Bloqueado Then
        Dim Msg As String = String.Format("Atenção, esse {0} está bloqueado e não será possível gravar a {1}.", If(Controlador_Movimento.Tipo_Operacao = Enumerador.Tipos_Operacao.Entrada, "fornecedor", "cliente"), Controlador_Movimento.Entrada_Saida_Minusculo)
        Dialogo.Exibir(Container, Container_Desabilitar, "Atenção", Msg, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, JaltaRioTextBox_Cliente, Nothing, "", TextAlignment.Center, False, True, False)
        JaltaRioTextBox_Cliente.Mensagem_Erro = Msg
        Exit Sub
      Else
        ' The movement's own operation is checked first, then any operation configured on the
        ' record itself, which the subclass may return as Nothing.
        If Controlador_Movimento.Tipo_Operacao = Enumerador.Tipos_Operacao.Saida Then
          If Not Validar_Regime_Tributario_Operacao(Controlador_Movimento.Controlador_Operacoes.Linha, False) Then Exit Sub

          Dim Operacao_Cli_For As Operacoes = Retorna_Operacao_Cli_For()

          If Not Operacao_Cli_For Is Nothing AndAlso Not Validar_Regime_Tributario_Operacao(Operacao_Cli_For, True) Then Exit Sub
        End If
      End If

    End If

    ' This check applies to both paths. The message names the branch when Classe_Filial finds it
    ' and falls back to "de outra filial" otherwise.
    If Cliente.Somente_Filial AndAlso Cliente.Ordem_Filial <> Ambiente.Filial_Atual.Instancia.Ordem Then
      Dim Cod_Nome_Filial As String
      Dim Msg As String

      Dim FIL As New Classe_Filial(True)
      Cod_Nome_Filial = "de outra filial"
      If FIL.Acha1(Cliente.Ordem_Filial, False) Then
        Cod_Nome_Filial = String.Format("da filial {0} - {1}", FIL.Linha.Codigo, FIL.Linha.Nome)
      End If

      Msg = String.Format("Esse {0} é exclusivo {1}.", If(Controlador_Movimento.Tipo_Operacao = Enumerador.Tipos_Operacao.Entrada, "fornecedor", "cliente"), Cod_Nome_Filial)

      Dialogo.Exibir(Container, Container_Desabilitar, "Atenção", Msg, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, JaltaRioTextBox_Cliente, Nothing, "", TextAlignment.Center, False, True, False)
      JaltaRioTextBox_Cliente.Mensagem_Erro = Msg

      Exit Sub
    End If

    ' Focus moves and the event fires only inside the callback given to Ocultar_Tela, so a handler
    ' runs after the control has been hidden.
    Ocultar_Tela(Me, 300, 0, True, Sub()
                                     _Tela_Pai.Mover_Foco_Proximo()
                                     RaiseEvent Concluiu_Troca(Cliente, _Referente_Comissionado)
                                   End Sub, False, Nothing)
  End Sub

  Private Sub B_Voltar_Click() Handles B_Voltar.Click
    ' Cancelling follows the same hide-then-notify sequence as confirming, but reports Nothing.
    Ocultar_Tela(Me, 300, 0, True, Sub()
                                     _Tela_Pai.Mover_Foco_Proximo()
                                     RaiseEvent Concluiu_Troca(Nothing, Nothing)
                                   End Sub, False, Nothing)
  End Sub
#End Region

#Region "Eventos Controles"
  Private Sub UC_Movimento_Troca_Tabela_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
    ' The code field gets focus as soon as the control loads.
    JaltaRioTextBox_Cliente.Focus()
  End Sub

    Private Sub UC_Movimento_Troca_Cliente_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ''Atalho Confirma = F2
        ''Atalho Voltar = Esc
        e.Handled = True
        Select Case e.Key
            Case Key.F2
                If B_Trocar.IsEnabled Then
                    B_Trocar_Click()
                End If
            Case Key.Escape
                If B_Voltar.IsEnabled Then
                    B_Voltar_Click()
                End If
            Case Else
                e.Handled = False
        End Select

    End Sub


#End Region

#Region "Tradução"
  ''' <summary>
  ''' The subclass returns the operation configured on the chosen record, or Nothing, which skips
  ''' the second regime check.
  ''' </summary>
  Protected MustOverride Function Retorna_Operacao_Cli_For() As Operacoes
#End Region

End Class
