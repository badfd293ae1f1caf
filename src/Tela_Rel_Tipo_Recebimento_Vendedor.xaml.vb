' Screen for a sales report by receipt type per seller: it binds to a report controller, validates
' and runs the report on print, and lets the user fill the branch, seller 1, seller 2 or
' commissioned party through lookup searches. The combo's Vendas_De value decides which of three
' lookup grids is visible and which lookup field the branch search receives. Each seller or
' commissioned lookup grows the screen with paired height and width animations and then opens a
' search panel. When that search finishes, the screen shrinks back to Tela_Raiz's minimum size and
' the chosen entity is written into the matching detail on the controller.
Imports System.Windows.Media.Animation
Imports JaltaRioControls
Imports System.Windows.Controls
Imports S9_Classes
Imports S9_Classe_Dados
Imports System.Windows
Imports System.Windows.Input
Imports S9_Funcoes
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Relatorios
Imports JaltaRio_Funcoes

Public Class Tela_Rel_Tipo_Recebimento_Vendedor
    Inherits JaltaRioTela_Acoplavel
    ''' <summary>
    ''' Shared report state: set as DataContext on load, run by Pesquisar on print, and its
    ''' Vendas_De is read by both the grid switching and the branch lookup.
    ''' </summary>
    Public WithEvents Controlador As Classe_Vendas_Por_Tipo_De_Recebimento_Por_Vendedor = New Classe_Vendas_Por_Tipo_De_Recebimento_Por_Vendedor
    ''' <summary>
    ''' Animation and fade duration passed to the seller searches; the commissioned search passes a
    ''' literal 100 instead, so changing this value does not affect it.
    ''' </summary>
    Private Tempo As Decimal = 100
    Private WithEvents _Pesquisa_Fornecedor As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)
    ''' <summary>
    ''' Recreated on every click of the seller 1 lookup; being WithEvents, the Terminou_Pesquisa
    ''' handler attaches to each new instance.
    ''' </summary>
    Private WithEvents _Pesquisa_Vendedores As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)
    Private WithEvents _Pesquisa_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)
    Private WithEvents _Pesquisa_Vendedores2 As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)
    Public Sub New()

        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Focuses the branch field first, then binds the controller so the XAML bindings read from it.
    ''' </summary>
    Private Sub Tela_Rel_Ultima_Compra_Produtos_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Text_Filial.Focus()
        DataContext = Controlador
    End Sub
    Private Sub Tela_Rel_Ultima_Compra_Produtos_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Masks the Control bit out of the modifier flags, so Ctrl+Shift+P still counts as Ctrl+P.
        Dim CTRL = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control
        Select Case e.Key
            Case Key.P
                If CTRL Then
                    ' Checks the button's IsEnabled so the shortcut is gated the same way as a
                    ' mouse click.
                    If BtnImprimir.IsEnabled Then btnImprimir_Click()
                Else
                    e.Handled = False
                End If
            Case Key.Escape
                ' Escape closes the screen only while the control buttons are enabled.
                If Botoes_Controle_Tela.IsEnabled Then Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False
        End Select
    End Sub
    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        ' Marking the preview event handled stops the double-click from reaching the control
        ' buttons' own handlers.
        e.HANDLED = True
    End Sub
    ''' <summary>
    ''' Takes no parameters so the Ctrl+P shortcut can call it directly.
    ''' </summary>
    Private Sub btnImprimir_Click() Handles BtnImprimir.Click
        Dim Obj As Object
        ' Clears error marks from a previous attempt so only this run's messages remain.
        Funcoes.Limpa_Mensagens_Erro(Me)
        ' Without the Corporate flag the report is refused before any validation or query runs.
        If Not Ambiente.Seguranca.Habilita_Corporate Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Este relatório é exclusivo das versões Corporate / Corporate Plus.", , , , , , , BtnImprimir)
            Exit Sub
        End If
        ' Default target for the dialog; the catch blocks replace it with the field that failed
        ' validation.
        Obj = BtnImprimir
        Try
            ' Pesquisar does the validation and reports failures as typed exceptions that carry
            ' the field name.
            Controlador.Pesquisar()
            ' The log entry is written only when Pesquisar returns without throwing, and it
            ' includes the name of the chosen layout.
            Dim Txt = "Imprimiu relatório - " + Ex_Enumeradores.Ler_Nome(Controlador.Tipo_Layout)
            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Relatorios, S9_Classe_Dados.Util.Log.Enum.Telas.Relatório_Vendas_Por_Tipo_Recebimento_Por_Vendedor, S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Imprimiu_relatorio, Txt)
        Catch Ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' Only the two date names are mapped; any other field name keeps the print button as
            ' target and marks no field.
            Select Case Ex.Nome_Campo
                Case "Data Inicial"
                    Obj = DatePicker_Data_Inicial
                    DatePicker_Data_Inicial.Mensagem_Erro = Ex.Message
                Case "Data Final"
                    Obj = DatePicker_Data_Final
                    DatePicker_Data_Final.Mensagem_Erro = Ex.Message
            End Select
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Ex.Message, , , , , , ,obj)
        Catch Ex As S9_Excecao.Excecoes.Validacao.Campo_Incorreto
            ' Only "Filial Acesso" is mapped, to the branch field; any other name just shows the
            ' message.
            Select Case Ex.Nome_Campo
                Case "Filial Acesso"
                    Obj = Text_Filial
                    Text_Filial.Mensagem_Erro = Ex.Message
            End Select
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Ex.Message, , , , , , ,obj)
        Catch ex As Exception
            ' Every other exception is shown under the title "Erro", pointed at the print button.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, , , , , , , Obj)
        End Try

    End Sub
    Private Sub cbo_Vendas_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles cbo_Vendas.SelectionChanged

        ' Reads the controller's Vendas_De rather than the event args; each branch leaves exactly
        ' one grid visible, and a value matching none of the three changes nothing.
        If Controlador.Vendas_De = Vendedor_Relatorio_Comissoes.Vendedor1 Then
            Grid_Vendedor_2.Visibility = Windows.Visibility.Collapsed
            Grid_Comissionado.Visibility = Windows.Visibility.Collapsed
            Grid_Vendedor_1.Visibility = Windows.Visibility.Visible
        ElseIf Controlador.Vendas_De = Vendedor_Relatorio_Comissoes.Vendedor2 Then
            Grid_Vendedor_2.Visibility = Windows.Visibility.Visible
            Grid_Comissionado.Visibility = Windows.Visibility.Collapsed
            Grid_Vendedor_1.Visibility = Windows.Visibility.Collapsed
        ElseIf Controlador.Vendas_De = Vendedor_Relatorio_Comissoes.Comissionado Then
            Grid_Vendedor_2.Visibility = Windows.Visibility.Collapsed
            Grid_Comissionado.Visibility = Windows.Visibility.Visible
            Grid_Vendedor_1.Visibility = Windows.Visibility.Collapsed
        End If
    End Sub
    Private Sub Text_Filial_Clicou_Lupa(ByVal sender As System.Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Filial.Clicou_Lupa
        Dim Obj As Object
        ' Never assigned, so the default Thickness is what the branch selection receives.
        Dim Espessura_Geral As Thickness


        ' Defaults to the seller 1 field, swapped for the seller 2 or commissioned field according
        ' to Vendas_De, so the branch selection gets the lookup that is currently shown.
        Obj = Busca_Vendedor

        If Controlador.Vendas_De = Vendedor_Relatorio_Comissoes.Vendedor2 Then
            Obj = Busca_Vendedor2
        ElseIf Controlador.Vendas_De = Vendedor_Relatorio_Comissoes.Comissionado Then
            Obj = Busca_Comissionado
        End If

        'Filial
        Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca",
                                                Obj, , , , , , , , ,
                                                Espessura_Geral, Text_Filial)

    End Sub
    Private Sub Busca_Vendedor_Clicou_Lupa(ByVal sender As System.Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Busca_Vendedor.Clicou_Lupa
        ' A new search screen is built on each click, which also drops the events of the previous
        ' instance.
        _Pesquisa_Vendedores = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Vendedores 1 - Busca", New String() {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New Tela_Funcionarios_Busca_Filtro, , , , , , , "Últimos Acessados", , , , ,
                                                                                             Controlador:=New S9_Classes.Classe_Funcionarios(Id_Gerente:=False))


        ' Photos are loaded only while the complete template is active; the lambda reads the
        ' field, so it acts on whichever instance is current.
        AddHandler _Pesquisa_Vendedores.Alterou_Template, Sub(send, Nome_Template) _Pesquisa_Vendedores.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_Funcionarios")
        With _Pesquisa_Vendedores.Controlador.Controlador_Filtro
            .Todos_Vendedor_Tecnico = True
            ' Limits the search to three records per page.
            .Registros_Pagina = 3
        End With


        ' These minimums are the size the screen animates to before the search opens.
        _Pesquisa_Vendedores.MinHeight = 532
        _Pesquisa_Vendedores.MinWidth = 908

        ' Captured into locals so the completion lambdas below use them after the animations end.
        Dim Janela = Janela_Responsavel
        Dim Me_ As FrameworkElement = Me

        ' The height animation runs first. The width animation's completion opens the search at
        ' opacity 0 and then fades it in with Exibir. The host window is resized only when Janela
        ' is a JaltaRioJanela_Host.
        Modulo_Animacoes.Animar_Altura(Me_, CInt(Me_.ActualHeight), CInt(_Pesquisa_Vendedores.MinHeight), Nothing, Tempo, 0,
                                       Sub()
                                           Me_.Height = _Pesquisa_Vendedores.MinHeight
                                           ' The host window's width is set when the height
                                           ' animation completes, and its height when the width
                                           ' animation completes, so both sides end at 908 by 532.
                                           If TypeOf Janela Is JaltaRioJanela_Host Then Janela.Width = _Pesquisa_Vendedores.MinWidth
                                       End Sub, False)
        Modulo_Animacoes.Animar_Largura(Me_, CInt(Me_.ActualWidth), CInt(_Pesquisa_Vendedores.MinWidth), Nothing, Tempo, 0,
                                        Sub()
                                            _Pesquisa_Vendedores.Opacity = 0
                                            ' Opened with the lookup field's current text and the
                                            ' field itself, with DatePicker_Data_Inicial passed
                                            ' alongside.
                                            _Pesquisa_Vendedores.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, DatePicker_Data_Inicial, Busca_Vendedor.Text, New Thickness(10, 10, 10, 10), Busca_Vendedor, False, True, True, True, True)
                                            _Pesquisa_Vendedores.Exibir(Tempo, 0)
                                            Me_.Width = _Pesquisa_Vendedores.MinWidth
                                            If TypeOf Janela Is JaltaRioJanela_Host Then Janela.Height = _Pesquisa_Vendedores.MinHeight
                                        End Sub, False)
    End Sub
    ''' <summary>
    ''' Shrinks back to Tela_Raiz's minimum size whether or not the search was cancelled; these
    ''' calls pass True as the last argument, where the opening calls pass False.
    ''' </summary>
    Private Sub _Pesquisa_Vendedores_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Vendedores.Terminou_Pesquisa
        Dim Botao = Janela_Responsavel
        Dim Me_ As FrameworkElement = Me
        Modulo_Animacoes.Animar_Altura(Me_, CInt(Me_.ActualHeight), CInt(Tela_Raiz.MinHeight), Nothing, Tempo, 0, Sub() Me_.Height = Tela_Raiz.MinHeight, True)
        Modulo_Animacoes.Animar_Largura(Me_, CInt(Me_.ActualWidth), CInt(Tela_Raiz.MinWidth), Nothing, Tempo, 0, Sub() Me_.Width = Tela_Raiz.MinWidth, True)
        ' A cancelled search or a missing entity leaves the seller 1 detail untouched.
        If Cancelado = False Then
            If Entidade_Selecionada Is Nothing = True Then Exit Sub
            ' The three values are written while Desabilita_Buscas is True; it is set back to
            ' False afterwards, and skipping that reset would leave it True.
            Controlador.Detalhe_Vendedor_1.Desabilita_Buscas = True
            ' Ordem goes to Valor_Salvar, Codigo to the key and Apelido to the displayed detail.
            Controlador.Detalhe_Vendedor_1.Valor_Salvar = Entidade_Selecionada.Ordem
            Controlador.Detalhe_Vendedor_1.Valor_Chave = Entidade_Selecionada.Codigo
            Controlador.Detalhe_Vendedor_1.Valor_Detalhe = Entidade_Selecionada.Apelido
            Controlador.Detalhe_Vendedor_1.Desabilita_Buscas = False
        End If
    End Sub
    ''' <summary>
    ''' Same flow as the seller 1 lookup, but with its own search instance and the seller 2 field.
    ''' </summary>
    Private Sub Busca_Vendedor2_Clicou_Lupa(ByVal sender As System.Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Busca_Vendedor2.Clicou_Lupa
        _Pesquisa_Vendedores2 = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Vendedores 2 - Busca", New String() {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New Tela_Funcionarios_Busca_Filtro, , , , , , , "Últimos Acessados", , , , ,
                                                                                             Controlador:=New S9_Classes.Classe_Funcionarios(Id_Gerente:=False))


        AddHandler _Pesquisa_Vendedores2.Alterou_Template, Sub(send, Nome_Template) _Pesquisa_Vendedores2.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_Funcionarios")
        With _Pesquisa_Vendedores2.Controlador.Controlador_Filtro
            .Todos_Vendedor_Tecnico = True
            .Registros_Pagina = 3
        End With


        _Pesquisa_Vendedores2.MinHeight = 532
        _Pesquisa_Vendedores2.MinWidth = 908

        Dim Janela = Janela_Responsavel
        Dim Me_ As FrameworkElement = Me

        Modulo_Animacoes.Animar_Altura(Me_, CInt(Me_.ActualHeight), CInt(_Pesquisa_Vendedores2.MinHeight), Nothing, Tempo, 0,
                                       Sub()
                                           Me_.Height = _Pesquisa_Vendedores2.MinHeight
                                           If TypeOf Janela Is JaltaRioJanela_Host Then Janela.Width = _Pesquisa_Vendedores2.MinWidth
                                       End Sub, False)
        Modulo_Animacoes.Animar_Largura(Me_, CInt(Me_.ActualWidth), CInt(_Pesquisa_Vendedores2.MinWidth), Nothing, Tempo, 0,
                                        Sub()
                                            _Pesquisa_Vendedores2.Opacity = 0
                                            _Pesquisa_Vendedores2.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, DatePicker_Data_Inicial, Busca_Vendedor2.Text, New Thickness(10, 10, 10, 10), Busca_Vendedor2, False, True, True, True, True)
                                            _Pesquisa_Vendedores2.Exibir(Tempo, 0)
                                            Me_.Width = _Pesquisa_Vendedores2.MinWidth
                                            If TypeOf Janela Is JaltaRioJanela_Host Then Janela.Height = _Pesquisa_Vendedores2.MinHeight
                                        End Sub, False)

    End Sub
    ''' <summary>
    ''' Mirrors the seller 1 handler, writing into Detalhe_Vendedor_2.
    ''' </summary>
    Private Sub _Pesquisa_Vendedores2_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Vendedores2.Terminou_Pesquisa
        Dim Botao = Janela_Responsavel
        Dim Me_ As FrameworkElement = Me
        Modulo_Animacoes.Animar_Altura(Me_, CInt(Me_.ActualHeight), CInt(Tela_Raiz.MinHeight), Nothing, Tempo, 0, Sub() Me_.Height = Tela_Raiz.MinHeight, True)
        Modulo_Animacoes.Animar_Largura(Me_, CInt(Me_.ActualWidth), CInt(Tela_Raiz.MinWidth), Nothing, Tempo, 0, Sub() Me_.Width = Tela_Raiz.MinWidth, True)
        If Cancelado = False Then
            If Entidade_Selecionada Is Nothing = True Then Exit Sub
            Controlador.Detalhe_Vendedor_2.Desabilita_Buscas = True
            Controlador.Detalhe_Vendedor_2.Valor_Salvar = Entidade_Selecionada.Ordem
            Controlador.Detalhe_Vendedor_2.Valor_Chave = Entidade_Selecionada.Codigo
            Controlador.Detalhe_Vendedor_2.Valor_Detalhe = Entidade_Selecionada.Apelido
            Controlador.Detalhe_Vendedor_2.Desabilita_Buscas = False
        End If
    End Sub
    Private Sub Busca_Comissionado_Clicou_Lupa(ByVal sender As System.Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Busca_Comissionado.Clicou_Lupa
        ' Searches Cli_For records, with Cli_For_Movimento as the type the search returns.
        _Pesquisa_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Comissionados - Busca", New String() {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New CustomerSupplierSearchFilterView, , , , , , , "Últimos Acessados", , , , ,
                                                                                        Controlador:=New S9_Classes.Classe_Cli_For(False))

        AddHandler _Pesquisa_Cliente.Alterou_Template, Sub(send, Nome_Template) _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")
        ' Sets the photo flag for the starting layout; the handler above applies it on later
        ' template changes.
        _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = (_Pesquisa_Cliente.Layout_Inicial = "Busca_Completa_CliFor")

        With _Pesquisa_Cliente.Controlador.Controlador_Filtro
            .Limpar_Propriedades()
            .Tipo_Cliente = False
            .Tipo_Comissionado = True
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = False
            .Tipo_Funcionario = False
            .Todos_Ativo_Inativo = False
            .Ativo = True
            .Registros_Pagina = 3
        End With

        _Pesquisa_Cliente.MinHeight = 532
        _Pesquisa_Cliente.MinWidth = 908

        Dim Janela = Janela_Responsavel
        Dim Me_ As FrameworkElement = Me
        ' Sizes from Altura_Minima and Largura_Minima with a literal duration of 100, not from
        ' MinHeight, MinWidth and Tempo as the seller lookups do.
        Modulo_Animacoes.Animar_Altura(Me_, CInt(Me_.ActualHeight), CInt(_Pesquisa_Cliente.Altura_Minima), Nothing, 100, 0,
                                       Sub()
                                           Me_.Height = _Pesquisa_Cliente.Altura_Minima
                                           If TypeOf Janela Is JaltaRioJanela_Host Then Janela.Width = _Pesquisa_Cliente.Largura_Minima
                                       End Sub, False)
        Modulo_Animacoes.Animar_Largura(Me_, CInt(Me_.ActualWidth), CInt(_Pesquisa_Cliente.Largura_Minima), Nothing, 100, 0,
                                        Sub()
                                            _Pesquisa_Cliente.Opacity = 0
                                            ' Passes the control buttons' Mostrar_Chanfro where
                                            ' the seller lookups pass True.
                                            _Pesquisa_Cliente.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, DatePicker_Data_Inicial, Busca_Comissionado.Text, New Thickness(10, 10, 10, 10), Busca_Comissionado, False, Botoes_Controle_Tela.Mostrar_Chanfro, True, True, True)
                                            _Pesquisa_Cliente.Exibir(100, 0)
                                            Me_.Width = _Pesquisa_Cliente.Largura_Minima
                                            If TypeOf Janela Is JaltaRioJanela_Host Then Janela.Height = _Pesquisa_Cliente.Altura_Minima
                                        End Sub, False)

    End Sub
    ''' <summary>
    ''' The result arrives as Cli_For_Movimento and is cast to Cli_For; DirectCast throws
    ''' InvalidCastException if the object is not a Cli_For.
    ''' </summary>
    Private Sub _Pesquisa_Cliente_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Cliente.Terminou_Pesquisa
        Dim Botao = Janela_Responsavel
        Dim Me_ As FrameworkElement = Me
        Modulo_Animacoes.Animar_Altura(Me_, CInt(Me_.ActualHeight), CInt(Tela_Raiz.MinHeight), Nothing, 100, 0, Sub() Me_.Height = Tela_Raiz.MinHeight, True)
        Modulo_Animacoes.Animar_Largura(Me_, CInt(Me_.ActualWidth), CInt(Tela_Raiz.MinWidth), Nothing, 100, 0, Sub() Me_.Width = Tela_Raiz.MinWidth, True)
        ' A missing entity or a cancelled search both leave the detail untouched, the same outcome
        ' as the seller handlers with the checks in the other order.
        If Entidade_Selecionada Is Nothing = False Then
            If Cancelado Then Exit Sub
            Controlador.Detalhe_Comissionado.Valor_Chave = DirectCast(Entidade_Selecionada, Cli_For).Codigo
            ' Stores Nome rather than Apelido, and writes without toggling Desabilita_Buscas.
            Controlador.Detalhe_Comissionado.Valor_Detalhe = CType(Entidade_Selecionada, Cli_For).Nome
            Controlador.Detalhe_Comissionado.Valor_Salvar = DirectCast(Entidade_Selecionada, Cli_For).Ordem
        End If
    End Sub
    Private Sub B_Ajuda_Rel_Tipo_Recebimento_Vendedor_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles B_Ajuda_Rel_Tipo_Recebimento_Vendedor.MouseUp
        ' Static, so the help popup survives between clicks.
        Static Tela_Ajuda As Ajuda_Rel_Tipo_Recebimento_Vendedor
        ' A new popup is created only when none exists or the last one is closed, so clicking
        ' while it is open does nothing.
        If Tela_Ajuda Is Nothing = True OrElse Tela_Ajuda.Situacao = JaltaRioPopup_Situacao.Popup_Fechado Then
            Tela_Ajuda = New Ajuda_Rel_Tipo_Recebimento_Vendedor
            Tela_Ajuda.Mostrar(Me, B_Ajuda_Rel_Tipo_Recebimento_Vendedor)
        End If
    End Sub

End Class
