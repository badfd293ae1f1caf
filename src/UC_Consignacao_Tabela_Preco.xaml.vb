' A WPF user control that lets the user pick a price table and reports the choice through the
' Concluiu_Troca event. Tabelas_Preco_Disponiveis loads its list once, on first read, from
' Funcoes.Dados, using the current user's Ordem and whether the operation is entry or exit.
' Selecting hides the control with an animation and then raises Concluiu_Troca with
' Ordem_Tabela_Preco, while going back raises it with 0. F2 and Escape do the same as the two
' buttons.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Funcoes
Public Class UC_Consignacao_Tabela_Preco
    Implements INotifyPropertyChanged

#Region "Eventos"

    Public Event Concluiu_Troca(Ordem_Tabela_Preco As Integer)

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#End Region


#Region "Variaveis"

    ''' <summary>
    ''' Stays Saida unless the constructor receives Entrada, and it picks which Local_Tabela_Preco
    ''' the list query uses.
    ''' </summary>
    Private _Entrada_Saida As Tipos_Operacao = Tipos_Operacao.Saida
    Private _Ordem_Tabela_Preco As Integer

#End Region

#Region "Propriedades"

    Public Property Ordem_Tabela_Preco() As Integer
        Get
            Return _Ordem_Tabela_Preco
        End Get
        Set(ByVal value As Integer)
            _Ordem_Tabela_Preco = value
            ' Notifies bindings so the displayed selection follows changes made in code.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Ordem_Tabela_Preco"))
        End Set
    End Property

    Private _Tabelas_Preco_Disponiveis As List(Of View_Funcionarios_Tab_Bloqueadas_Tabelas_Preco)
    ''' <summary>
    ''' Propriedade que armazena as tabelas de preços que o usuário logado tem acesso
    ''' </summary>
    ''' <value>Tabelas</value>
    ''' <returns>Tabelas</returns>
    Public ReadOnly Property Tabelas_Preco_Disponiveis As List(Of View_Funcionarios_Tab_Bloqueadas_Tabelas_Preco)
        Get
            ' The query runs only while the cache is Nothing, so later reads return the same list.
            If _Tabelas_Preco_Disponiveis Is Nothing Then
                _Tabelas_Preco_Disponiveis = Funcoes.Dados.Retorna_Tabelas_Preco_Liberadas(Ambiente.Usuario_Atual.Instancia.Ordem, If(_Entrada_Saida = Tipos_Operacao.Saida, Local_Tabela_Preco.Saida_de_Itens, Local_Tabela_Preco.Entrada_de_Itens), False)
            End If

            Return _Tabelas_Preco_Disponiveis
        End Get
    End Property
#End Region


#Region "Construtores"

    Public Sub New(ByVal Entrada_Saida As Tipos_Operacao)
        InitializeComponent()

        If Entrada_Saida = Tipos_Operacao.Entrada Then
            ' The operation type is set and the cache cleared before notifying, so the next read
            ' queries with Entrada_de_Itens.
            Me._Entrada_Saida = Entrada_Saida
            Me._Tabelas_Preco_Disponiveis = Nothing
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Tabelas_Preco_Disponiveis"))
        End If

    End Sub

#End Region


#Region "Metodos"

    ''' <summary>
    ''' Realiza a seleção da tabela de preços
    ''' </summary>
    Private Sub B_Selecionar_Click() Handles B_Selecionar.Click
        Dim Mensagem As String = ""
        Dim Controle_Foco As Control = JaltaRioComboBox_Tabela_Preco

        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub()
                                                            ' Runs only after the hide animation, and sends
                                                            ' whatever Ordem_Tabela_Preco holds at that moment.
                                                            RaiseEvent Concluiu_Troca(Ordem_Tabela_Preco)
                                                        End Sub, False, Nothing)


    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub()
                                                            ' Handlers receive 0 instead of the selected value
                                                            ' when the user backs out.
                                                            RaiseEvent Concluiu_Troca(0)
                                                        End Sub, False, Nothing)
    End Sub

    Private Sub UC_Movimento_Troca_Cliente_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Keys are marked handled up front, and Case Else clears the flag so other keys keep
        ' routing normally.
        e.Handled = True


        Select Case e.Key

            Case Key.F2
                ' F2 selects only while the button is enabled.
                If B_Selecionar.IsEnabled = True Then
                    B_Selecionar_Click()
                End If

            Case Key.Escape

                B_Voltar_Click()

            Case Else


                e.Handled = False

        End Select

    End Sub

#End Region

#Region "Eventos"

    Private Sub UC_Movimento_Troca_Tabela_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded
        ' Focus goes to the combo box when the control loads, so the user can pick a table at once
        ' by keyboard.
        JaltaRioComboBox_Tabela_Preco.Focus()

    End Sub

#End Region


End Class
