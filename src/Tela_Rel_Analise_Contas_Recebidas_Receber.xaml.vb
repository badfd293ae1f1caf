' A dockable WPF report screen whose bindings point at a report controller. Ctrl+P or the print
' button runs the controller's Abrir_Relatorio on a background task, then copies its
' Lista_Registros into a local field. A branch lookup goes through the controller's
' Detalhe_Filial. Two seller lookups each enlarge the screen with animations and open a fresh
' search popup. When a search ends, the screen shrinks back and any selected employee is written
' into Detalhe_Vendedor1 or Detalhe_Vendedor2. Escape closes the screen, and a help popup opens
' from B_Ajuda_Analise.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports JaltaRioControls
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports S9_Ambiente
Imports System.Drawing.Printing
Imports GrapeCity.ActiveReports.Export
Imports GrapeCity.ActiveReports.Export.Pdf
Imports GrapeCity.ActiveReports.Export.Pdf.Section
Imports S9_Classe_Dados.S9DbContext
Imports GrapeCity.ActiveReports.Document
Imports GrapeCity.ActiveReports
Imports S9_Utilitarios_Dados

Public Class Tela_Rel_Analise_Contas_Recebidas_Receber
    Inherits JaltaRioTela_Acoplavel
#Region "Entidades Controladoras e Classe de Dados"
    'Classe Controladora -----------------------------------------------------------------
    Public WithEvents Controlador As New Classe_Analise_Contas_Receber_Recebidas_Relatorio

    ''' <summary>
    ''' Set only after the background report run finishes, from the controller's Lista_Registros.
    ''' </summary>
    Dim _Lista_Analise As Collections.IEnumerable

    ''' <summary>
    ''' Passed as the duration to every resize animation and to the popup fade-in, so all of them
    ''' run for the same length.
    ''' </summary>
    Dim Tempo As Decimal = 100

#End Region

#Region "Pesquisas"

    ''' <summary>
    ''' Each lookup is a new instance on every magnifier click. Because the fields are WithEvents,
    ''' the Handles clause on the Terminou_Pesquisa handlers follows whichever instance is assigned
    ''' last.
    ''' </summary>
    Private WithEvents _Pesquisa_Vendedores1 As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)
    Private WithEvents _Pesquisa_Vendedores2 As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)

#End Region
    Public Sub New()

        ' Este chamada é requerida pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada  InitializeComponent().
        Me.DataContext = Controlador
    End Sub

#Region "Eventos Internos"

