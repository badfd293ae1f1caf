' A WPF user control where the user picks a price table for the current movement and then confirms
' or cancels. It binds to itself and reads the available tables from the movement controller
' exposed by the parent screen. On confirm, it has the controller validate the chosen order and
' shows a dialog if validation fails. On success it hides itself and, in a callback, moves focus
' on the parent and raises Concluiu_Troca with the chosen order, or with 0 on cancel. F2 and
' Escape trigger the same paths as the two buttons.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Excecao.Excecoes.Validacao

Public Class UC_Movimento_Troca_Tabela

    Implements INotifyPropertyChanged

#Region "Atributos"

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Carries the chosen table order after a confirmed switch, or 0 when the user backs out.
    ''' </summary>
    Public Event Concluiu_Troca(ByVal Ordem_Tabela_Preco As Integer)
    Private _Tela_Pai As ITela_Movimento

    Private _Container As Grid
    Private _Container_Desabilitar As Grid

    Protected _Ordem_Tabela_Preco As Integer

#End Region 'Atributos

#Region "Propriedades"

    Public Property Container() As Grid
        Get
            Return _Container
        End Get
        Set(ByVal value As Grid)
            _Container = value
        End Set
    End Property

    Public Property Container_Desabilitar() As Grid
        Get
            Return _Container_Desabilitar
        End Get
        Set(ByVal value As Grid)
            _Container_Desabilitar = value
        End Set
    End Property

    ''' <summary>
    ''' Reads through the parent passed to the constructor, so validation and the table list both
    ''' depend on that parent being set.
    ''' </summary>
    Protected ReadOnly Property Controlador_Movimento() As Classe_Movimento
        Get
            Return _Tela_Pai.Controlador_Movimento
        End Get

    End Property

    Public ReadOnly Property Tabelas_Preco_Disponiveis() As System.Collections.IList
        Get
            Return Controlador_Movimento.Tabelas_Preco_Disponiveis
        End Get
    End Property

    Public Property Ordem_Tabela_Preco() As Integer
        Get
            Return _Ordem_Tabela_Preco
        End Get
        Set(ByVal value As Integer)
            _Ordem_Tabela_Preco = value
            ' Notifies bindings so the combo box selection follows values assigned in code.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Ordem_Tabela_Preco"))
        End Set
    End Property

#End Region 'Propriedades

#Region "Construtor"

    Public Sub New(ByVal Tela_Pai As ITela_Movimento)
        InitializeComponent()
        _Tela_Pai = Tela_Pai
        ' The XAML bindings resolve against this control's own properties, such as
        ' Tabelas_Preco_Disponiveis and Ordem_Tabela_Preco.
        Me.DataContext = Me
    End Sub

#End Region 'Construtor

#Region "Eventos / Métodos"

    Private Sub B_Trocar_Click() Handles B_Trocar.Click

        Dim _Msg_Erro As String = ""
        Dim _Controle_Foco As Control = Me.JaltaRioComboBox_Tabela_Preco

        ' When the host has assigned no grids, dialogs fall back to this control's own root and
        ' content grids.
        If Container Is Nothing Then
            Container = Me.Tela_Raiz
        End If

        If Container_Desabilitar Is Nothing Then
            Container_Desabilitar = Me.Tela_Em_Si
        End If

        ' Forces the combo box value into Ordem_Tabela_Preco before validation, so an F2 press
        ' sees the current selection; with no binding, nothing is pushed.
        BindingOperations.GetBindingExpression(Me.JaltaRioComboBox_Tabela_Preco, ComboBox.SelectedValueProperty)?.UpdateSource()

        Try
            ' Any exception keeps the control open and ends the click; a blank-field error for
            ' Nome_Tabela also puts the message on the combo box and returns focus to it.
            Controlador_Movimento.Valida_Troca_Tabela(Ordem_Tabela_Preco)
        Catch ex As Campo_Obrigatorio_Branco
            Select Case ex.Nome_Campo
                Case "Nome_Tabela"
                    _Controle_Foco = Me.JaltaRioComboBox_Tabela_Preco
                    Me.JaltaRioComboBox_Tabela_Preco.Mensagem_Erro = ex.Message
            End Select
            Dialogo.Exibir(Container, Container_Desabilitar, "Atenção", ex.Message,,,, , Tamanhos_Dialogo_Modal.Pequeno, , _Controle_Foco)
            Exit Sub
        Catch ex As Exception
            _Msg_Erro = ex.Message
            Dialogo.Exibir(Container, Container_Desabilitar, "Atenção", _Msg_Erro,,,, , Tamanhos_Dialogo_Modal.Pequeno, , _Controle_Foco)
            Exit Sub
        End Try

        ' The follow-up runs as the callback given to Ocultar_Tela rather than directly here.
        Ocultar_Tela(Me, , , , AddressOf Do_Post_Acao_Trocar_Tabela_Preco)
    End Sub

    Private Sub Do_Post_Acao_Trocar_Tabela_Preco()

        ' Focus moves on the parent before the event is raised.
        _Tela_Pai.Mover_Foco_Proximo()

        RaiseEvent Concluiu_Troca(Ordem_Tabela_Preco)

    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        Ocultar_Tela(Me, , , , AddressOf Do_Post_Acao_Sair)
    End Sub

    Private Sub Do_Post_Acao_Sair()

        _Tela_Pai.Mover_Foco_Proximo()

        RaiseEvent Concluiu_Troca(0)

    End Sub

    Private Sub UC_Movimento_Troca_Cliente_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Marked handled up front and reset only for other keys, so F2 and Escape stop here.
        e.Handled = True

        Select Case e.Key

            Case Key.F2

                B_Trocar_Click()

            Case Key.Escape

                B_Voltar_Click()

            Case Else
                e.Handled = False

        End Select
    End Sub

    Private Sub UC_Movimento_Troca_Tabela_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Focus starts on the table selector when the control loads.
        JaltaRioComboBox_Tabela_Preco.Focus()
    End Sub

#End Region 'Eventos
End Class
