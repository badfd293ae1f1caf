' Handles the general tab of a record whose data and actions belong to the parent screen in
' Tela_Pai, so every handler here reads from or calls into that screen and its Controlador. The
' code box is validated on exit and, depending on where focus went, loads the record with that
' code. Banks and suppliers are picked through lookup screens. A chosen or newly registered
' supplier is written into Controlador.Detalhe_Fornecedor. Tela_Pai must be assigned before any of
' these events fire.
Imports System.Data.Entity
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Ambiente.Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Public Class UC_Contas_Bancarias_Geral
    Inherits UserControl

#Region " Atributos & Objetos "

#Region " Auxiliares "
    ''' <summary>
    ''' Replaced by a new search screen on each magnifier click; because the field is WithEvents,
    ''' Terminou_Pesquisa follows whichever instance is current.
    ''' </summary>
    WithEvents _Pesquisa_Fornecedor As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)
#End Region

    Public Property Tela_Pai As Tela_Contas_Bancarias

#End Region

#Region " Codigo "

    ''' <summary>
    ''' Rewrites the code to "0" when it is not a number from 1 to 30000, then opens that code
    ''' unless focus moved to Novo or Voltar, or to Gravar with no clash. For example, "30001"
    ''' becomes "0" and nothing loads. "150" with focus on Gravar loads only if
    ''' Busca_Codigo_Repetido returns something other than an empty string.
    ''' </summary>
    Private Sub Codigo_LostFocus(sender As Object, e As RoutedEventArgs) Handles Codigo.LostFocus

        If Codigo.IsEnabled = False Then Exit Sub

        ' The rewrite to "0" happens only while DChecker is paused, and the pause ends right
        ' after.
        Tela_Pai.DChecker.Pausado = True

        ' Or evaluates every operand, but Val returns 0 for text that is not a number, so nothing
        ' throws here.
        If IsNumeric(Codigo.Text) = False Or Val(Codigo.Text) < 1 Or Val(Codigo.Text) > 30000 Then
            Codigo.Text = "0"
        End If

        Tela_Pai.DChecker.Pausado = False

        If Codigo.Text = "0" Then Exit Sub

        ' Keyboard.FocusedElement is the control that took focus, so a click on a toolbar button
        ' decides whether the record loads.
        If TypeOf Keyboard.FocusedElement Is Button Then
            Select Case CType(Keyboard.FocusedElement, Button).Name
                Case Tela_Pai.B_Novo.Name
                    Exit Sub
                Case Tela_Pai.B_Gravar.Name
                    If Tela_Pai.Controlador.Busca_Codigo_Repetido(Val(Codigo.Text)) = "" Then
                        Exit Sub
                    End If
                Case Tela_Pai.B_Voltar.Name
                    Exit Sub
            End Select
        End If

        ' CInt cannot overflow here because the range check above limits the code to 1 to 30000.
        Tela_Pai.Editar(CInt(Codigo.Text), True, CInt(Codigo.Text))

    End Sub
    Public Sub Codigo_Clicou_Proximo_Codigo(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Codigo.Clicou_Proximo_Codigo
        Tela_Pai.Proximo_Codigo()
    End Sub
    ''' <summary>
    ''' Space is blocked at key level because it does not always arrive through TextInput.
    ''' </summary>
    Private Sub Geral_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Codigo.PreviewKeyDown, Agencia.PreviewKeyDown, Conta.PreviewKeyDown
        If e.Key = Key.Space Then e.Handled = True
    End Sub
    Private Sub Geral_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles Codigo.PreviewTextInput, Agencia.PreviewTextInput, Conta.PreviewTextInput
        ' An empty result from Verifica_Tecla_Integer rejects the typed text, so these boxes
        ' accept only what that check allows.
        If Funcoes.Verifica_Tecla_Integer(e.Text) = "" Then
            e.Handled = True
        End If
    End Sub

#End Region

#Region " Grid Conteudo "

    Private Sub Banco_Busca_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Banco_Busca.Clicou_Lupa
        ' The text already in the box is passed on as the starting search term.
        Tela_Pai.Controlador.Detalhe_Banco.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Bancos - Busca", Gerente, Nothing, CType(Banco_Busca, JaltaRioTextBox).Text,
                                                      Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(200, 70, 200, 70), Banco_Busca, False, False,
                                                      Estilo_Borda_Fundo_Modulos.Moderno, Nothing, 0, True, True, True, "")
    End Sub
    Private Sub Fornecedor_Busca_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Fornecedor_Busca.Clicou_Lupa
        ' A new search screen is built on each click, offering three layouts and sorting by Nome.
        _Pesquisa_Fornecedor = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Fornecedores - Busca",
                                                                                                                               New String() {"Busca_Simples_CliFor",
                                                                                                                                             "Busca_Media_CliFor",
                                                                                                                                             "Busca_Completa_CliFor"},
                                                                                                                               "", "", "Nome", New CustomerSupplierSearchFilterView, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados",
                                                                                                                               Nothing, True, Nothing, False, Versao_Shop.Shop9, New Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)

        ' Any change of layout turns photo loading on, even after opening on a layout that had it
        ' off.
        AddHandler _Pesquisa_Fornecedor.Alterou_Template, Sub() _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = True

        ' Photos are loaded at first only when the screen opens on the complete layout.
        _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = If(_Pesquisa_Fornecedor.Layout_Inicial = "Busca_Completa_CliFor", True, False)

        With CType(_Pesquisa_Fornecedor.Controlador, Classe_Cli_For).Controlador_Filtro
            ' The filter is cleared first so that earlier settings do not carry over, and it is
            ' then limited to active suppliers, three per page.
            .Limpar_Propriedades()

            .Tipo_Cliente = False
            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = True
            .Tipo_Funcionario = False
            .Registros_Pagina = 3
            .Ativo = True
        End With

        ' The search screen is never smaller than this control's current rendered size.
        Me._Pesquisa_Fornecedor.MinHeight = Me.ActualHeight
        Me._Pesquisa_Fornecedor.MinWidth = Me.ActualWidth

        _Pesquisa_Fornecedor.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Limite_Credito, CType(Fornecedor_Busca, JaltaRioTextBox).Text, New Thickness(30, 25, 30, 25), Fornecedor_Busca, False, Tela_Pai.Botoes_Controle_Tela2.Mostrar_Chanfro, True, True, True)

    End Sub
    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Fornecedor.Terminou_Pesquisa

        ' When the search is cancelled, the current supplier stays as it was.
        If Cancelado = False Then
            ' The code, Ordem and name are written only while Desabilita_Buscas is True. The
            ' entity must really be a Cli_For, or the cast throws.
            Tela_Pai.Controlador.Detalhe_Fornecedor.Desabilita_Buscas = True

            Tela_Pai.Controlador.Detalhe_Fornecedor.Valor_Chave = CType(Entidade_Selecionada, Cli_For).Codigo
            Tela_Pai.Controlador.Detalhe_Fornecedor.Valor_Salvar = CType(Entidade_Selecionada, Cli_For).Ordem
            Tela_Pai.Controlador.Detalhe_Fornecedor.Valor_Detalhe = CType(Entidade_Selecionada, Cli_For).Nome

            Tela_Pai.Controlador.Detalhe_Fornecedor.Desabilita_Buscas = False
        End If

    End Sub
    Private Sub Inativa_Checked_Unchecked(sender As Object, e As RoutedEventArgs) Handles Inativa.Checked, Inativa.Unchecked
        ' Both the checked and unchecked events are forwarded to the parent screen.
        Tela_Pai.Sobe_Desce_Inativo(Inativa.IsChecked)
    End Sub
    Private Sub B_Ajuda_Agencia_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Agencia.MouseUp
        ' The Static variable keeps one popup per button across clicks. A new popup is made only
        ' when none exists or the last one is hidden, so repeated clicks do not stack popups.
        Static Ajuda_Agencia As Ajuda_Agencia_Contas_Bancarias
        If Ajuda_Agencia Is Nothing OrElse Ajuda_Agencia.Situacao = JaltaRioPopup_Situacao.Escondido Then
            Ajuda_Agencia = New Ajuda_Agencia_Contas_Bancarias
            Ajuda_Agencia.Mostrar(Me, B_Ajuda_Agencia, Nothing)
        End If
    End Sub
    Private Sub B_Ajuda_Conta_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Conta.MouseUp
        Static Ajuda_Conta As Ajuda_Conta_Contas_Bancarias
        If Ajuda_Conta Is Nothing OrElse Ajuda_Conta.Situacao = JaltaRioPopup_Situacao.Escondido Then
            Ajuda_Conta = New Ajuda_Conta_Contas_Bancarias
            Ajuda_Conta.Mostrar(Me, B_Ajuda_Conta, Nothing)
        End If
    End Sub
    Private Sub B_Ajuda_Fornecedor_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Fornecedor.MouseUp
        Static Ajuda_Fornecedor As Ajuda_Fornecedor_Contas_Bancarias
        If Ajuda_Fornecedor Is Nothing OrElse Ajuda_Fornecedor.Situacao = JaltaRioPopup_Situacao.Escondido Then
            Ajuda_Fornecedor = New Ajuda_Fornecedor_Contas_Bancarias
            Ajuda_Fornecedor.Mostrar(Me, B_Ajuda_Fornecedor, Nothing)
        End If
    End Sub
    Private Sub Nome_LostFocus(sender As Object, e As RoutedEventArgs) Handles Nome.LostFocus
        ' The duplicate-name check runs only while Ordem is 0; records with a nonzero Ordem skip
        ' it.
        If Tela_Pai.Controlador.Linha.Ordem <> 0 Then Exit Sub

        Dim Busca As Long = Tela_Pai.Controlador.Busca_Nome_Repetido(CType(Nome, JaltaRioTextBox).Text)

        ' A result of 0 means no other record uses the name. Otherwise the warning names the code
        ' found, for example "já está em uso pelo código 12."
        If Busca = 0 Then
            Nome.Mensagem_Atencao = ""
        Else
            Nome.Mensagem_Atencao = "O nome digitado já está em uso pelo código " & Busca & "."
        End If

    End Sub
    Private Sub B_Adicionar_Fornecedor_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Fornecedor.Click

        ' The registration screen needs Menu_Pai, so the user is told and nothing opens when it is
        ' missing.
        If Tela_Pai.Menu_Pai Is Nothing Then
            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Menu pai não informado.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno,
                                      Nothing, B_Adicionar_Fornecedor, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        Dim SupplierScreen As New Tela_Cli_For
        ' Saving on the registration screen fills the supplier field, and closing it returns focus
        ' here.
        AddHandler SupplierScreen.Gravou_Cli_For, AddressOf Gravou_Cadastro_Fornecedor
        AddHandler SupplierScreen.Fechou_Tela, AddressOf Apos_Fechar_Cadastro_Fornecedor

        SupplierScreen.Exibir_Sem_Tela_Busca(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Visibility.Visible, "F",
                                              Tela_Pai.Abriu_Sem_Tela_Busca, Estilo_Borda_Fundo_Modulos.Moderno, Nothing, Tela_Pai.Menu_Pai)

    End Sub
    Private Sub Gravou_Cadastro_Fornecedor(ByVal Linha_Cadastrada As Cli_For_Movimento)
        ' The supplier just saved becomes the account's, as one picked in the supplier search.
        _Pesquisa_Fornecedor_Terminou_Pesquisa(False, Linha_Cadastrada)
    End Sub
    Private Sub Apos_Fechar_Cadastro_Fornecedor()
        ' Puts focus back on the supplier search box once the registration screen has closed.
        Fornecedor_Busca.Focus()
    End Sub

#End Region

End Class