#Region "Botões Controle da Tela"
    Private Sub Tela_Relatorio_Analise_Contas_Recebidas_Receber_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Every key starts as handled. Only keys that fall to Case Else, and P without Control, go
        ' on to the rest of the tree.
        e.Handled = True
        ' Modifiers are read from the keyboard device when the key event fires, not from the event
        ' arguments.
        Dim Pressionado_Control As Boolean = ((Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control)

        Select Case e.Key
            Case System.Windows.Input.Key.P
                If Pressionado_Control Then
                    ' The shortcut is gated on the print button being enabled, so Ctrl+P works
                    ' only when a click on the button would.
                    If Me.btnImprimir.IsEnabled Then
                        Pesquisar_Analise_Contas()
                    End If
                Else
                    e.Handled = False
                End If
            Case Key.Escape
                Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False
        End Select
    End Sub

#End Region
    Private Sub Tela_Relatorio_Analise_Contas_Recebidas_Receber_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method persists per instance. Focus moves to the branch
        ' field only on the first Loaded, even if the screen is loaded again later.
        Static _loadedOnce As Boolean = False

        If _loadedOnce Then Exit Sub
        _loadedOnce = True

        Text_Filial.Focus()
    End Sub

    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        ' While undocked, double-clicks on the control bar are consumed here. While docked, they
        ' pass through to the rest of the tree.
        If Acoplado = False Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub


    Private Async Sub Pesquisar_Analise_Contas()
        ' The report query runs on a thread-pool thread so the UI stays responsive. The result
        ' list is read after the Await, back on the calling context.
        Await Task.Run(Sub() Me.Controlador.Abrir_Relatorio())

        _Lista_Analise = Controlador.Lista_Registros
    End Sub

    Private Sub btnImprimir_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btnImprimir.Click
        Pesquisar_Analise_Contas()
    End Sub

    Private Sub Data_Ate_Data_Selecionada_Changed(sender As Object, e As System.Windows.RoutedEventArgs) Handles Data_Ate.Data_Selecionada_Changed
        ' Picking an end date clears both messages on Data_De only when it shows an error; a
        ' warning with no error is left as is.
        If Not String.IsNullOrEmpty(Data_De.Mensagem_Erro) Then
            Data_De.Mensagem_Erro = ""
            Data_De.Mensagem_Atencao = ""
        End If
    End Sub

    Private Sub B_Ajuda_Analise_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Analise.MouseUp
        Static _helpWindow As Ajuda_Rel_Analise_Contas_Recebidas_Receber

        ' A new help popup is created only when none exists or the last one is hidden, so clicks
        ' while it is showing do nothing.
        If _helpWindow Is Nothing OrElse _helpWindow.Situacao = JaltaRioPopup_Situacao.Escondido Then
            _helpWindow = New Ajuda_Rel_Analise_Contas_Recebidas_Receber
            _helpWindow.Mostrar(Me, B_Ajuda_Analise)
        End If

    End Sub


#End Region

#Region "Pesquisa Filial"
    Private Sub Text_Filial_Clicou_Lupa(ByVal sender As Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Filial.Clicou_Lupa

        ' Sends the text currently typed in Text_Filial to the branch selector, together with
        ' Text_Vendedor and Text_Filial.
        Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Text_Vendedor, ,
                                              CType(Text_Filial, TextBox).Text, ,
                                               , , , , , , Text_Filial)

    End Sub
#End Region

#Region "Pesquisa Vendedores"

    Private Sub Text_Vendedor_Clicou_Lupa(ByVal sender As Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Vendedor.Clicou_Lupa

        ' Offers three templates for the results, and builds the search's data class with
        ' Classe_Funcionarios(False, False).
        _Pesquisa_Vendedores1 = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Vendedores  - Busca",
                            {"Busca_Simples_Funcionarios",
                             "Busca_Media_Funcionarios",
                             "Busca_Completa_Funcionarios"},
                            "Estilo_Expander_Busca_Financeiro", "Estilo_Borda_Externa_Financeiro",
                            "Nome", New Tela_Funcionarios_Busca_Filtro, , , , , , , , , , , , ,
                            New Classe_Funcionarios(False, False))

        AddHandler _Pesquisa_Vendedores1.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                               ' Photos are searched only while the complete
                                                               ' template is active. Switching back to the simple
                                                               ' or medium template turns them off again.
                                                               _Pesquisa_Vendedores1.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_Funcionarios")
                                                           End Sub

        With _Pesquisa_Vendedores1.Controlador.Controlador_Filtro
            .Todos_Vendedor_Tecnico = False
            .Tecnico = False
            .Vendedor_Tecnico = False
            .Vendedor = True
            .Todos_Vendedor_Tecnico = True
            '-
            .Registros_Pagina = 3
        End With

        ' The screen grows to these minimums, 532 high and 908 wide, before the popup opens.
        _Pesquisa_Vendedores1.MinHeight = 532
        _Pesquisa_Vendedores1.MinWidth = 908

        Dim OwnerWindow As Window = Janela_Responsavel
        Dim TargetPanel As FrameworkElement = Me

        ' Height animates from the current ActualHeight to 532, then Height is fixed at 532. The
        ' host window gets width 908 here and height 532 in the width callback, so it ends at 908
        ' by 532 once both animations finish.
        Animar_Altura(TargetPanel,
                      TargetPanel.ActualHeight,
                      Me._Pesquisa_Vendedores1.MinHeight,
                      Nothing, Tempo, ,
                      Sub()
                          TargetPanel.Height = Me._Pesquisa_Vendedores1.MinHeight
                          ' The host window is resized only when it is a JaltaRioJanela_Host.
                          ' Otherwise only this screen changes size.
                          If TypeOf OwnerWindow Is JaltaRioJanela_Host Then
                              OwnerWindow.Width = Me._Pesquisa_Vendedores1.MinWidth
                          End If
                      End Sub, False)

        Animar_Largura(TargetPanel,
                       TargetPanel.ActualWidth,
                       Me._Pesquisa_Vendedores1.MinWidth,
                       Nothing, Tempo, ,
                       Sub()
                           ' The popup is opened fully transparent and then faded in over Tempo,
                           ' so it does not appear at full opacity before the fade.
                           Me._Pesquisa_Vendedores1.Opacity = 0
                           ' Passes Text_Vendedor2 as the first control, where the second lookup
                           ' passes Data_De. Also passes the current Text_Vendedor text and a
                           ' 10-unit margin on every side.
                           Me._Pesquisa_Vendedores1.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Text_Vendedor2,
                                                                  CType(Text_Vendedor, TextBox).Text,
                                                                  New Thickness(10, 10, 10, 10), Text_Vendedor,
                                                                  False, True, True, True, True)
                           JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(Me._Pesquisa_Vendedores1, Tempo, 0, Nothing, True)
                           TargetPanel.Width = Me._Pesquisa_Vendedores1.MinWidth
                           If TypeOf OwnerWindow Is JaltaRioJanela_Host Then
                               OwnerWindow.Height = Me._Pesquisa_Vendedores1.MinHeight
                           End If
                       End Sub, False)

    End Sub

    Private Sub _Pesquisa_Vendedores_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Vendedores1.Terminou_Pesquisa

        Dim Panel As FrameworkElement = Me

        ' The screen shrinks back to Tela_Raiz's minimum size whether the search was cancelled or
        ' not.
        Animar_Altura(Panel, Panel.ActualHeight, Tela_Raiz.MinHeight, Nothing,
                          Tempo, ,
                          Sub()
                              Panel.Height = Tela_Raiz.MinHeight
                          End Sub, True)

        Animar_Largura(Panel, Panel.ActualWidth, Tela_Raiz.MinWidth, Nothing,
                           Tempo, ,
                           Sub()
                               Panel.Width = Tela_Raiz.MinWidth
                           End Sub, True)

        ' Only a completed search with a non-null selection changes Detalhe_Vendedor1. Cancelling
        ' or returning Nothing leaves the previous seller in place.
        If Cancelado = False Then
            If Entidade_Selecionada Is Nothing Then Exit Sub

            With Controlador.Detalhe_Vendedor1
                ' The three values are written between setting Desabilita_Buscas to True and back
                ' to False. If an assignment throws, the flag stays True.
                .Desabilita_Buscas = True

                ' Ordem goes to Valor_Salvar, Codigo to Valor_Chave and Apelido to Valor_Detalhe.
                .Valor_Salvar = Entidade_Selecionada.Ordem
                .Valor_Chave = Entidade_Selecionada.Codigo
                .Valor_Detalhe = Entidade_Selecionada.Apelido

                .Desabilita_Buscas = False
            End With
        End If

    End Sub

    Private Sub Text_Vendedor2_Clicou_Lupa(ByVal sender As Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Vendedor2.Clicou_Lupa

        ' Same steps as the first seller lookup, except that the popup reads Text_Vendedor2's text
        ' and passes Data_De in place of Text_Vendedor2.
        _Pesquisa_Vendedores2 = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Vendedores  - Busca",
                            {"Busca_Simples_Funcionarios",
                             "Busca_Media_Funcionarios",
                             "Busca_Completa_Funcionarios"},
                            "Estilo_Expander_Busca_Financeiro", "Estilo_Borda_Externa_Financeiro",
                            "Nome", New Tela_Funcionarios_Busca_Filtro, , , , , , , , , , , , ,
                            New Classe_Funcionarios(False, False))

        AddHandler _Pesquisa_Vendedores2.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                               _Pesquisa_Vendedores2.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_Funcionarios")
                                                           End Sub

        With _Pesquisa_Vendedores2.Controlador.Controlador_Filtro
            .Todos_Vendedor_Tecnico = False
            .Tecnico = False
            .Vendedor_Tecnico = False
            .Vendedor = True
            .Todos_Vendedor_Tecnico = True
            '-
            .Registros_Pagina = 3
        End With

        _Pesquisa_Vendedores2.MinHeight = 532
        _Pesquisa_Vendedores2.MinWidth = 908

        Dim OwnerWindow As Window = Janela_Responsavel
        Dim TargetPanel As FrameworkElement = Me

        Animar_Altura(TargetPanel,
                      TargetPanel.ActualHeight,
                      Me._Pesquisa_Vendedores2.MinHeight,
                      Nothing, Tempo, ,
                      Sub()
                          ' The same 908 by 532 resize of this screen and, when it is a
                          ' JaltaRioJanela_Host, of the host window.
                          TargetPanel.Height = Me._Pesquisa_Vendedores2.MinHeight
                          If TypeOf OwnerWindow Is JaltaRioJanela_Host Then
                              OwnerWindow.Width = Me._Pesquisa_Vendedores2.MinWidth
                          End If
                      End Sub, False)

        Animar_Largura(TargetPanel,
                       TargetPanel.ActualWidth,
                       Me._Pesquisa_Vendedores2.MinWidth,
                       Nothing, Tempo, ,
                       Sub()
                           Me._Pesquisa_Vendedores2.Opacity = 0
                           ' Passes Data_De as the first control and Text_Vendedor2 as the field
                           ' whose text is searched.
                           Me._Pesquisa_Vendedores2.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Data_De,
                                                                  CType(Text_Vendedor2, TextBox).Text,
                                                                  New Thickness(10, 10, 10, 10), Text_Vendedor2,
                                                                  False, True, True, True, True)
                           JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(Me._Pesquisa_Vendedores2, Tempo, 0, Nothing, True)
                           TargetPanel.Width = Me._Pesquisa_Vendedores2.MinWidth
                           If TypeOf OwnerWindow Is JaltaRioJanela_Host Then
                               OwnerWindow.Height = Me._Pesquisa_Vendedores2.MinHeight
                           End If
                       End Sub, False)
    End Sub

    Private Sub _Pesquisa_Vendedores2_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Vendedores2.Terminou_Pesquisa

        Dim Panel As FrameworkElement = Me

        ' Restores Tela_Raiz's minimum size, as after the first lookup.
        Animar_Altura(Panel, Panel.ActualHeight, Tela_Raiz.MinHeight, Nothing,
                          Tempo, ,
                          Sub()
                              Panel.Height = Tela_Raiz.MinHeight
                          End Sub, True)

        Animar_Largura(Panel, Panel.ActualWidth, Tela_Raiz.MinWidth, Nothing,
                           Tempo, ,
                           Sub()
                               Panel.Width = Tela_Raiz.MinWidth
                           End Sub, True)

        ' Only a completed, non-null selection is written, and it goes to Detalhe_Vendedor2,
        ' leaving the first seller untouched.
        If Cancelado = False Then
            If Entidade_Selecionada Is Nothing Then Exit Sub

            With Controlador.Detalhe_Vendedor2
                ' The same Desabilita_Buscas bracket around the three assignments as for
                ' Detalhe_Vendedor1.
                .Desabilita_Buscas = True

                .Valor_Salvar = Entidade_Selecionada.Ordem
                .Valor_Chave = Entidade_Selecionada.Codigo
                .Valor_Detalhe = Entidade_Selecionada.Apelido

                .Desabilita_Buscas = False
            End With
        End If

    End Sub

#End Region

End Class
