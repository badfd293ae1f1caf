' A WPF control that lets the user replace Vendedor 1, Vendedor 2 or the operator of the movement
' shown by the parent screen. An employee is picked either through the lookup screen opened by the
' magnifier or by typing a code, which is loaded through Controlador_Interno into Vendedor.
' B_Trocar validates the choice and shows a dialog on error. On success it hides the control and
' raises Concluiu_Troca. Voltar raises the same event with Nothing. Container and
' Container_Desabilitar fall back to the parent's root grid and this control's Tela_Em_Si the
' first time either one is needed.
Imports System.ComponentModel
Imports S9_Classes
Imports S9_Classe_Dados
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports S9_Recursos
Imports S9_Ambiente.Ambiente
Imports S9_Funcoes.Dialogo
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Funcoes

Public Class UC_Movimento_Troca_Vendedor
    Implements INotifyPropertyChanged

#Region "Tipos"
    ''' <summary>
    ''' Operador mode requires a password and has no Voltar button, so it cannot be dismissed
    ''' without a valid choice.
    ''' </summary>
    Public Enum Tipo_Vendedor
        Vendedor1
        Vendedor2
        Operador
    End Enum
#End Region

#Region "Eventos"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' On success this carries the chosen employee and the real Tipo. Voltar sends Nothing with
    ''' Vendedor1 whatever the mode, so handlers must test Vendedor for Nothing before trusting
    ''' Tipo.
    ''' </summary>
    Public Event Concluiu_Troca(ByVal Vendedor As Funcionarios, ByVal Tipo As Tipo_Vendedor)
#End Region

#Region "Variáveis - Propriedades Públicas"
    Public Property Container As Grid
    Public Property Container_Desabilitar As Grid
#End Region


#Region "Variáveis - Propriedades Privadas"

    Private _Tipo As Tipo_Vendedor
    Private _Tela_Pai As ITela_Movimento

    Private WithEvents _Controlador_Interno As Classe_Funcionarios
    Private _Vendedor As New Funcionarios
    ''' <summary>
    ''' True while the lookup screen is open, so the LostFocus handler does not run a code lookup
    ''' when focus moves into that screen.
    ''' </summary>
    Protected _Buscando_Vendedor As Boolean

#End Region

#Region "Construtor"

    Public Sub New(ByVal Tela_Pai As ITela_Movimento, ByVal Tipo As Tipo_Vendedor)
        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        _Tela_Pai = Tela_Pai
        _Tipo = Tipo


        ' Only the Operador branch shows the password field and makes the search field required.
        If Tipo = Tipo_Vendedor.Vendedor1 Then
            Me.Cab_Nome.Text = "Trocar Vendedor 1"
            Me.Label_Vendedor.Text = "Vendedor 1"
        ElseIf Tipo = Tipo_Vendedor.Vendedor2 Then
            Me.Cab_Nome.Text = "Trocar Vendedor 2"
            Me.Label_Vendedor.Text = "Vendedor 2"
        ElseIf Tipo = Tipo_Vendedor.Operador Then
            Me.Cab_Nome.Text = "Trocar Operador"
            Me.Label_Vendedor.Text = "Operador"
            Me.Label_Senha.Visibility = Visibility.Visible
            Me.Borda_Senha.Visibility = Visibility.Visible
            Me.B_Voltar.Visibility = Visibility.Collapsed
            Me.B_Ajuda_Trocar_Operador.Visibility = Visibility.Visible
            Me.Vendedor_Busca.Requerido = True
        End If

    End Sub


#End Region

#Region "Métodos - Proprieades Públicas"

    ''' <summary>
    ''' Delegates to the parent screen, so _Tela_Pai must be set before this is read.
    ''' </summary>
    Private ReadOnly Property Controlador_Movimento As Classe_Movimento
        Get
            Return _Tela_Pai.Controlador_Movimento
        End Get
    End Property

    ''' <summary>
    ''' The controller is created on first read, and PropertyChanged fires only at that moment.
    ''' </summary>
    Public ReadOnly Property Controlador_Interno As Classe_Funcionarios
        Get
            If _Controlador_Interno Is Nothing Then
                _Controlador_Interno = New Classe_Funcionarios()
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Controlador_Interno"))
            End If
            Return _Controlador_Interno
        End Get
    End Property

    ''' <summary>
    ''' The setter swaps the whole object and notifies bindings. Busca_Vendedor copies fields into
    ''' the existing object instead, so it does not go through this setter.
    ''' </summary>
    Public Property Vendedor As Funcionarios
        Get
            Return _Vendedor
        End Get
        Set(value As Funcionarios)
            _Vendedor = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Vendedor"))
        End Set
    End Property

#Region "Busca Vendedor"
    Protected WithEvents _Tela_Busca_Vendedor As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)

    Private Sub Vendedor_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Vendedor_Busca.Clicou_Lupa
        _Buscando_Vendedor = True

        ' Of the three templates, only "Busca_Completa_Funcionarios" turns on photo search (see
        ' the Alterou_Template handler below).
        _Tela_Busca_Vendedor = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários - Busca", New String() {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New Tela_Funcionarios_Busca_Filtro, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Versao_Shop.S9, New Classe_Funcionarios(False, False), Nothing, Nothing, "", Nothing)

        Dim Controlador_Filtro = Me._Tela_Busca_Vendedor.Controlador.Controlador_Filtro

        Controlador_Filtro.Vendedor = Me._Tipo <> Tipo_Vendedor.Operador
        Controlador_Filtro.Vendedor_Tecnico = False
        Controlador_Filtro.Tecnico = False

        'Filtro para Vendedores e Operadores sem a constraint de foto
        Controlador_Filtro.Todos_Vendedor_Tecnico = Me._Tipo = Tipo_Vendedor.Operador

        ' Photos are fetched only while the complete template is active.
        AddHandler _Tela_Busca_Vendedor.Alterou_Template, Sub(send, Nome_Template) Me._Tela_Busca_Vendedor.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_Funcionarios"

        If Me.Container Is Nothing Then Me.Container = Me._Tela_Pai.Grid_Raiz
        If Me.Container_Desabilitar Is Nothing Then Me.Container_Desabilitar = Me.Tela_Em_Si

        ' After a selection, focus goes to B_Trocar for vendors or to the password box for the
        ' operator. The typed text seeds the search.
        Me._Tela_Busca_Vendedor.Abrir_Selecao(Me.Container, Me.Container_Desabilitar, If(Me._Tipo <> Tipo_Vendedor.Operador, Me.B_Trocar, Vendedor_Senha), Me.Vendedor_Busca.Text, New Thickness(30, 45, 30, 45), Me.Vendedor_Busca, False, True, True, True, True)
    End Sub
    Private Sub _Tela_Busca_Vendedor_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As Funcionarios) Handles _Tela_Busca_Vendedor.Terminou_Pesquisa
        _Buscando_Vendedor = False

        ' A cancelled or empty result resets Vendedor to a blank Funcionarios whose Ordem is 0, so
        ' B_Trocar will reject it.
        If Cancelado OrElse Entidade_Selecionada Is Nothing Then
            Vendedor = New Funcionarios
            Exit Sub
        End If

        Vendedor = Entidade_Selecionada
    End Sub
    Private Sub Vendedor_Busca_LostFocus(sender As Object, e As RoutedEventArgs) Handles Vendedor_Busca.LostFocus
        If _Buscando_Vendedor Then Exit Sub

        If Not IsNumeric(Vendedor_Busca.Text) Then Vendedor = New Funcionarios

        ' A lookup runs only when the loaded line's code differs from Vendedor's code. For
        ' example, if a blank Vendedor has code 0 and the loaded line has code 15,
        ' Busca_Vendedor(0) runs and loads a new blank line.
        If Controlador_Interno.Linha.Codigo <> Vendedor.Codigo Then
            Busca_Vendedor(Vendedor.Codigo)
        End If
    End Sub

    ''' <summary>
    ''' A code of 0, or a code that is not found, leaves a fresh blank line. Either way the line's
    ''' fields are then copied into Vendedor.
    ''' </summary>
    Public Sub Busca_Vendedor(ByVal Codigo As Integer)

        If Codigo = 0 Then
            Controlador_Interno.Nova_Linha()
        ElseIf Not Controlador_Interno.Acha1_Por_Codigo(Codigo) Then
            Controlador_Interno.Nova_Linha()
        End If

        Objetos.Transfere_Dados(Controlador_Interno.Linha, Vendedor, Nothing, Nothing, False)

    End Sub
#End Region

    Private Sub B_Trocar_Click() Handles B_Trocar.Click
        Dim Mensagem_Erro = ""

        ' Crítica
        If Vendedor.Ordem = 0 Then
            Mensagem_Erro = $"Selecione um '{If(Me._Tipo = Tipo_Vendedor.Operador, "Operador", "Vendedor")}' para continuar."
        End If

        If String.IsNullOrWhiteSpace(Mensagem_Erro) Then
            If Me._Tipo = Tipo_Vendedor.Operador Then
                ' In Operador mode the order of checks is: same operator as now, then an empty
                ' password, then a password mismatch through Senha_Confere.
                If Vendedor.Ordem = Me._Tela_Pai.Controlador_Movimento.Controlador_Operador.Linha.Ordem Then
                    Mensagem_Erro = $"Esta {Controlador_Movimento.Entrada_Saida_Minusculo} já utiliza o operador selecionado."
                ElseIf String.IsNullOrWhiteSpace(Vendedor_Senha.Password) Then
                    Mensagem_Erro = "Informe a senha"
                ElseIf Not Classe_Login.Senha_Confere(Vendedor.Senha, Vendedor_Senha.Password) Then
                    Mensagem_Erro = "Senha incorreta."
                End If
            Else
                ' A vendor is rejected if it already fills either slot, so the same person cannot
                ' be put into the other slot.
                If {_Tela_Pai.Controlador_Movimento.Controlador_Vendedor_1.Linha.Ordem, _Tela_Pai.Controlador_Movimento.Controlador_Vendedor_2.Linha.Ordem}.Contains(Vendedor.Ordem) Then
                    Mensagem_Erro = $"Esta {Controlador_Movimento.Entrada_Saida_Minusculo} já utiliza o vendedor selecionado."
                End If
            End If

            ' Inactivity overrides any message set just above in this block.
            If Vendedor.Inativo Then Mensagem_Erro = "Esse vendedor está marcado como inativo e não pode ser utilizado."

        End If

        If Not String.IsNullOrWhiteSpace(Mensagem_Erro) Then
            Dim Controle_Aviso As Control = Vendedor_Busca
            ' Messages containing "senha", such as "Informe a senha" and "Senha incorreta.", point
            ' the warning at the password box. All other messages point it at the search field.
            If Mensagem_Erro.ToLower.Contains("senha") Then
                Controle_Aviso = Vendedor_Senha
                Borda_Senha.Mensagem_Erro = Mensagem_Erro
            Else
                Vendedor_Busca.Mensagem_Erro = Mensagem_Erro
            End If

            If Container Is Nothing Then
                Container = _Tela_Pai.Grid_Raiz
            End If

            If Container_Desabilitar Is Nothing Then
                Container_Desabilitar = Tela_Em_Si
            End If


            Dialogo.Exibir(Container, Container_Desabilitar, "Atenção", Mensagem_Erro, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno,
                   Nothing, Controle_Aviso, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        ' After the 300 hide animation, focus moves on in the parent and the chosen employee is
        ' reported.
        Ocultar_Tela(Me, 300, 0, True, Sub()
                                           _Tela_Pai.Mover_Foco_Proximo()
                                           RaiseEvent Concluiu_Troca(Me.Vendedor, _Tipo)
                                       End Sub, False, Nothing)
    End Sub
    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        Ocultar_Tela(Me, 300, 0, True, Sub()
                                           _Tela_Pai.Mover_Foco_Proximo()
                                           RaiseEvent Concluiu_Troca(Nothing, Tipo_Vendedor.Vendedor1)
                                       End Sub, False, Nothing)
    End Sub


    Private Sub UC_Movimento_Troca_Vendedor_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' The key is marked handled by default and released in Case Else, so only F2 and Escape
        ' are consumed.
        e.Handled = True
        Select Case e.Key
            Case Key.F2
                If Me.B_Trocar.IsEnabled Then
                    B_Trocar_Click()
                End If
            Case Key.Escape
                ' Escape does nothing in Operador mode because B_Voltar is collapsed there.
                If Me.B_Voltar.IsEnabled AndAlso Me.B_Voltar.IsVisible Then
                    B_Voltar_Click()
                End If
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub UC_Movimento_Troca_Vendedor_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method is kept per instance, so focus moves into the
        ' control only on its first Loaded event.
        Static Primeira_Carga As Boolean = False

        If Primeira_Carga Then Exit Sub
        Primeira_Carga = True

        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

#End Region

    Private Sub Vendedor_Senha_PasswordChanged(sender As Object, e As RoutedEventArgs) Handles Vendedor_Senha.PasswordChanged
        ' Typing a new password clears the error left by a previous failed attempt.
        Me.Borda_Senha.Mensagem_Erro = ""
    End Sub
End Class
