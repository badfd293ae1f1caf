' Lazily finds the enclosing parent screen and opens a reusable help popup beside each of two help
' buttons on mouse-up.
Imports JaltaRio_Funcoes.Arvore_Visual

Public Class UC_Parametros_Filial_NFe

    Private _Tela_Pai As Tela_Parametros_Filial
    Private Property Tela_Pai() As Tela_Parametros_Filial
        Get
            ' The visual-tree search runs only while the field is Nothing, so a found or assigned
            ' parent is cached.
            If _Tela_Pai Is Nothing Then _Tela_Pai = Localiza_Visual_Parent(Of Tela_Parametros_Filial)(Me, Nothing)
            Return _Tela_Pai
        End Get
        Set(ByVal value As Tela_Parametros_Filial)
            _Tela_Pai = value
        End Set
    End Property


    Private Sub B_Ajuda_Copias_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Copias.MouseUp
        ' Static keeps one popup per button across clicks instead of creating a new one each time.
        Static Ajuda As Ajuda_NFe_Copias
        If Ajuda Is Nothing Then Ajuda = New Ajuda_NFe_Copias
        ' Shows it only when minimized, so clicking while it is open does nothing.
        If Ajuda.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Minimizado Then
            Ajuda.Mostrar(Me, B_Ajuda_Copias, Nothing)
        End If
    End Sub

    Private Sub B_Ajuda_NFe_Email_Automatico_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_NFe_Email_Automatico.MouseUp
        ' Same reuse and show-if-minimized pattern as the copies help button.
        Static Ajuda As Ajuda_NFe_Email_Automatico
        If Ajuda Is Nothing Then Ajuda = New Ajuda_NFe_Email_Automatico
        If Ajuda.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Minimizado Then
            Ajuda.Mostrar(Me, B_Ajuda_NFe_Email_Automatico, Nothing)
        End If
    End Sub
End Class
