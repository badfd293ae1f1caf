' Lets the user change the note model on the parent screen's current movement line, then hides
' itself with an animation and reports the outcome through events. The constructor records the
' model value before any editing, so Back or a failed exchange can put it back. A dirty checker
' started on first load enables Save only after fields in the content grid change. Save runs the
' validation rules and then either raises Concluiu_Troca, or on Troca_Operacao_Falhou restores the
' original model and raises Falha_Troca with the exception. F2 and Escape trigger the same
' handlers as the Save and Back buttons.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_DirtyChecker
Imports S9_Ambiente

Public Class UC_Movimento_Troca_Modelo_Nota
    Implements System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' Created only in the Loaded handler, so B_Voltar_Click depends on the control having been
    ''' loaded first.
    ''' </summary>
    Private WithEvents _DChecker As DirtyChecker
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    Public Event Concluiu_Troca()
    Public Event Falha_Troca(Ex As S9_Excecao.Excecoes.Movimento.Troca_Operacao_Falhou)
    Private _Modelo_Nota_Original As String
    Private _Tela_Pai As ITela_Movimento
    ''' <summary>
    ''' Grid that hosts the dialogs; when left unset, the first Save click fills it with the
    ''' parent's root grid.
    ''' </summary>
    Private _Container As Grid
    ''' <summary>
    ''' Grid disabled while a dialog is open; when left unset, it defaults to Tela_Em_Si on the
    ''' first Save click.
    ''' </summary>
    Private _Container_Desabilitar As Grid
#Region "Propriedades"
    Private ReadOnly Property Controlador_Movimento As Classe_Movimento
        Get
            Return _Tela_Pai.Controlador_Movimento
        End Get
    End Property
    Public Property Container As Grid
        Get
            Return _Container
        End Get
        Set(value As Grid)
            _Container = value
        End Set
    End Property
    Public Property Container_Desabilitar As Grid
        Get
            Return _Container_Desabilitar
        End Get
        Set(value As Grid)
            _Container_Desabilitar = value
        End Set
    End Property
#End Region
#Region "Construtores"
    Public Sub New(ByVal Tela_Pai As ITela_Movimento)
        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().
        _Tela_Pai = Tela_Pai
        ' Snapshot taken before any binding can edit the line, so Tela_Pai and its controller line
        ' must already exist here.
        _Modelo_Nota_Original = _Tela_Pai.Controlador_Movimento.Linha.Modelo_Nota

    End Sub
