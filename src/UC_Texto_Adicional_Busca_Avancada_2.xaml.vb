' Sends a magnifier click on Busca_Texto_Adicional to the Tela_Busca_ProdServ_Avancada located
' from this control, which performs the search. Once that screen is first found, this control's
' DataContext becomes its Controlador.
Imports JaltaRioControls
Imports JaltaRio_Funcoes

Public Class UC_Texto_Adicional_Busca_Avancada_2

    Private _Tela_Pai As Tela_Busca_ProdServ_Avancada
    Public Property Tela_Pai As Tela_Busca_ProdServ_Avancada
        Get
            ' A null lookup result is not cached, so later reads retry. A value assigned through
            ' the setter is used as is, with DataContext left unchanged.
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = Localiza_Visual_Parent(Of Tela_Busca_ProdServ_Avancada)(Me, Nothing)
                If _Tela_Pai IsNot Nothing Then
                    DataContext = _Tela_Pai.Controlador
                End If
            End If

            Return _Tela_Pai
        End Get
        Set(ByVal valor As Tela_Busca_ProdServ_Avancada)
            _Tela_Pai = valor
        End Set
    End Property

    Private Sub Busca_Texto_Adicional_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Texto_Adicional.Clicou_Lupa
        ' With no parent screen found yet, the click does nothing.
        If Tela_Pai Is Nothing Then Exit Sub

        Tela_Pai.Buscar_Clicou_Lupa()
    End Sub
End Class
