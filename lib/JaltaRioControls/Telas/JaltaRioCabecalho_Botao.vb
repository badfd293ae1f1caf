''' <summary>A close button placed anywhere inside a header: closes as the header's own close button does.</summary>
Public Class JaltaRioCabecalho_Botao
    Inherits Button

    Protected Overrides Sub OnClick()
        MyBase.OnClick()
        Dim Cabecalho = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of JaltaRioCabecalho)(Me)
        If Cabecalho IsNot Nothing Then Cabecalho.Fechar()
    End Sub

End Class
