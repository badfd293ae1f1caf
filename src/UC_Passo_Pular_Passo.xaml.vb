' Lets the user skip a collection step from inside the collection maintenance screen. It finds
' that screen up the visual tree and binds to its controller's skip-detail object, then resets
' that object and loads the step list on first load. Confirm (button or F2) awaits the skip, then
' animates the panel out and raises Sucesso. Back (button or Escape) animates it out and raises
' Fechou_Tela.
Imports System.Data.SqlClient
Imports S9_Classes
Imports S9_Funcoes
Imports JaltaRio_Funcoes
Imports System.Windows.Input
Imports System.Windows.Controls.Primitives
Imports S9_Telas.Seletores_Variados
Imports S9_Utilitarios_Dados.Bancos

Public Class UC_Passo_Pular_Passo

    Private _Tela_Pai As Tela_Cobranca_Manutencao
    ''' <summary>
    ''' The lookup is cached after the first success; while it returns Nothing, each access searches
    ''' the tree again.
    ''' </summary>
    Public ReadOnly Property Tela_Pai As Tela_Cobranca_Manutencao
        Get
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Cobranca_Manutencao)(Me, Nothing)
                Return _Tela_Pai
            Else
                Return _Tela_Pai
            End If
        End Get
    End Property

    Public Event Fechou_Tela()

    Public Event Sucesso()

    ''' <summary>
    ''' Read through Tela_Pai on every access, so it needs the control to sit inside a
    ''' Tela_Cobranca_Manutencao.
    ''' </summary>
    Public ReadOnly Property Controlador_Pular_Passo As Classe_Cobranca_Manutencao_Pular_Passo
        Get
            Return Tela_Pai.Controlador.Detalhe_Passo_Pular_Passo
        End Get
    End Property

    Private Sub UC_Passo_Pular_Passo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Only F2 and Escape stay handled; Case Else clears the flag so other keys keep routing.
        e.Handled = True
        Select Case e.Key
            Case Key.F2
                If B_Confirmar_Pular_Passo.IsEnabled = True Then
                    B_Confirmar_Pular_Passo_Click()
                End If
            Case Key.Escape
                If B_Voltar_Pular_Passo.IsEnabled = True Then
                    B_Voltar_Pular_Passo_Click()
                End If
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub UC_Passo_Ligacao_Visita_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Loaded can fire again when the control re-enters the tree; this per-instance flag keeps
        ' the data from being cleared and reloaded.
        Static Carregada As Boolean = False
        If Carregada = True Then
            Exit Sub
        End If
        Carregada = True

        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

        Carregar_Tela()

    End Sub

    Private Async Sub Carregar_Tela()
        ' The panel shows the skip detail of the collection screen it opens on: a blank history and the steps that follow.
        DataContext = Controlador_Pular_Passo
        Controlador_Pular_Passo.Limpar_Dados()
        Await Controlador_Pular_Passo.Preencher_Passos_Cobranca()
    End Sub

    Private Sub B_Confirmar_Pular_Passo_Click() Handles B_Confirmar_Pular_Passo.Click
        Pular_Passo()
    End Sub

    Private Async Sub Pular_Passo()
        Try
            Await Controlador_Pular_Passo.Pular()
            ' Runs only after Pular finishes; any exception skips the animation, so the panel
            ' stays open.
            Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() RaiseEvent Sucesso(), False, Nothing)
        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' Required-field errors mark the history field and pass it as Botao_Fechar; other
            ' errors pass the confirm button instead.
            Descricao_Historico.Mensagem_Erro = ex.Message
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Tamanho:=Tamanhos_Dialogo_Modal.Pequeno, Botao_Fechar:=Descricao_Historico)
        Catch ex As Exception
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Tamanho:=Tamanhos_Dialogo_Modal.Pequeno, Botao_Fechar:=B_Confirmar_Pular_Passo)
        End Try
    End Sub

    Private Sub B_Voltar_Pular_Passo_Click() Handles B_Voltar_Pular_Passo.Click
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() RaiseEvent Fechou_Tela(), False, Nothing)
    End Sub

End Class
