' Implements a confirmation step for granting a discount, hosted inside a Tela_Cobranca_Manutencao
' whose discount controller serves as this control's data context. Confirming passes the parent's
' selected accounts to the controller's Concede_Desconto, then hides the control and raises
' Sucesso. Going back hides it and raises Fechou_Tela. Failures are shown in a dialog, and blank
' required fields are routed back to their own inputs.
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Modulo_Animacoes
Imports JaltaRio_Funcoes.Arvore_Visual
Imports System.Windows.Input

Public Class UC_Passo_Ligacao_Desconto
#Region " Propriedades "
    ''' <summary>
    ''' Cached parent screen. It stays Nothing until a lookup finds one, so a failed lookup is
    ''' retried on the next access.
    ''' </summary>
    Private _Tela_Pai As Tela_Cobranca_Manutencao
    Public ReadOnly Property Tela_Pai As Tela_Cobranca_Manutencao
        Get
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = Localiza_Visual_Parent(Of Tela_Cobranca_Manutencao)(Me, Nothing)
            End If

            Return _Tela_Pai
        End Get
    End Property
    Public ReadOnly Property Controlador_Desconto As Classe_Cobranca_Manutencao_Desconto
        Get
            ' Needs the control to sit inside a Tela_Cobranca_Manutencao; otherwise Tela_Pai is
            ' Nothing and this access throws.
            Return Tela_Pai.Controlador.Detalhe_Desconto
        End Get
    End Property
#End Region

#Region " Eventos "
    Public Event Fechou_Tela()
    Public Event Sucesso()
#End Region

#Region " Métodos "
    Private Sub B_Confirmar_Click() Handles B_Confirmar.Click
        Try
            Controlador_Desconto.Concede_Desconto(Tela_Pai.Contas_Selecionadas)
            ' Sucesso is raised from the hide callback. If Concede_Desconto throws, the hide is
            ' skipped and the control stays visible.
            Ocultar_Tela(Me, 300, 0, True, Sub() RaiseEvent Sucesso(), False, Nothing)
        Catch ex As Campo_Obrigatorio_Branco
            Dim Mensagem As String = ""
            Dim Destino As Control = B_Confirmar
            Mensagem = ex.Message

            ' Only these two field names are mapped. Any other field keeps B_Confirmar as the
            ' dialog target and sets no input error.
            Select Case ex.Nome_Campo
                Case "Valor do Desconto"
                    Valor_Desconto.Mensagem_Erro = ex.Message
                    Destino = Valor_Desconto
                Case "Data de Validade"
                    Data_Validade.Mensagem_Erro = ex.Message
                    Destino = Data_Validade
            End Select

            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Em_Si_Ligacao_Desconto, "Atenção", Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Destino, Nothing, "", TextAlignment.Center, False, True, False)
        Catch ex As Exception
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Em_Si_Ligacao_Desconto, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Confirmar, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        Ocultar_Tela(Me, 300, 0, True, Sub() RaiseEvent Fechou_Tela(), False, Nothing)
    End Sub

    Private Sub UC_Passo_Ligacao_Desconto_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles Me.KeyDown
        'Ativando o ShortCut da tela
        e.Handled = True

        Select Case e.Key
            Case Key.F2
                If B_Confirmar.IsEnabled Then B_Confirmar_Click()

            Case Key.Escape
                If B_Voltar.IsEnabled Then B_Voltar_Click()

            Case Else
                e.Handled = False
        End Select
    End Sub

    ''' <summary>
    ''' Despite its name, this becomes True after the first Loaded, so binding and the initial focus
    ''' move happen once even if the control loads again.
    ''' </summary>
    Private _Primeira_Vez As Boolean
    Private Sub UC_Passo_Ligacao_Desconto_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        If Not _Primeira_Vez Then
            _Primeira_Vez = True
            Me.DataContext = Controlador_Desconto
            Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
        End If
    End Sub
#End Region

End Class
