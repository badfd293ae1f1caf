' A WPF user control gathers a settlement date and a level-3 chart-of-accounts choice, binding
' straight to the parent screen's data controller. The constructor makes that controller the
' DataContext and seeds Data_Quitacao from its MSSQL_GetDate, while Limpa_Campos clears the same
' values. F2, Escape and the two buttons only raise Confirmou or Cancelou, so subscribers carry
' out the actual action.
Imports System.Data.Entity
Imports S9_Ambiente.Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Utilitarios_Dados
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports JaltaRioControls

Partial Public Class UC_Financeiro_Baixa_Descontados
  Implements INotifyPropertyChanged

  Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region "Propriedades"


  Private ReadOnly _Tela_Pai As Tela_Minha_Lista_Baixa_Descontados

  ''' <summary>
  ''' The controller is resolved through the parent screen on every access, so _Tela_Pai must be
  ''' assigned before this property is read.
  ''' </summary>
  Public ReadOnly Property Controlador_Pai As Classe_Financeiro_Contas_Baixa_Descontados_v2
    Get
      Return _Tela_Pai.Controlador.Controlador_Dados
    End Get
  End Property

#End Region

#Region "Construtor"

  Sub New(ByVal Tela_Pai As Tela_Minha_Lista_Baixa_Descontados)

    ' Esta chamada é exigida pelo designer.
    InitializeComponent()

    ' Adicione quaisquer inicializações após a chamada InitializeComponent().

    _Tela_Pai = Tela_Pai

    ' XAML bindings resolve against the parent's controller, so this control keeps no field values
    ' of its own.
    Me.DataContext = Controlador_Pai

    Controlador_Pai.Data_Quitacao = Controlador_Pai.MSSQL_GetDate

  End Sub

#End Region

#Region "Formulário"

  Private Sub UC_Financeiro_Baixa_Descontados_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
    ' Método executando após o user control ser carregado
    ' Então fica mais rápido abrir a primeira vez.
    Static _jafoimostrado_uma_vez_ As Boolean
    ' Loaded can fire again when the control re-enters the visual tree, and this per-instance
    ' Static flag limits the initial focus to the first load.
    If _jafoimostrado_uma_vez_ Then Exit Sub
    _jafoimostrado_uma_vez_ = True

    TextBox_Plano3.Focus()

  End Sub

#End Region

#Region "Plano 3"

  Private Sub TextBox_Plano3_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles TextBox_Plano3.Clicou_Lupa
    ' Passed to Selecionar at its default Thickness of zero on every side.
    Dim Espaco_Livre_Lateral_Pagina_Pai As Thickness

    ' Efetua a seleção do Plano 3

    Controlador_Pai.Detalhe_Plano_Contas.Selecionar(_Tela_Pai.Tela_Raiz, Tela_Em_Si, "Planos de Contas Nível 3 - Busca", DatePicker_Data_Recebimento, Nothing, TextBox_Plano3.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Espaco_Livre_Lateral_Pagina_Pai, Nothing, False, False, Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, True, True, True, "")

  End Sub

#End Region

#Region "Teclado"

  Private Sub UC_Financeiro_Baixa_Descontados_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

    ' Tratar todas as teclas pressionadas
    e.Handled = True

    Select Case e.Key

      Case Key.F2
        Me.B_Confirmar_Click()
      Case Key.Escape
        Me.B_Cancelar_Click()
      Case Else
        e.Handled = False
    End Select

  End Sub


#End Region

#Region "Eventos Confirmar/Cancelar"

  Public Event Confirmou()

  Private Sub B_Confirmar_Click() Handles B_Confirmar.Click

    RaiseEvent Confirmou()

  End Sub

  Public Event Cancelou()

  Private Sub B_Cancelar_Click() Handles B_Cancelar.Click

    RaiseEvent Cancelou()

  End Sub

#End Region

#Region "Methodos"

  Public Sub Limpa_Campos()

    Controlador_Pai.Detalhe_Plano_Contas.Valor_Chave = Nothing
    Controlador_Pai.Detalhe_Plano_Contas.Valor_Detalhe = Nothing
    Controlador_Pai.Detalhe_Plano_Contas.Valor_Salvar = Nothing

    ' Leaves the date empty instead of restoring the value the constructor set.
    Controlador_Pai.Data_Quitacao = Nothing

  End Sub


#End Region

#Region "Ajuda"

  Private Sub B_Ajuda_Faturas_Cheques_Info_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Faturas_Cheques_Info.MouseUp

    Static _Ajuda_Faturas_Cheques_Info As Ajuda_Faturas_Cheques_Info

    ' The Static reference stops a repeat click from opening a second popup, and a new one is
    ' built only once the last is Fechado.
    If _Ajuda_Faturas_Cheques_Info Is Nothing OrElse _Ajuda_Faturas_Cheques_Info.Situacao = JaltaRioPopup_Situacao.Fechado Then

      _Ajuda_Faturas_Cheques_Info = New Ajuda_Faturas_Cheques_Info
      _Ajuda_Faturas_Cheques_Info.Mostrar(Me, B_Ajuda_Faturas_Cheques_Info)

    End If

  End Sub

#End Region

End Class
