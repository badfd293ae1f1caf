' Drives the sales-by-area report screen: the controller object is the DataContext for every bound
' filter field, and printing asks it to run the search. Validation exceptions from that search are
' routed back to the field they name, which gets an error message and focus. The report opens only
' when the controller raises its search-completed event without an exception. The branch and
' client-class lookups are handled by the controller's own detail objects. The city lookup builds
' a search window whose selection event writes the chosen city into the controller and the text
' box.
Imports JaltaRioControls
Imports JaltaRio_Classe_Dados
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Email
Imports S9_Funcoes
Imports S9_Excecao
Imports S9_Utilitarios_Dados
Imports S9_Ambiente
Imports S9_Sync_Classes
Imports System.Windows
Imports System.Windows.Input

Public Class Tela_Rel_Vendas_por_Area
    Inherits JaltaRioTela_Acoplavel

    ''' <summary>
    ''' Objeto que controla os dados apresentados na tela
    ''' </summary>
    Public WithEvents Controlador As New S9_Classes.Classe_Vendas_Por_Area_Relatorio

    ''' <summary>
    ''' Stays Nothing until the first city lookup. A new window replaces it on each click, and
    ''' WithEvents moves the Selecionou_Entidade handler to the new instance.
    ''' </summary>
    Private WithEvents _Busca_Cidades As Tela_Busca_Basicos(Of Cidades, Cidades)

#Region "[ CONSTRUTOR DA TELA ]"
    Public Sub New()
        ' Esta chamada é exigida pelo designer
        InitializeComponent()
        ' Assigned after InitializeComponent, so the XAML bindings resolve against the same
        ' controller that the handlers below read and write.
        Me.DataContext = Controlador
    End Sub
#End Region

#Region "[ CONTROLE DE TECLADO DA TELA ]"
    Private Sub Tela_Rel_Vendas_por_Area_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Starts as handled, and each branch that does not use the key sets it back to False so
        ' the key bubbles to the parent control.
        e.Handled = True
        ' The bitwise And isolates the Control flag, so this is still true when Shift or Alt are
        ' held as well.
        Dim controleApertado As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key
            Case Key.P
                ' With Control down and the print button disabled, neither branch runs and the key
                ' stays handled, so it is swallowed. A plain P falls through to the ElseIf so text
                ' fields still receive it.
                If controleApertado AndAlso btnImprimir.IsEnabled Then
                    btnImprimir_Click()
                ElseIf Not controleApertado Then
                    e.Handled = False
                End If
            Case Key.Escape
                Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False ' não achou a combinação. Retorna o evento para o controle pai.
        End Select
    End Sub
#End Region

    Private Sub Tela_Rel_Vendas_por_Area_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method keeps its value per instance, so initial focus goes
        ' to the branch field only on the first Loaded, even if WPF raises Loaded again.
        Static carregado As Boolean = False
        If carregado Then Exit Sub
        carregado = True
        Busca_Filial.Focus()
    End Sub

#Region "[ FUNÇÕES DA RIBBON ]"

    Private Sub btnImprimir_Click() Handles btnImprimir.Click
        ' Clears error marks left by an earlier attempt before the controller validates again.
        Funcoes.Limpa_Mensagens_Erro(Me)

        ' The dialog returns focus here unless the exception names a field that one of the Select
        ' Case branches recognises.
        Dim controleFoco As Object = Me.btnImprimir

        Try
            ' Validation failures surface as exceptions thrown from this call, so the log entry is
            ' written only when it returns normally. The report itself is opened later, from the
            ' Pesquisa_Concluida handler.
            Controlador.Pesquisar_Vendas()
            'Cria um log com o usuário que acessou a tela.
            Dim Acao As String = "Imprimiu relatório"
            Util.Log.Log.Escrever(Util.Log.Enum.Modulo.Relatorios, Util.Log.Enum.Telas.Rel_Vendas_Por_Area, Util.Log.Enum.Acao_INTERMEDIARIO.Imprimir, Acao)

        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' Field names are matched as literal strings. A name not listed here leaves no field
            ' error, and focus stays on the print button.
            Select Case ex.Nome_Campo
                Case "Data Inicial"
                    controleFoco = DatePicker_Data_Inicial
                    DatePicker_Data_Inicial.Mensagem_Erro = ex.Message
                Case "Data Final"
                    controleFoco = DatePicker_Data_Final
                    DatePicker_Data_Final.Mensagem_Erro = ex.Message
                Case "Classe de Cliente"
                    controleFoco = Busca_Cli_Classe
                    Busca_Cli_Classe.Mensagem_Erro = ex.Message
            End Select

            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "",
                                       Tamanhos_Dialogo_Modal.NormalQuadrado, Nothing, controleFoco, Nothing, "", TextAlignment.Center, False, True, False)
        Catch ex As Excecoes.Validacao.Campo_Incorreto
            Select Case ex.Nome_Campo
                Case "Filial Acesso"
                    controleFoco = Busca_Filial
                    Busca_Filial.Mensagem_Erro = ex.Message
            End Select

            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "",
                                        Tamanhos_Dialogo_Modal.NormalQuadrado, Nothing, controleFoco, Nothing, "", TextAlignment.Center, False, True, False)
        Catch ex As Exception
            ' Any other exception gets an "Erro" title and marks no field.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.NormalQuadrado, Nothing, controleFoco, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub

    Private Sub Controlador_Concluiu_Busca(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida
        e.Handled = True

        ' An error carried in the event arguments stops the flow before the spinner. Once the
        ' dialog closes, its callback moves focus to the next control.
        If e.Exception IsNot Nothing Then
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", e.Exception.Message, Nothing, Nothing, False, "",
                                Tamanhos_Dialogo_Modal.NormalQuadrado, Nothing, Nothing,
                                New Dialogo.CallBack_Opcional(Sub() Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))),
                                "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        Dim espera As New Espera_Circular

        ' The callback posts back to the dispatcher from Task.Run, so Abrir_Relatorio still runs
        ' on the UI thread, after the spinner has been shown.
        Call Modulo_Animacoes.Exibir_Tela(espera, Tela_Raiz, Tela_Em_Si, False, 300, 0, True,
                                                  New Animacoes.Opacidade_CallBack(Async Sub()
                                                                                       Await Task.Run(Sub()
                                                                                                          Me.Dispatcher.BeginInvoke(New UiCallback(Sub()
                                                                                                                                                       ' Set before opening so that the report hands focus
                                                                                                                                                       ' back to the print button.
                                                                                                                                                       Relatorio.Retorno_Foco = btnImprimir
                                                                                                                                                       Controlador.Abrir_Relatorio()
                                                                                                                                                   End Sub))
                                                                                                      End Sub)
                                                                                   End Sub),
                                                  Nothing, True, Nothing)
    End Sub

#End Region

#Region "[ DIREITA  ]"

#Region "[ FILIAIS  ]"
    Private Sub Busca_Filial_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Filial.Clicou_Lupa
        ' The text already typed in the box is passed as the starting search text for the branch
        ' lookup.
        Dim detalhe = Controlador.Detalhe_Filial
        detalhe.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", DatePicker_Data_Inicial, Nothing, Busca_Filial.Text,
                           Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(10, 50, 10, 50), Busca_Filial,
                           False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub
#End Region

#Region "[ CLASSES DE VENDEDOR ]"

    Private Sub Busca_Cli_Classe_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Cli_Classe.Clicou_Lupa
        Const W_DETALHE As String = "Classes de Cliente - Busca"
        ' Same pattern as the branch lookup, but run through the controller's client-class detail
        ' object.
        Controlador.Detalhe_Classe_Cliente.Selecionar(Tela_Raiz, Tela_Em_Si, W_DETALHE, Combo_Area, Nothing, Busca_Cli_Classe.Text,
                                                      Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Busca_Cli_Classe,
                                                      False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub

#End Region

#Region "[ Cidade ]"
    Private Sub Capital_Nome_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Capital_Nome.Clicou_Lupa
        ' When Habilita_Corporate is off, the magnifier click does nothing and no search window is
        ' created.
        If Not Ambiente.Seguranca.Habilita_Corporate Then Exit Sub

        _Busca_Cidades = New Tela_Busca_Basicos(Of Cidades, Cidades)(Me.Tela_Raiz, Me.Tela_Em_Si,
                    "Cidades - Busca",
                    Estado,
                    Nothing,
                    Capital_Nome.Text,
                    Nothing,
                    Function(A) A.Ordem > 0 And A.Cidade <> "",
                    {"Cidade", "UF", "Ordem"},
                    "Cidade",
                    {"Cidade", "Estado"},
                    {20, 20},
                    New Thickness(30, 30, 30, 30),
                    Capital_Nome,
                    False, False, Nothing, Nothing,
                    Ambiente.Estilo_Borda_Fundo_Modulos.Padrao,
                    0, True, True, True, "", Nothing,
                    S9DbContext.Modelo_Base.Principal,
                    Nothing)
    End Sub

    Private Sub _Busca_Cidades_Selecionou_Cidade(Cidade_Selecionada As List(Of Cidades)) Handles _Busca_Cidades.Selecionou_Entidade
        ' Only the first selected entity is used, and First throws if the list is empty. Both the
        ' controller value and the visible text are set.
        Controlador.Cidade = Cidade_Selecionada.First.Cidade
        Capital_Nome.Text = Cidade_Selecionada.First.Cidade
    End Sub
#End Region

#End Region


End Class