#End Region
#Region "Métodos"
    Private Sub B_Gravar_Click() Handles B_Gravar.Click

        ' For errors that are not validation errors, the dialog is tied to the Save button unless
        ' a model validation error replaces this reference.
        Dim Tela_Informacoes_Troca As Object = B_Gravar

        If Container Is Nothing Then Container = _Tela_Pai.Grid_Raiz
        If Container_Desabilitar Is Nothing Then Container_Desabilitar = Tela_Em_Si

        Try
            Valida_Preenchimento()
            ' Hides the control over 300 ms; the callback runs afterwards and moves focus on the
            ' parent before raising the event.
            Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub()
                                                               _Tela_Pai.Mover_Foco_Proximo()
                                                               RaiseEvent Concluiu_Troca()
                                                           End Sub)
        Catch Ex As S9_Excecao.Excecoes.Validacao.Campo_Incorreto
            ' A Campo_Incorreto for any other field name is caught but shows no dialog.
            If Ex.Nome_Campo = "Modelo_Nota" Then
                Tela_Informacoes_Troca = Combo_Modelo_Nota
                ' Late-bound assignment, so the combo's own error display shows the message next
                ' to the field.
                Tela_Informacoes_Troca.Mensagem_Erro = Ex.Message
                Dialogo.Exibir(Container, Container_Desabilitar, "Atenção", Ex.Message, , , , , Tamanhos_Dialogo_Modal.Media, , Tela_Informacoes_Troca)
            End If
        Catch Ex As S9_Excecao.Excecoes.Movimento.Troca_Operacao_Falhou
            Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub()
                                                               _Tela_Pai.Mover_Foco_Proximo()
                                                               ' Restores the model before raising Falha_Troca, so
                                                               ' handlers see the line as it was before this
                                                               ' screen.
                                                               _Tela_Pai.Controlador_Movimento.Linha.Modelo_Nota = _Modelo_Nota_Original
                                                               RaiseEvent Falha_Troca(Ex)
                                                           End Sub)
        Catch Ex As Exception
            Dialogo.Exibir(Container, Container_Desabilitar, "Erro", Ex.Message, , , , , Tamanhos_Dialogo_Modal.Media, , Tela_Informacoes_Troca)

        End Try

    End Sub
    Private Sub UC_Movimento_Troca_Modelo_Nota_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' The Static flag keeps a later Loaded event, such as when the control is re-added to the
        ' visual tree, from starting a second dirty checker.
        Static Executado As Boolean

        If Executado Then Exit Sub
        Executado = True

        _DChecker = New DirtyChecker
        _DChecker.Container = Grid_Conteudo
        _DChecker.Start()

        Combo_Modelo_Nota.Focus()
    End Sub
    Private Sub UC_Movimento_Troca_Modelo_Nota_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Marks the key handled up front; Case Else clears the flag so other keys keep routing.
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
        ' Back reverts the model only when the checker saw a change, and it always finishes by
        ' raising Concluiu_Troca, not Falha_Troca.
        Dim Houve_Alteracao As Boolean = _DChecker.IsDirty
        Dim Tela_Informacoes_Troca As Object
        Tela_Informacoes_Troca = Me.DataContext
        If Houve_Alteracao Then
            _Tela_Pai.Controlador_Movimento.Linha.Modelo_Nota = _Modelo_Nota_Original
        End If
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub()
                                                           _Tela_Pai.Mover_Foco_Proximo()
                                                           RaiseEvent Concluiu_Troca()
                                                       End Sub)
    End Sub
    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' Save stays disabled until something in Grid_Conteudo differs from its state when
        ' checking started.
        B_Gravar.IsEnabled = e.Dirty
    End Sub
    ''' <summary>
    ''' Overridable so derived screens can change the rules; each failure throws Campo_Incorreto
    ''' named "Modelo_Nota", which B_Gravar_Click shows on the combo.
    ''' </summary>
    Protected Overridable Sub Valida_Preenchimento()
        ' Example: model NF-e combined with the indicator for NFC-e home delivery is rejected,
        ' while NF-e with any other indicator passes this check.
        If Controlador_Movimento.Linha.Modelo_Nota = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Movimento.Tipo_Modelo_Nota.Nota_Fiscal_Electronica_Primario) AndAlso Controlador_Movimento.Linha.Indicador_Presencial = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Movimento.Tipo_Indicador_Presencial_Nota.NFC_e_Operacao_Com_Entrega_Em_Domicilio_Primario) Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("Modelo_Nota", "O modelo 'NF-e' não permite que campo '1 - Indicador Presencial' seja '4 - NFC-e em operação com entrega em domicílio'. Favor Corrigir.")

        If _Tela_Pai.Controlador_Movimento.Linha.Modelo_Nota = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Movimento.Tipo_Modelo_Nota.Nota_Fiscal_Consumidor_Eletronica_Primario) Then
            ' NFC-e requires the operation type code "VND".
            If Controlador_Movimento.Controlador_Operacoes.Linha.Tipo <> "VND" Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("Modelo_Nota", "O modelo 'NFC-e' só pode ser usado com operações do tipo 'Venda'.")
            ' Of the indicators, NFC-e accepts only in-person operation and home delivery.
            If Controlador_Movimento.Linha.Indicador_Presencial <> JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Movimento.Tipo_Indicador_Presencial_Nota.Operacao_Presencial_Primario) AndAlso Controlador_Movimento.Linha.Indicador_Presencial <> JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Movimento.Tipo_Indicador_Presencial_Nota.NFC_e_Operacao_Com_Entrega_Em_Domicilio_Primario) Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("Modelo_Nota", "O modelo 'NFC-e' só permite que o campo '1 - Indicador Presencial' seja 'Operação presencial' ou '4 - NFC-e em operação com entrega em domicílio'. Favor Corrigir.")
        End If
    End Sub
#End Region
End Class
