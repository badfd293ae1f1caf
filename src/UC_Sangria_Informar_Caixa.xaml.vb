' Lets the user choose the cash register for the sangria flow inside a Tela_Caixa_Sangria_v2
' screen, then confirm or leave. The choice is held in a Detalhes_Sub_Tabela of Caixas restricted
' to the current branch, and it is filled through a search popup opened from the Caixa field's
' lookup button. Confirmation can come from the button or from F2, and either way it needs a
' non-zero Valor_Salvar before Confirmou is raised; leaving raises Cancelou. The parent screen is
' found through the visual tree and supplies the hosts for the popup and the dialog, so this
' control must be placed inside it.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports S9_Ambiente

Public Class UcSangriaInformarCaixa
    Implements System.ComponentModel.INotifyPropertyChanged

#Region "Propriedades para tela"

    '----------------------------------------------------------------------------------------------------------------------
    'Factory Methods - Leva a dados e é independente e nao disputa propriedades com nada
    '----------------------------------------------------------------------------------------------------------------------
#Region "Hierarquia para Leitura"
#Region "Tela_Pai (Independente)"
    Public ReadOnly Property Tela_Pai As Tela_Caixa_Sangria_v2
        Get
            ' Searched again on each read by walking up the visual tree; nothing is cached.
            Return JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_Caixa_Sangria_v2)(Me, Nothing)
        End Get
    End Property
#End Region
#End Region

#End Region

#Region "Eventos e Declaração"
    ''' <summary>
    ''' Neither event carries data, so a listener takes the selection from the public Detalhe_Caixa.
    ''' </summary>
    Public Event Confirmou()
    Public Event Cancelou()

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler _
               Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
#End Region

#Region "Construtor"
    '----------------------------------------------------------------------------------------------------------------------
    'Construtor
    '----------------------------------------------------------------------------------------------------------------------
    Public Sub New()

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()
    End Sub
#End Region

#Region "Detalhes"
#Region "Detalhe Caixa"
    '----------------------------------------------------------------------------------------------------------------------
    'Declaração
    '----------------------------------------------------------------------------------------------------------------------    
    Private WithEvents _Detalhe_Caixa As New S9_Utilitarios_Dados.Detalhes_Sub_Tabela(Of Caixas)(
                                                                            Ambiente.Banco_Dados.Conexao_Shop9,
                                                                            "Codigo", "Nome", "Ordem", 99999,
                                                                            Function(C) C.Codigo > 0 AndAlso C.Ordem_Filial = CType(Ambiente.Filial_Atual.Instancia, S9_Classe_Dados.Filiais).Ordem)
#Region "Propriedade"
    ''' <summary>
    ''' Exposes the field whose filter keeps registers with Codigo above zero whose Ordem_Filial
    ''' matches the current branch. The branch is read inside the lambda on each evaluation and must
    ''' be a Filiais for the CType to succeed.
    ''' </summary>
    Public Property Detalhe_Caixa As S9_Utilitarios_Dados.Detalhes_Sub_Tabela(Of Caixas)
        Get
            Return _Detalhe_Caixa
        End Get
        Protected Set(value As S9_Utilitarios_Dados.Detalhes_Sub_Tabela(Of Caixas))
            _Detalhe_Caixa = value
            ' Notifies bindings because the protected setter may replace the whole instance.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Detalhe_Caixa"))
        End Set
    End Property
#End Region
#End Region
#End Region

#Region "Eventos de tela"
    Private Sub B_Sair_Click(sender As Object, e As RoutedEventArgs) Handles B_Sair.Click
        ' Leaving performs no check and keeps whatever selection exists.
        RaiseEvent Cancelou()
    End Sub

    '-----------------------------------------------------------------------------------------------------
    'Evento do Botão Confirmar
    '-----------------------------------------------------------------------------------------------------
    Private Sub B_Confirmar_Click(sender As Object, e As RoutedEventArgs) Handles B_Confirmar.Click

        'Se nao informou a Caixa.
        If Detalhe_Caixa.Valor_Salvar = 0 Then

            'Diz o erro
            Dim Erro As String = "O campo 'Caixa' deve ser preenchido."

            'Erro
            Caixa.Mensagem_Erro = Erro
            ' Reached when Valor_Salvar is zero, meaning no register was chosen. The error is set
            ' on the field and shown with focus returned to Caixa, and the Exit Sub keeps
            ' Confirmou from being raised. The dialog's second host is this control's own
            ' Tela_Em_Si, while the lookup uses the parent's.
            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz,
                                      Tela_Em_Si,
                                      "Atenção",
                                      Erro,
                                      Objeto_Foco:=Caixa)


            'Retorna
            Exit Sub

        End If

        'Confirmou
        RaiseEvent Confirmou()

    End Sub

    Public Sub Detalhe_Caixa_Selecionou() Handles Caixa.Clicou_Lupa

        ' Opens the search with the typed text of Caixa and passes B_Confirmar as the fourth
        ' argument. It uses the orange module border style instead of explicit margins.
        Detalhe_Caixa.Selecionar(Tela_Pai.Tela_Raiz,
                                 Tela_Pai.Tela_Em_Si,
                                 "Caixas - Busca",
                                 B_Confirmar,
                                 Nothing,
                                Caixa.Text,
                                Estilo_Popup:=Ambiente.Estilo_Borda_Fundo_Modulos.Laranja)

    End Sub
#End Region


    ''' <summary>
    ''' Handled starts as True so that F2 stops routing here. Every other key is reset to unhandled
    ''' so it keeps bubbling to ancestors.
    ''' </summary>
    Private Sub UC_Sangria_Informar_Caixa_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        e.Handled = True
        Select Case e.Key

            Case Key.F2
                ' A disabled Confirm button also blocks the shortcut, so F2 cannot get around
                ' whatever disabled it.
                If B_Confirmar.IsEnabled Then
                    ' Focusing the button first takes focus off the field being edited, so any
                    ' binding that updates on lost focus commits before the check runs. The
                    ' KeyEventArgs passes as the RoutedEventArgs that the click handler expects.
                    B_Confirmar.Focus()
                    B_Confirmar_Click(sender, e)
                End If

            Case Else
                e.Handled = False
        End Select

    End Sub


End Class
