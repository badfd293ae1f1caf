Imports S9_Excecao
Imports S9_Funcoes
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

''' <summary>
''' Edits the presence indicator of the current movement and raises Concluiu_Troca when the screen
''' closes, on both save and cancel.
''' </summary>
Public Class UC_Movimento_Troca_Presencial
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Public Event Concluiu_Troca()

    Private WithEvents _DChecker As S9_DirtyChecker.DirtyChecker
    Private _Indicador_Presencial_Original As String
    Private ReadOnly Property Controlador_Movimento As S9_Classes.Classe_Movimento
        Get
            Return Me._Tela_Pai.Controlador_Movimento
        End Get
    End Property

#Region "Propriedades"
    Private _Tela_Pai As S9_Telas.ITela_Movimento

    Private _Container As Grid
    Public Property Container As Grid
        Get
            Return Me._Container
        End Get
        Set(ByVal value As Grid)
            Me._Container = value
        End Set
    End Property

    Private _Container_Desabilitar As Grid    'este controle é utilizado pela função desbilita container, para nao desabilitar a tela de detalhe que está sendo chamada
    Public Property Container_Desabilitar As Grid
        Get
            Return Me._Container_Desabilitar
        End Get
        Set(ByVal value As Grid)
            Me._Container_Desabilitar = value
        End Set
    End Property

    Private _Retorno_Foco As Control
    Public Property Retorno_Foco As Control
        Get
            Return Me._Retorno_Foco
        End Get
        Set(ByVal value As Control)
            Me._Retorno_Foco = value
        End Set
    End Property
#End Region

    Public Sub New(ByVal Tela_Pai As S9_Telas.ITela_Movimento)

        InitializeComponent()
        _Tela_Pai = Tela_Pai
        ' Captured before the user can edit anything, so that Voltar can put the movement row back
        ' to the value it had when this screen opened.
        _Indicador_Presencial_Original = _Tela_Pai.Controlador_Movimento.Linha.Indicador_Presencial
    End Sub

    Private Sub B_Gravar_Click() Handles B_Gravar.Click
        ' Errors not tied to a field send focus back to the save button.
        Dim Controle_Foco As Object = B_Gravar
        Try
            Valida_Preenchimento()
            '------Dados ok---------
            Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub()
                                                                Retorno_Foco.Focus()
                                                                RaiseEvent Concluiu_Troca()
                                                            End Sub, False, Nothing)
        Catch ex As Excecoes.Validacao.Campo_Incorreto
            If ex.Nome_Campo = "Indicador_Presencial" Then
                Controle_Foco = ComboBox_Valor_Presencial_Troca
                Controle_Foco.Mensagem_Erro = ex.Message
                Dialogo.Exibir(Container, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Nothing, Controle_Foco, Nothing, "", TextAlignment.Center, False, True, False)
            End If
        Catch ex As Exception
            Dialogo.Exibir(Container, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Nothing, Controle_Foco, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub


    ''' <summary>
    ''' This reads the value already on the movement row, not the combo box. An NFe may never use 4,
    ''' and an NFC-e must use 1 or 4.
    ''' </summary>
    Private Sub Valida_Preenchimento()
        'verificar se na troca de nota(entrada ou saida) do tipo NFe, não está tentando trocar para o modelo NFCe com o tipo de operacao presencial coo NFCe... isso não pode acontecer, ano geralo o formulário nem deixará este item como opção, mas caso aconteça o Usuario ter que fazer via corrigir, elle deve ser impedido
        If Me.Controlador_Movimento.Linha.Modelo_Nota = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Movimento.Tipo_Modelo_Nota.NFe) Then
            If Me.Controlador_Movimento.Linha.Indicador_Presencial = 4 Then
                Throw New Excecoes.Validacao.Campo_Incorreto("Indicador_Presencial", "O campo 'Indicador Presencial' não pode ser '4 - NFC-e em operação com entrega em domicílio' quando o modelo da nota for NFe. Favor Corrigir.")
            End If
        End If
        'verificar se está trocando uma nota de tipo NFCe, caso negativo, possui DANFE, logo o indicador de tipo de operacao deve ser '1-Peresencial' ou '4-NFCe de ENtrega em domicilio'... isso não pode acontecer, ano geralo o formulário nem deixará este item como opção, mas caso aconteça o Usuario ter que fazer via corrigir, elle deve ser impedido
        If Me._Tela_Pai.Controlador_Movimento.Linha.Modelo_Nota = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Movimento.Tipo_Modelo_Nota.NFCe) Then
            If Not Me.Controlador_Movimento.Linha.Indicador_Presencial = 1 AndAlso
                Not Me.Controlador_Movimento.Linha.Indicador_Presencial = 4 Then
                Throw New Excecoes.Validacao.Campo_Incorreto("Indicador_Presencial", "O campo 'Indicador Presencial' só pode ser '1-Operação presencial' ou '4-NFC-e em operação com entrega em domicílio' quando o modelo da nota for 'NFC-e'. Favor corrigir")
            End If
        End If
    End Sub

    Private Sub UC_Movimento_Troca_Modelo_Nota_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Loaded fires again whenever the tab holding this control is shown. Without this flag a
        ' new dirty checker would be created with the edited values as its baseline, and focus
        ' would be taken again.
        Static Initialized As Boolean = False
        If Initialized = True Then
            'no inicio tentei colocar o if no UserControl_loaded mas estou tendo um problema, ao mudar a aba ou voltar para a aba que já tenha este objeto carregado o loaded é acionado, então coloquei esta rotina, tem x que após verificar como funciona o controles é ativado uma segunda vez forçando isso
            Exit Sub
        End If
        Initialized = True
        '---------conf_dirty_checker-------
        _DChecker = New S9_DirtyChecker.DirtyChecker
        _DChecker.Container = Grid_Conteudo
        _DChecker.Start()
        '------------------------

        ComboBox_Valor_Presencial_Troca.Focus()
    End Sub

    Private Sub UC_Movimento_Troca_Modelo_Nota_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' The key is marked handled first and released in Case Else, so keys other than F2 and Esc
        ' keep their normal handling.
        e.Handled = True
        Select Case e.Key
            Case Key.F2
                If B_Gravar.IsEnabled Then B_Gravar_Click()
            Case Key.Escape
                If B_Voltar.IsEnabled Then B_Voltar_Click()
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        ' The dirty state is read before the confirmation prompt, and the original value is put
        ' back only when there were unsaved changes.
        Dim _Valor_Anterior As Boolean = _DChecker.IsDirty
        If Not Me._DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then
            Exit Sub
        End If
        Dim Linha = Me.DataContext
        If _Valor_Anterior Then
            ' The value is restored on the parent screen's row, so cancelling leaves the movement
            ' as it was.
            Me._Tela_Pai.Controlador_Movimento.Linha.Indicador_Presencial = _Indicador_Presencial_Original
        End If
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub()
                                                            Retorno_Foco.Focus()
                                                            RaiseEvent Concluiu_Troca()
                                                        End Sub, False, Nothing)

    End Sub

    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' Gravar is enabled only while there are changes. F2 checks IsEnabled, so the shortcut
        ' needs a change too.
        B_Gravar.IsEnabled = e.Dirty
    End Sub

End Class
