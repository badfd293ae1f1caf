' Hosts the form for writing off a voucher and reports the outcome to its owner through the
' Confirmou and Cancelou events. A DirtyChecker watches Grid_Conteudo and turns the save button on
' only while something has changed. Saving asks the controller of the enclosing DockableScreen2 to
' validate, and only raises Confirmou if no exception comes back. F2 and Escape act as shortcuts
' for the two buttons.
Imports System.Windows.Input
Imports JaltaRio_Funcoes.Arvore_Visual
Imports S9_DirtyChecker
Imports S9_Excecao
Imports S9_Funcoes

Public Class UC_Baixa_Vale_v2

    Public Event Confirmou()
    Public Event Cancelou()

#Region " Dirty Checker"
    Private WithEvents _DChecker As New DirtyChecker
#End Region

    Private _Tela_Pai As DockableScreen2
    ''' <summary>
    ''' Caches the first non-Nothing ancestor found in the visual tree. While the search returns
    ''' Nothing, every access searches again.
    ''' </summary>
    Private ReadOnly Property Tela_Pai() As DockableScreen2
        Get
            If _Tela_Pai Is Nothing Then _Tela_Pai = _
                               Localiza_Visual_Parent(Of DockableScreen2)(Me, Nothing)
            Return _Tela_Pai
        End Get
    End Property

#Region " Botões "

    Private Sub B_Voltar_Click() Handles B_Voltar_Baixa.Click
        B_Voltar_Baixa.Focus()
        RaiseEvent Cancelou()
    End Sub

    Private Sub B_Gravar_Baixa_Click() Handles B_Gravar_Baixa.Click
        Funcoes.Limpa_Mensagens_Erro(Me)
        B_Gravar_Baixa.Focus()
        Try
            ' A failed validation throws, which skips Confirmou.
            Tela_Pai.Controlador.Validar_Baixa()
            RaiseEvent Confirmou()
        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
            Descricao_Baixa.Mensagem_Atencao = ex.Message
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, , ,
                           , , Tamanhos_Dialogo_Modal.Pequeno, , Descricao_Baixa)
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, , ,
                           , , Tamanhos_Dialogo_Modal.Pequeno, , B_Gravar_Baixa)
        End Try
    End Sub

#End Region

#Region " Métodos "

    Private Sub _DChecker_DirtyChanged(ByVal sender As System.Windows.DependencyObject, ByVal e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        B_Gravar_Baixa.IsEnabled = e.Dirty
    End Sub


    Public Sub New()

        ' Essa chamada é requerida pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().
        _DChecker.Container = Grid_Conteudo
        _DChecker.Start()

    End Sub

#End Region

    Private Sub UC_Baixa_Vale_v2_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' F2 and Escape are always consumed, even when their button is disabled. Every other key
        ' is released through Case Else.
        e.Handled = True
        Select Case e.Key
            Case Key.F2
                If B_Gravar_Baixa.IsEnabled Then B_Gravar_Baixa_Click()
            Case Key.Escape
                If B_Voltar_Baixa.IsEnabled Then B_Voltar_Click()
            Case Else : e.Handled = False
        End Select
    End Sub

End Class
