' General settings control whose help button opens a help view about detail fields when released.
' Tela_Pai is set by the owning window. The click handler creates a new view only when none exists
' yet or the previous one reports itself hidden.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

Public Class UC_Movimento_Ordem_Servico_Lancamento_Configuracoes_Geral

    ''' <summary>
    ''' Holds the last help view opened, so a repeated click while it is still visible does not
    ''' create a second copy.
    ''' </summary>
    Private _Ajuda_Campos_Detalhes As Ajuda_Caract_Campos_Detalhes

    Private _Tela_Pai As Tela_Movimento_Ordem_Servico_Lancamento_Configuracoes

    Public Property Tela_Pai As Tela_Movimento_Ordem_Servico_Lancamento_Configuracoes
        Get
            Return Me._Tela_Pai
        End Get
        Set(ByVal Value As Tela_Movimento_Ordem_Servico_Lancamento_Configuracoes)
            Me._Tela_Pai = Value
        End Set
    End Property

    Private Sub B_Ajuda_Caract_Campos_Detalhes_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Caract_Campos_Detalhes.MouseUp
        ' On the first click, create the view and show it with this control and the button as
        ' arguments.
        If Me._Ajuda_Campos_Detalhes Is Nothing Then
            Me._Ajuda_Campos_Detalhes = New Ajuda_Caract_Campos_Detalhes()
            Me._Ajuda_Campos_Detalhes.Mostrar(Me, Me.B_Ajuda_Caract_Campos_Detalhes)

        ElseIf Me._Ajuda_Campos_Detalhes.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Oculta Then
            ' A hidden view is replaced by a fresh instance rather than reshown. In any other
            ' state the click does nothing.
            Me._Ajuda_Campos_Detalhes = New Ajuda_Caract_Campos_Detalhes()
            Me._Ajuda_Campos_Detalhes.Mostrar(Me, Me.B_Ajuda_Caract_Campos_Detalhes)

        End If
    End Sub

End Class
