' A WPF screen that collects report filters (branch, freight, salesperson, dates and a sequence
' range) and hands them to a Classe_Romaneio_Relatorio controller, which is also its DataContext.
' The magnifier buttons start lookups. The salesperson lookup resizes the screen through
' animations so a search panel fits, then shrinks it back and writes the chosen employee into the
' controller. Printing, by button or Ctrl+P, calls Pesquisar_Romaneio. Validation errors mark the
' matching field, and the controller's Pesquisa_Concluida event shows a wait screen before
' Abrir_Relatorios runs. Escape and the back button close the screen, either through the control
' buttons or by a hide animation that raises Fechou_Tela.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports JaltaRioControls
Imports JaltaRioControls.Ambiente
Imports JaltaRio_Funcoes
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Funcoes.Ambiente
Imports S9_Funcoes.Dialogo
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Utilitarios_Dados
Imports S9_Excecao.Excecoes.Validacao

Partial Public Class NotifyingScreen
    Inherits JaltaRioTela_Acoplavel
    Implements System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' Duration shared by every resize animation here and by the search panel's Exibir call.
    ''' </summary>
    Dim Tempo As Decimal = 100
    ''' <summary>
    ''' WithEvents is what wires Controlador_Pesquisa_Concluida. Assigning a new controller moves
    ''' that handler to the new instance.
    ''' </summary>
    Public WithEvents Controlador As Classe_Romaneio_Relatorio
    ''' <summary>
    ''' One wait screen, created with the form and shown again after each completed search.
    ''' </summary>
    Dim Tela_Espera As New Espera_Circular

    ''' <summary>
    ''' A new instance is built on every salesperson magnifier click, and WithEvents moves the
    ''' Terminou_Pesquisa handler to it.
    ''' </summary>
    Private WithEvents _Pesquisa_Vendedores As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)
    ''' <summary>
    ''' Raised only after the hide animation ends, from Escape (when not opened from the menu) or
    ''' from the back button.
    ''' </summary>
    Public Event Fechou_Tela()
    ''' <summary>
    ''' Chooses how Escape closes the screen: through Botoes_Controle_Tela when True, otherwise by
    ''' hiding the screen and raising Fechou_Tela.
    ''' </summary>
    Public ReadOnly Property Aberto_Pelo_Menu As Boolean

    Public Sub New(Optional Aberto_Pelo_Menu As Boolean = False, Optional Classe_Controladora As Classe_Romaneio_Relatorio = Nothing)

        ' Must run first so the named controls exist before anything below touches them.
        Me.InitializeComponent()

        _Aberto_Pelo_Menu = Aberto_Pelo_Menu

        If Classe_Controladora IsNot Nothing Then
            Controlador = Classe_Controladora
        Else
            Controlador = New Classe_Romaneio_Relatorio()
        End If

        ' XAML bindings resolve against the controller, whether it was passed in or created here.
        Me.DataContext = Controlador

        ' The read-only property is set through its backing field, which raises no notification,
        ' so bindings are refreshed by hand.
        Envia_Propriedade_Alterada("Aberto_Pelo_Menu")

    End Sub

    ''' <summary>
    ''' Delegates the branch lookup to the controller's Detalhe_Filial, passing the typed text and
    ''' the box itself, with Text_Frete as the following field.
    ''' </summary>
    Private Sub Text_Filial_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Filial.Clicou_Lupa

        Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Text_Frete, Nothing, Text_Filial.Text, Nothing, Nothing, Nothing, "",
                                     Nothing, Nothing, New Thickness(10, 10, 10, 10), Text_Filial, False, False, , Nothing, 0, True, True, True, "")

    End Sub

    ''' <summary>
    ''' Same pattern for freight. Columns Nome, Codigo and Estado are shown under the headers Nome,
    ''' Código and Estado, and Text_Vendedor is the following field.
    ''' </summary>
    Private Sub Text_Frete_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Frete.Clicou_Lupa

        Controlador.Detalhe_Frete.Selecionar(Tela_Raiz, Tela_Em_Si, "Fretes Próprios - Busca", Text_Vendedor, Nothing, Text_Frete.Text, Nothing, Nothing, New String() {"Nome", "Codigo", "Estado"},
                                     "Nome", New String() {"Nome", "Código", "Estado"}, Nothing, Nothing, Text_Frete, False, False, , Nothing, 0, True, True, True, "")

    End Sub

    ''' <summary>
    ''' Builds the employee search with three templates (simple, medium and complete) and a filter
    ''' view, then grows this screen to the search's minimum size before showing it.
    ''' </summary>
    Private Sub Text_Vendedor_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Vendedor.Clicou_Lupa

        _Pesquisa_Vendedores = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios _
            , Tela_Funcionarios)("Vendedores  - Busca", New String() {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"},
                                 "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento",
                               "Nome", New Tela_Funcionarios_Busca_Filtro,
                               Nothing, Nothing, False, False,
                               Nothing, "", "Últimos Acessados", Nothing, True,
                                 Nothing, False, , New Classe_Funcionarios(False, False),
                               Nothing, Nothing, "", Nothing)

        ' Lets the photo option follow whichever template the user picks.
        AddHandler _Pesquisa_Vendedores.Alterou_Template, AddressOf OnTemplateChanged

        With _Pesquisa_Vendedores.Controlador.Controlador_Filtro

            .Todos_Vendedor_Tecnico = True

            .Registros_Pagina = 3

        End With

        ' These minimums are the targets for the grow animations and for the host window's size.
        _Pesquisa_Vendedores.MinHeight = 532
        _Pesquisa_Vendedores.MinWidth = 908

        ' Nearest ancestor Window, needed so the animation callbacks can resize the host.
        Dim Tela_Host = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Window)(Me, Nothing)

        ' The two animations swap sides: the height callback sets the host's width and the width
        ' callback sets its height. The host window is resized only when it is a
        ' JaltaRioJanela_Host; any other window keeps its size.
        Animar_Altura(Me, CInt(Me.ActualHeight), CInt(_Pesquisa_Vendedores.MinHeight), Nothing, Tempo, 0, Sub()

                                                                                                             Me.Height = _Pesquisa_Vendedores.MinHeight

                                                                                                             If TypeOf (Tela_Host) Is JaltaRioJanela_Host Then

                                                                                                                 Tela_Host.Width = _Pesquisa_Vendedores.MinWidth
                                                                                                             End If


                                                                                                         End Sub, False)

        Animar_Largura(Me, CInt(Me.ActualWidth), CInt(_Pesquisa_Vendedores.MinWidth), Nothing, Tempo, 0, Sub()
                                                                                                           ' The panel starts invisible so that Exibir, run
                                                                                                           ' with the same Tempo, brings it into view after the
                                                                                                           ' resize finishes.
                                                                                                           _Pesquisa_Vendedores.Opacity = 0

                                                                                                           _Pesquisa_Vendedores.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Dtp_Data, Text_Vendedor.Text, New Thickness(10, 10, 10, 10), Text_Vendedor, False, True, True, True, True)

                                                                                                           _Pesquisa_Vendedores.Exibir(Tempo, 0, Nothing, True)

                                                                                                           Me.Width = _Pesquisa_Vendedores.MinWidth

                                                                                                           If TypeOf (Tela_Host) Is JaltaRioJanela_Host Then

                                                                                                               Tela_Host.Height = _Pesquisa_Vendedores.MinHeight
                                                                                                           End If

                                                                                                       End Sub, False)

    End Sub

    ''' <summary>
    ''' Photos are searched only with the complete template. For example, switching to
    ''' Busca_Media_Funcionarios sets Pesquisar_Fotos to False.
    ''' </summary>
    Private Sub OnTemplateChanged(send As Object, Nome_Template As String)

        _Pesquisa_Vendedores.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_Funcionarios"

    End Sub

    ''' <summary>
    ''' Shrinks the screen back to Tela_Raiz's minimum size on every outcome, then copies the
    ''' selection only when it was confirmed and not empty.
    ''' </summary>
    Private Sub _Pesquisa_Funcionarios1_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Vendedores.Terminou_Pesquisa

        Dim Tela_Host = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Window)(Me, Nothing)

        Animar_Altura(Me, CInt(Me.ActualHeight), CInt(Me.Tela_Raiz.MinHeight), Nothing, Tempo, 0,
                      Sub()
                          Me.Height = Me.Tela_Raiz.MinHeight
                      End Sub, True)

        Animar_Largura(Me, CInt(Me.ActualWidth), CInt(Me.Tela_Raiz.MinWidth), Nothing, Tempo, 0,
                       Sub()
                           Me.Width = Me.Tela_Raiz.MinWidth
                       End Sub, True)

        ' A cancel or a Nothing selection leaves the salesperson field unchanged.
        If Cancelado = False Then

            If Entidade_Selecionada Is Nothing Then Exit Sub

            With Controlador.Detalhe_Vendedor

                ' Desabilita_Buscas stays True only while the three values below are written. Keep
                ' any new assignments inside this window.
                .Desabilita_Buscas = True

                ' Ordem is the value saved, Codigo the key, and Apelido the text displayed.
                .Valor_Salvar = Entidade_Selecionada.Ordem
                .Valor_Chave = Entidade_Selecionada.Codigo
                .Valor_Detalhe = Entidade_Selecionada.Apelido

                .Desabilita_Buscas = False

            End With

        End If

    End Sub

    Private Sub Tela_Rel_Romaneio_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles Me.KeyDown

        ' Every key starts as handled and is released only in the branches that don't consume it.
        ' Ctrl+P with a disabled button and Escape with disabled controls are still swallowed.
        e.Handled = True

        ' The bitmask test also counts Ctrl combined with Shift or Alt.
        Dim Ctrl_Pressionado As Boolean = (System.Windows.Input.Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key

            Case Key.P

                If Ctrl_Pressionado = True Then


                    If btnImprimir.IsEnabled = True Then

                        btnImprimir_Click()

                    End If

                Else

                    ' A plain P passes through so it can still be typed into the fields.
                    e.Handled = False

                End If


            Case Key.Escape

                If Botoes_Controle_Tela.IsEnabled = True Then

                    If Aberto_Pelo_Menu = True Then

                        Botoes_Controle_Tela.Fechar()

                    Else

                        ' Slides the screen out over 300 and raises Fechou_Tela only once the
                        ' animation completes.
                        Ocultar_Tela(Me, 300, 0, True, Sub() RaiseEvent Fechou_Tela(), False, Nothing)

                    End If

                End If

            Case Else

                e.Handled = False

        End Select

    End Sub

    Private Sub Tela_Rel_Romaneio_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' The branch field gets the first focus, which matches the lookup order branch, freight,
        ' salesperson.
        Text_Filial.Focus()

    End Sub

    Private Sub btnImprimir_Click() Handles btnImprimir.Click

        ' Target for focus after the dialog. It stays a bare Object when no field matches or when
        ' the error is not a validation error.
        Dim Get_Focus As New Object

        Try
            ' Errors thrown here are caught below. A successful search reports back through
            ' Pesquisa_Concluida instead of returning a result.
            Controlador.Pesquisar_Romaneio()

        Catch vc As Campo_Obrigatorio_Branco

            ' Maps the missing field's name to its control, marks that control and focuses it. An
            ' unlisted name marks nothing and only shows the message.
            Select Case vc.Nome_Campo

                Case "Data Inicial"
                    Dtp_Data.Mensagem_Erro = vc.Message
                    Get_Focus = Dtp_Data

                Case "Data Final"
                    Dtp_Ate.Mensagem_Erro = vc.Message
                    Get_Focus = Dtp_Ate

                Case "Sequencia Inicial"
                    Text_Seq_Inicial.Mensagem_Erro = vc.Message
                    Get_Focus = Text_Seq_Inicial

                Case "Sequencia Final"
                    Text_Seq_Final.Mensagem_Erro = vc.Message
                    Get_Focus = Text_Seq_Final

            End Select

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", vc.Message, Nothing, Nothing, False, "", , Nothing, Get_Focus, Nothing, "", TextAlignment.Center, False, True, False)

        Catch ex As Exception

            ' Any other failure shows its message under the title Erro, with no field marked.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", , Nothing, Get_Focus, Nothing, "", TextAlignment.Center, False, True, False)

        End Try

    End Sub


    ''' <summary>
    ''' Handles the controller's completion event. If it carries an exception, the message is shown,
    ''' the callback moves focus to the next element, and the reports are not opened.
    ''' </summary>
    Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida

        e.Handled = True

        If e.Exception IsNot Nothing Then

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message, Nothing, Nothing, False, "", , Nothing, Nothing, Sub() Me.MoveFocus(New Input.TraversalRequest(Input.FocusNavigationDirection.Next)), "", TextAlignment.Center, False, True, False)

            Exit Sub

        End If

        ' The wait screen is shown first. Its callback then queues Abrir_Relatorios with
        ' BeginInvoke, so the call runs later on the UI thread, not inside the callback.
        Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, False, 100, 0, True, Async Sub()

                                                                                Me.Dispatcher.BeginInvoke(Sub()


                                                                                                              Controlador.Abrir_Relatorios()


                                                                                                          End Sub)

                                                                            End Sub, Nothing, True, Nothing)

    End Sub

    ''' <summary>
    ''' Unlike Escape, this always hides the screen and raises Fechou_Tela, whatever
    ''' Aberto_Pelo_Menu says.
    ''' </summary>
    Private Sub btnVoltar_Click(sender As Object, e As RoutedEventArgs) Handles btnVoltar.Click

        e.Handled = True

        Ocultar_Tela(Me, 300, 0, True, Sub() RaiseEvent Fechou_Tela(), False, Nothing)

    End Sub

#Region "Propriedades"

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' With the default empty name, WPF treats the notification as a change to every property.
    ''' </summary>
    Sub Envia_Propriedade_Alterada(Optional Nome As String = "")

        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(Nome))

    End Sub

#End Region

End Class
