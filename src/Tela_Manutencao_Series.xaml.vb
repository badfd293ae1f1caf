' Runs a docked WPF screen for maintaining product serial numbers. The user picks a product of the
' serial type, then one of that product's serials, and either swaps it for the text typed in
' Text_Serie_Nova or updates its availability, depending on Combo_Operacao. The product lookup
' (_Detalhe_Prod_Serv) supplies the Ordem that filters the serial lookup
' (_Detalhe_Prod_Serv_Serie), and Gravar passes the chosen serial row to the current Controlador.
' Reiniciar replaces the controller, clears the serial selection and rebinds, and it runs on
' construction, on F5, on an operation change and after each successful save. While either search
' popup is open the screen grows to fit it, and it shrinks back to Tela_Raiz's minimum size when
' the popup unloads.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados
Imports S9_Funcoes

Public Class Tela_Manutencao_Series
    Inherits JaltaRioTela_Acoplavel

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below can attach; the Linha_DetalheChanged event
    ''' of this object drives the product-type check at the end of the class.
    ''' </summary>
    Dim WithEvents _Detalhe_Prod_Serv As Detalhe_Prod_Serv
    ''' <summary>
    ''' Its Filtro reads the product lookup's current Linha_Detalhe, so it only makes sense once a
    ''' product has been chosen.
    ''' </summary>
    Dim WithEvents _Detalhe_Prod_Serv_Serie As Detalhes_Sub_Tabela(Of Prod_Serv_Serie)

    ''' <summary>
    ''' Replaced by a fresh instance on every Reiniciar, so Gravar always works with a controller
    ''' that holds no state from an earlier operation.
    ''' </summary>
    Public Property Controlador As Classe_Movimento_Manutencao_Series

    Public ReadOnly Property Detalhe_Prod_Serv As Detalhe_Prod_Serv
        Get
            Return _Detalhe_Prod_Serv
        End Get
    End Property

    Public ReadOnly Property Detalhe_Prod_Serv_Serie As Detalhes_Sub_Tabela(Of Prod_Serv_Serie)
        Get
            Return _Detalhe_Prod_Serv_Serie
        End Get
    End Property

    ''' <summary>
    ''' WPF can raise Loaded more than once for the same element, so this flag limits the initial
    ''' focus move to the first time.
    ''' </summary>
    Dim _initialFocusSet As Boolean

    Public Sub New()
        InitializeComponent()

        ' The product lookup writes into the Busca_Produto box; the style names and flags are
        ' passed through as they stand.
        _Detalhe_Prod_Serv = New Detalhe_Prod_Serv(Me.Busca_Produto,
                "Estilo_Borda_Externa_Movimento", "Estilo_Expander_Busca_Movimento", True, True)

        _Detalhe_Prod_Serv_Serie = New Detalhes_Sub_Tabela(Of Prod_Serv_Serie)(Ambiente.Banco_Dados.Conexao_Shop9, "Serie", "Serie", "Ordem")
        ' A typed serial is looked up among the chosen product's, as the search lists them.
        _Detalhe_Prod_Serv_Serie.Filtro = Function(F) F.Ordem_Prod_Serv = _Detalhe_Prod_Serv.Linha_Detalhe.Ordem

        ' Reiniciar(True) sets the combo to index 0, sets focus on Busca_Produto and binds
        ' DataContext before the screen is first shown.
        Reiniciar(True)

        Me.DataContext = Me

    End Sub

    Private Sub Tela_Manutencao_Series_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        If _initialFocusSet = False Then
            _initialFocusSet = True

            ' Hands keyboard focus to the next focusable element so typing can begin without a
            ' click.
            Me.MoveFocus(New System.Windows.Input.TraversalRequest(Windows.Input.FocusNavigationDirection.Next))
        End If
    End Sub

    Private Sub Tela_Manutencao_Series_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Every key is marked handled up front, and Case Else clears the flag so keys other than
        ' F2, Escape and F5 keep their normal behaviour.
        e.Handled = True

        Select e.Key
            Case Key.F2
                ' The shortcuts obey the buttons' enabled state, and focusing the button first
                ' means a text box whose binding updates on lost focus commits its value before
                ' the save runs.
                If Me.B_Gravar.IsEnabled = True Then
                    Me.B_Gravar.Focus()
                    B_Gravar_Click()
                End If

            Case Key.Escape
                Me.Cabecalho.Fechar()

            Case Key.F5
                If Me.B_Reiniciar.IsEnabled = True Then
                    Me.B_Reiniciar.Focus()
                    B_Reiniciar_Click()
                End If

            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub Combo_Operacao_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles Combo_Operacao.SelectionChanged
        Funcoes.Limpa_Mensagens_Erro(Me)

        ' Zerar_Combo is False here so the newly chosen operation is kept; passing True would
        ' force index 0 and raise this event again.
        Reiniciar(False)
    End Sub

    Private Sub Busca_Produto_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Busca_Produto.Clicou_Lupa

        ' Both the basic and the advanced filter sets are limited to serial-type products before
        ' the search opens.
        _Detalhe_Prod_Serv.Controlador_Filtros.Tipo_Edicao = False
        _Detalhe_Prod_Serv.Controlador_Filtros.Tipo_Grade = False
        _Detalhe_Prod_Serv.Controlador_Filtros.Tipo_Normal = False
        _Detalhe_Prod_Serv.Controlador_Filtros.Tipo_Lote = False
        _Detalhe_Prod_Serv.Controlador_Filtros.Tipo_Servico = False
        _Detalhe_Prod_Serv.Controlador_Filtros.Tipo_Serie = True

        _Detalhe_Prod_Serv.Controlador_Filtros_Avancado.Tipo_Edicao = False
        _Detalhe_Prod_Serv.Controlador_Filtros_Avancado.Tipo_Grade = False
        _Detalhe_Prod_Serv.Controlador_Filtros_Avancado.Tipo_Normal = False
        _Detalhe_Prod_Serv.Controlador_Filtros_Avancado.Tipo_Lote = False
        _Detalhe_Prod_Serv.Controlador_Filtros_Avancado.Tipo_Servico = False
        _Detalhe_Prod_Serv.Controlador_Filtros_Avancado.Tipo_Serie = True

        _Detalhe_Prod_Serv.Selecionar(Me.Tela_Raiz, Me.Tela_Em_Si, "Produtos - Busca", Busca_Produto, Busca_Produto.Text, , Busca_Produto)

        ' Looks for the advanced search screen that Selecionar may have added to Tela_Raiz; when
        ' none is present the screen keeps its size.
        Dim Tela = DirectCast((From telas As UIElement In Tela_Raiz.Children Where telas.GetType = GetType(Tela_Busca_ProdServ_Avancada)).FirstOrDefault, Tela_Busca_ProdServ_Avancada)
        If Not Tela Is Nothing Then
            Dim Janela As Window = Me.Janela_Responsavel
            Dim Elemento As FrameworkElement = Me
            ' Fixed size the screen grows to while the advanced search is shown.
            Dim Altura As Decimal = 512
            Dim Largura As Decimal = 888

            ' When the search closes, height and width animate back to Tela_Raiz's minimums, and
            ' each completion callback sets the final value.
            AddHandler Tela.Unloaded, Sub()
                                          Animar_Altura(Elemento, CInt(Elemento.ActualHeight), CInt(Tela_Raiz.MinHeight), Nothing, 100, 0,
                                                        Sub() Elemento.Height = Tela_Raiz.MinHeight, True)
                                          Animar_Largura(Elemento, CInt(Elemento.ActualWidth), CInt(Tela_Raiz.MinWidth), Nothing, 100, 0,
                                                         Sub() Elemento.Width = Tela_Raiz.MinWidth, True)
                                      End Sub

            AddHandler Tela.Loaded, Sub()
                                        ' In each completion callback the height animation sets
                                        ' the host window's width and the width animation sets its
                                        ' height, so the window reaches both target dimensions
                                        ' only after both animations have finished.
                                        Animar_Altura(Elemento, CInt(Elemento.ActualHeight), CInt(Altura), Nothing, 100, 0,
                                                      Sub()
                                                          Elemento.Height = CDbl(Altura)
                                                          If TypeOf Janela Is JaltaRioJanela_Host Then
                                                              Janela.Width = CDbl(Largura)
                                                          End If
                                                      End Sub, False)
                                        Animar_Largura(Elemento, CInt(Elemento.ActualWidth), CInt(Largura), Nothing, 100, 0,
                                                       Sub()
                                                           Elemento.Width = CDbl(Largura)
                                                           If TypeOf Janela Is JaltaRioJanela_Host Then
                                                               Janela.Height = CDbl(Altura)
                                                           End If
                                                       End Sub, False)
                                    End Sub
        End If
    End Sub

    ''' <summary>
    ''' The three serial boxes share one lookup routine, and each passes itself in so that box
    ''' receives the chosen serial.
    ''' </summary>
    Private Sub Busca_Serie_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Serie.Clicou_Lupa
        Exibir_Detalhe_Prod_Serv_Serie(Busca_Serie)
    End Sub

    Private Sub Busca_Serie_Indisponivel_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Serie_Indisponivel.Clicou_Lupa
        Exibir_Detalhe_Prod_Serv_Serie(Busca_Serie_Indisponivel)
    End Sub

    Private Sub Busca_Serie_Disponivel_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Serie_Disponivel.Clicou_Lupa
        Exibir_Detalhe_Prod_Serv_Serie(Busca_Serie_Disponivel)
    End Sub

    Private Sub B_Gravar_Click() Handles B_Gravar.Click
        Gravar()
    End Sub

    Private Sub B_Reiniciar_Click() Handles B_Reiniciar.Click
        Reiniciar(True)
    End Sub

    Private Sub Reiniciar(ByVal Zerar_Combo As Boolean)

        ' A new controller drops anything left over from the previous operation.
        Me.Controlador = New Classe_Movimento_Manutencao_Series

        Me.Detalhe_Prod_Serv_Serie.Inicializar()

        Funcoes.Limpa_Mensagens_Erro(Me)

        Text_Serie_Nova.Text = String.Empty

        ' Assigning the same object again would not count as a change, so clearing DataContext
        ' first forces every binding to read its values afresh, including the new Controlador.
        Me.DataContext = Nothing
        Me.DataContext = Me

        If Zerar_Combo = True Then
            Combo_Operacao.SelectedIndex = 0
        End If

        Busca_Produto.Focus()
    End Sub

    Private Sub Exibir_Detalhe_Prod_Serv_Serie(ByVal Componente As JaltaRioControls.JaltaRioTextBox)
        ' Two guards come before the serial search: a product must be chosen, and it must be of
        ' the serial type; each failure shows a dialog and an error on Busca_Produto.
        If String.IsNullOrEmpty(_Detalhe_Prod_Serv.Codigo) Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Selecione ao menos um produto para escolher a série.", Busca_Produto)
            Busca_Produto.Mensagem_Erro = "Selecione ao menos um produto para escolher a série."
            Exit Sub
        End If

        If _Detalhe_Prod_Serv.Linha_Detalhe.Tipo <> JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Serie) Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Selecione um produto do tipo série, Favor corrigir.", Busca_Produto)
            Busca_Produto.Mensagem_Erro = "Selecione um produto do tipo série. Favor corrigir."
            Exit Sub
        End If

        ' The search filters on the product's Ordem, searches and lists the "Serie" column under
        ' the "Série" header, and starts from the text already in the clicked box.
        _Detalhe_Prod_Serv_Serie.Selecionar(Tela_Raiz, Tela_Em_Si, "Séries - Busca", Componente, Nothing, Componente.Text, Nothing,
                   Function(F) F.Ordem_Prod_Serv = _Detalhe_Prod_Serv.Linha_Detalhe.Ordem, New String() {"Serie"}, "Serie", New String() {"Série"}, , , Componente)

        Dim Tela = DirectCast((From telas As UIElement In Tela_Raiz.Children Where telas.GetType = GetType(Tela_Busca_Basicos(Of Prod_Serv_Serie, Prod_Serv_Serie))).FirstOrDefault, Tela_Busca_Basicos(Of Prod_Serv_Serie, Prod_Serv_Serie))
        If Not Tela Is Nothing Then
            Dim Janela As Window = Me.Janela_Responsavel
            Dim Elemento As FrameworkElement = Me
            ' The popup's padding is added to a fixed content size; for example, padding of 10 top
            ' and 10 bottom gives a height of 392 + 20 = 412.
            Dim Altura As Decimal = CDec(392 + (Tela.Padding.Top + Tela.Padding.Bottom))
            Dim Largura As Decimal = CDec(508 + (Tela.Padding.Right + Tela.Padding.Left))

            AddHandler Tela.Unloaded, Sub()
                                          Animar_Altura(Elemento, CInt(Elemento.ActualHeight), CInt(Tela_Raiz.MinHeight), Nothing, 100, 0,
                                                        Sub() Elemento.Height = Tela_Raiz.MinHeight, True)
                                          Animar_Largura(Elemento, CInt(Elemento.ActualWidth), CInt(Tela_Raiz.MinWidth), Nothing, 100, 0,
                                                         Sub() Elemento.Width = Tela_Raiz.MinWidth, True)
                                      End Sub

            AddHandler Tela.Loaded, Sub()
                                        Animar_Altura(Elemento, CInt(Elemento.ActualHeight), CInt(Altura), Nothing, 100, 0,
                                                      Sub()
                                                          Elemento.Height = CDbl(Altura)
                                                          If TypeOf Janela Is JaltaRioJanela_Host Then
                                                              Janela.Width = CDbl(Largura)
                                                          End If
                                                      End Sub, False)
                                        Animar_Largura(Elemento, CInt(Elemento.ActualWidth), CInt(Largura), Nothing, 100, 0,
                                                       Sub()
                                                           Elemento.Width = CDbl(Largura)
                                                           If TypeOf Janela Is JaltaRioJanela_Host Then
                                                               Janela.Height = CDbl(Altura)
                                                           End If
                                                       End Sub, False)
                                    End Sub
        End If
    End Sub

    ''' <summary>
    ''' Async Sub: the Click or F2 caller returns at the first Await, and the rest of the method
    ''' resumes on the UI thread.
    ''' </summary>
    Private Async Sub Gravar()

        ' The serial row is read before awaiting; Trocar_Serie also receives the new serial text.
        Dim Detalhe = _Detalhe_Prod_Serv_Serie.Linha_Detalhe

        ' Index 1 updates availability and index 0 swaps the serial; any other index skips both
        ' calls and goes straight to the confirmation and reset.
        If Combo_Operacao.SelectedIndex = 1 Then

            '     Se disponível desaloca, se indisponível reaparece.

            Dim Res = Await Controlador.Atualizar_Disponibilidade(Detalhe)

            ' On an error the screen is left as it is, with no reset, so the user can correct the
            ' input and save again.
            If Not String.IsNullOrEmpty(Res.Mensagem_Erro) Then
                Mensagem_Erro(Me, Me.Tela_Raiz, Me.Tela_Em_Si, Res.Mensagem_Erro)
                Exit Sub
            End If
        ElseIf Combo_Operacao.SelectedIndex = 0 Then

            '     Grava a alteração trocando a série do item no movimento

            Dim Res = Await Controlador.Trocar_Serie(Detalhe, Text_Serie_Nova.Text)

            If Not String.IsNullOrEmpty(Res.Mensagem_Erro) Then
                Mensagem_Erro(Me, Me.Tela_Raiz, Me.Tela_Em_Si, Res.Mensagem_Erro)
                Exit Sub
            End If
        End If

        ' Msg starts empty, so the check below always passes and the confirmation text is chosen
        ' by the operation.
        Dim Msg As String = ""
        Dim Comp As Control = Nothing

        If String.IsNullOrEmpty(Msg) Then
            If Combo_Operacao.SelectedIndex = 0 Then
                Msg = "Série alterada."
            Else
                Msg = "Aham!"
            End If

            ' B_Reiniciar is passed as the dialog's origin component.
            Comp = B_Reiniciar
        End If

        Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Msg,
            Tamanho:=Tamanhos_Dialogo_Modal.Medio, Componente_Origem:=Comp, Alinhamento_Texto:=TextAlignment.Center)

        ' After a successful save the whole screen resets, including the combo back to the serial
        ' swap.
        Reiniciar(True)
    End Sub

    ''' <summary>
    ''' Runs whenever the product lookup's row changes; a row that is Nothing or has Ordem of zero
    ''' or less is ignored, which covers a cleared lookup.
    ''' </summary>
    Private Sub _Detalhe_Prod_Serv_Linha_DetalheChanged() Handles _Detalhe_Prod_Serv.Linha_DetalheChanged
        If _Detalhe_Prod_Serv.Linha_Detalhe Is Nothing Then
            Exit Sub
        Else
            If _Detalhe_Prod_Serv.Linha_Detalhe.Ordem <= 0 Then
                Exit Sub
            End If
        End If

        ' This check only warns and leaves the product selected; Exibir_Detalhe_Prod_Serv_Serie
        ' checks the type again before opening the serial search.
        If _Detalhe_Prod_Serv.Linha_Detalhe.Tipo <> JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Serie) Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Selecione um produto do tipo série. Favor corrigir.", Busca_Produto)

            Busca_Produto.Mensagem_Erro = "Selecione um produto do tipo série. Favor corrigir."
        End If
    End Sub
End Class
