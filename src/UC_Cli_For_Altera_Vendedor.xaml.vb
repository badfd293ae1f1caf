' A user control for choosing a current and a new employee, and for handing both to the parent
' screen's controller, which returns a count of changed records. Each of the two fields has a
' lazily built lookup object. A search window fills that object, and OK reads its saved value. OK
' checks the fields, asks for confirmation, and then runs the controller call off the UI thread
' while a spinner is shown. The parent screen passed to the constructor supplies the root panels
' and the controller, and it removes this control on cancel or after a successful change.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Controls.Primitives
Imports System.Data.Entity

Imports JaltaRioControls
Imports S9_Utilitarios_Dados
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Classe_Contexto_Or
Imports S9_Ambiente
Imports S9_Funcoes

Public Class UC_Cli_For_Altera_Vendedor

    ''' <summary>
    ''' Spinner added to Tela_Raiz while the background change runs; Terminou_Alterar or the catch
    ''' block removes it.
    ''' </summary>
    Private _Espera_Circular As Espera_Circular
    ''' <summary>
    ''' Parent screen set in the constructor; every search, dialog, cancel and completion path reads
    ''' it, so it must be non-null before any handler fires.
    ''' </summary>
    Private _Tela_Pai As Tela_Cli_For

    ''' <summary>
    ''' Lookup state for the current-employee field, created on first access by the property below.
    ''' </summary>
    Private _Detalhe_Vendedor_Atual As Detalhes_Sub_Tabela(Of Funcionarios)
    Public ReadOnly Property Detalhe_Vendedor_Atual As Detalhes_Sub_Tabela(Of Funcionarios)
        Get
            ' Keyed by Codigo, shown as Apelido, saved as Ordem, and limited to employees whose
            ' Codigo is greater than zero. B_Ok_Click later reads the saved Ordem, not the Codigo.
            If _Detalhe_Vendedor_Atual Is Nothing Then
                _Detalhe_Vendedor_Atual = New Detalhes_Sub_Tabela(Of Funcionarios)(Ambiente.Banco_Dados.Conexao_Shop9,
                                                                                   "Codigo",
                                                                                   "Apelido",
                                                                                   "Ordem",
                                                                                   9999999999,
                                                                                   Function(F As Funcionarios) F.Codigo > 0, "")
            End If

            Return _Detalhe_Vendedor_Atual
        End Get
    End Property

    Private _Detalhe_Novo_Vendendor As Detalhes_Sub_Tabela(Of Funcionarios)
    Public ReadOnly Property Detalhe_Novo_Vendedor As Detalhes_Sub_Tabela(Of Funcionarios)
        Get
            ' Built with the same settings as Detalhe_Vendedor_Atual but kept as a separate
            ' instance, so the two fields never share a selection.
            If _Detalhe_Novo_Vendendor Is Nothing Then
                _Detalhe_Novo_Vendendor = New Detalhes_Sub_Tabela(Of Funcionarios)(Ambiente.Banco_Dados.Conexao_Shop9,
                                                                                   "Codigo",
                                                                                   "Apelido",
                                                                                   "Ordem",
                                                                                   9999999999,
                                                                                   Function(F As Funcionarios) F.Codigo > 0, "")
            End If

            Return _Detalhe_Novo_Vendendor
        End Get
    End Property

    ''' <summary>
    ''' Puts the cursor in the first field as soon as the control appears.
    ''' </summary>
    Private Sub UC_Cli_For_Altera_Vendedor_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Vendedor_Atual.Focus()
    End Sub

    ''' <summary>
    ''' Opens an employee search for the current-employee field. The text already typed is passed to
    ''' it, and the chosen record is copied into Detalhe_Vendedor_Atual.
    ''' </summary>
    Private Sub Vendedor_Atual_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Vendedor_Atual.Clicou_Lupa

        Dim _Busca As New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários - Busca",
                                                                                                                                 {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"},
                                                                                                                                 "", "", "Nome", New Tela_Funcionarios_Busca_Filtro)
        ' Photos are searched only while the full template is active, so the simple and medium
        ' layouts skip that work.
        AddHandler _Busca.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                _Busca.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_Funcionarios")
                                            End Sub

        With _Busca.Controlador.Controlador_Filtro
            ' The filter is cleared first and then narrowed to active employees only, shown three
            ' per page.
            .Limpar_Propriedades()

            .Todos_Ativo_Inativo = False
            .Ativo = True
            .Registros_Pagina = 3
        End With

        AddHandler _Busca.Terminou_Pesquisa, Sub(Cancelado As Boolean, Entidade_Selecionada As Funcionarios)
                                                 ' A cancelled or empty selection leaves the field's
                                                 ' current values untouched.
                                                 If Entidade_Selecionada Is Nothing Then
                                                     Exit Sub
                                                 End If

                                                 With Detalhe_Vendedor_Atual
                                                     ' Searches stay disabled while key, display text and
                                                     ' saved value are assigned as a group, and are
                                                     ' switched back on afterwards; keep this order when
                                                     ' adding fields.
                                                     .Desabilita_Buscas = True
                                                     .Valor_Chave = Entidade_Selecionada.Codigo
                                                     .Valor_Detalhe = Entidade_Selecionada.Apelido
                                                     .Valor_Salvar = Entidade_Selecionada.Ordem
                                                     .Desabilita_Buscas = False
                                                 End With
                                             End Sub

        _Busca.Abrir_Selecao(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, Novo_Vendedor, Vendedor_Atual.Text, Nothing, Vendedor_Atual)
    End Sub


    ''' <summary>
    ''' Mirror of the current-employee search. The only differences are the target object,
    ''' Detalhe_Novo_Vendedor, and that B_Ok instead of Novo_Vendedor goes beside the typed text.
    ''' </summary>
    Private Sub Novo_Vendedor_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Novo_Vendedor.Clicou_Lupa
        Dim _Busca As New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários - Busca",
                                                                                                                                 {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"},
                                                                                                                                 "", "", "Nome", New Tela_Funcionarios_Busca_Filtro)
        AddHandler _Busca.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                _Busca.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_Funcionarios")
                                            End Sub

        With _Busca.Controlador.Controlador_Filtro
            .Limpar_Propriedades()

            .Todos_Ativo_Inativo = False
            .Ativo = True
            .Registros_Pagina = 3
        End With

        AddHandler _Busca.Terminou_Pesquisa, Sub(Cancelado As Boolean, Entidade_Selecionada As Funcionarios)
                                                 If Entidade_Selecionada Is Nothing Then
                                                     Exit Sub
                                                 End If

                                                 With Detalhe_Novo_Vendedor
                                                     .Desabilita_Buscas = True
                                                     .Valor_Chave = Entidade_Selecionada.Codigo
                                                     .Valor_Detalhe = Entidade_Selecionada.Apelido
                                                     .Valor_Salvar = Entidade_Selecionada.Ordem
                                                     .Desabilita_Buscas = False
                                                 End With
                                             End Sub

        _Busca.Abrir_Selecao(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, B_Ok, Novo_Vendedor.Text, Nothing, Novo_Vendedor)
    End Sub

    ''' <summary>
    ''' Cancelling only asks the parent to remove this control; nothing is saved.
    ''' </summary>
    Private Sub B_Cancelar_Click() Handles B_Cancelar.Click
        _Tela_Pai.Remove_Alterar_Vendedor()
    End Sub

    ''' <summary>
    ''' Validation stops at the first failure, in this order: current name empty, new name empty,
    ''' then both codes typed the same. For example, "12" in both boxes shows the "iguais" warning
    ''' on Novo_Vendedor and never reaches the confirmation.
    ''' </summary>
    Private Sub B_Ok_Click() Handles B_Ok.Click

        Dim _Mensagem As String = ""
        If Vendedor_Atual_Nome.Text = "" Then
            _Mensagem = "O campo 'Vendedor Atual' deve ser preenchido."
            Vendedor_Atual.Mensagem_Erro = _Mensagem
            Dialogo.Exibir(_Tela_Pai.Tela_Raiz, Tela_Em_Si, "Atenção", _Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Vendedor_Atual)
            Exit Sub
        ElseIf Novo_Vendedor_Nome.Text = "" Then
            _Mensagem = "O campo 'Novo Vendedor' deve ser preenchido."
            Novo_Vendedor.Mensagem_Erro = _Mensagem
            Dialogo.Exibir(_Tela_Pai.Tela_Raiz, Tela_Em_Si, "Atenção", _Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Novo_Vendedor)
            Exit Sub
        ElseIf Vendedor_Atual.Text = Novo_Vendedor.Text Then
            Dialogo.Exibir(_Tela_Pai.Tela_Raiz, Tela_Em_Si, "Atenção", "Os vendedores informados são iguais. Favor corrigir.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Novo_Vendedor)
            Novo_Vendedor.Mensagem_Atencao = "Os vendedores informados são iguais. Favor corrigir."
            Exit Sub
        End If

        ' The values handed to the controller are the Ordem values from the lookup objects.
        Dim _Vendedor_Atual As Int32 = Detalhe_Vendedor_Atual.Valor_Salvar
        Dim _Novo_Vendedor As Int32 = Detalhe_Novo_Vendedor.Valor_Salvar

        Dim _Qtde_Alterar As Int32


        ' The confirmation defaults to "Não", so the irreversible change needs an explicit "Sim".
        Dim _Dialogo As New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", "Esta operação não pode ser desfeita. Tem certeza se deseja continuar?", _
                                    {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                    False, "Não",
                                    Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Ok, False, "", True)

        AddHandler _Dialogo.Dialogo_Concluido, Async Sub(d, args)
                                                   ' Any answer other than "Sim" closes the dialog with
                                                   ' no side effects.
                                                   If args.Resultado = "Sim" Then
                                                       _Espera_Circular = New Espera_Circular
                                                       Tela_Raiz.Children.Add(_Espera_Circular)

                                                       Try
                                                       ' The controller call runs on a thread-pool thread.
                                                       ' Its count is stored in _Qtde_Alterar and then
                                                       ' marshalled back to the UI thread through the
                                                       ' spinner's Dispatcher, because Terminou_Alterar
                                                       ' touches UI elements.
                                                       Await Task.Run(Sub()
                                                                          _Qtde_Alterar = _Tela_Pai.Controlador_Cli_For.Altera_Vendedor_Todos_Cli_For(_Vendedor_Atual, _Novo_Vendedor)

                                                                          _Espera_Circular.Dispatcher.BeginInvoke(Sub()
                                                                                                                      Terminou_Alterar(_Qtde_Alterar)
                                                                                                                  End Sub)
                                                                      End Sub)
                                                       Catch ex As Exception
                                                           Tela_Raiz.Children.Remove(_Espera_Circular)
                                                           Dialogo.Exibir(_Tela_Pai.Tela_Raiz, Tela_Em_Si, "Atenção", "Não foi possível alterar o vendedor: " & ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Ok)
                                                       End Try
                                                   End If
                                               End Sub

    End Sub

    ''' <summary>
    ''' Any non-numeric text, including an empty box, becomes 0 when the field loses focus.
    ''' </summary>
    Private Sub Vendedor_Atual_LostFocus(sender As Object, e As RoutedEventArgs) Handles Vendedor_Atual.LostFocus
        If Not IsNumeric(Vendedor_Atual.Text) Then
            Vendedor_Atual.Text = 0
        End If
    End Sub

    Private Sub Novo_Vendedor_LostFocus(sender As Object, e As RoutedEventArgs) Handles Novo_Vendedor.LostFocus
        If Not IsNumeric(Novo_Vendedor.Text) Then
            Novo_Vendedor.Text = 0
        End If
    End Sub

    ''' <summary>
    ''' The last help popup opened; a new one is created only if none exists or the previous one was
    ''' closed, so repeated clicks don't stack popups.
    ''' </summary>
    Private _ajudaPopup As Ajuda_Alterar_Vendedor_CliFor
    Private Sub B_Ajuda_Alterar_Vendedor_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles B_Ajuda_Alterar_Vendedor.MouseUp
        If _ajudaPopup Is Nothing OrElse _ajudaPopup.Situacao = JaltaRioPopup_Situacao.Fechado Then
            _ajudaPopup = New Ajuda_Alterar_Vendedor_CliFor
            _ajudaPopup.Mostrar(Me, B_Ajuda_Alterar_Vendedor)
        End If

        ' Focus moves on to the next element after the click.
        Me.MoveFocus(New Input.TraversalRequest(Input.FocusNavigationDirection.Next))
    End Sub


    Private Sub UC_Cli_For_Altera_Vendedor_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' The key is marked handled up front and released in Case Else, so only F2 and Escape are
        ' consumed by this control.
        e.Handled = True

        Select Case e.Key
            Case Key.F2
                ' F2 pushes the focused field's text into its binding source first, so OK
                ' validates what is on screen even before the field loses focus.
                If Vendedor_Atual.IsFocused Then
                    Vendedor_Atual.GetBindingExpression(TextBox.TextProperty).UpdateSource()
                End If
                If Novo_Vendedor.IsFocused Then
                    Novo_Vendedor.GetBindingExpression(TextBox.TextProperty).UpdateSource()
                End If
                If B_Ok.IsEnabled Then
                    B_Ok_Click()
                End If

            Case Key.Escape
                If B_Cancelar.IsEnabled Then
                    B_Cancelar_Click()
                End If

            Case Else
                e.Handled = False
        End Select
    End Sub

    ''' <summary>
    ''' Runs on the UI thread once the change succeeds: it removes the spinner, closes this control
    ''' through the parent, and builds a dialog reporting the returned count.
    ''' </summary>
    Private Sub Terminou_Alterar(Qtde As Int32)
        Tela_Raiz.Children.Remove(_Espera_Circular)

        _Tela_Pai.Remove_Alterar_Vendedor()

        Dim _Dialogo As New Dialogo(_Tela_Pai.Tela_Raiz, Tela_Em_Si, "Alteração", "Registro(s) alterado(s): " & Qtde, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, False, "", True)

    End Sub


    Sub New(ByVal Tela_Pai As Tela_Cli_For)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _Tela_Pai = Tela_Pai

        ' Bindings in the markup resolve against this control's own properties, such as the two
        ' lookup objects.
        Me.DataContext = Me
    End Sub
End Class
