Imports S9_Telas.Auxiliares
Imports JaltaRioControls

''' <summary>
''' This panel's controls are declared in XAML; the cost help opens from its icon.
''' </summary>
Public Class UC_ProdServ_Configuracoes_Busca_Avancada_Geral_Consulta2

    Private _Ajuda_Custo As Ajuda_Custo_CustoMedio
    Private Sub B_Ajuda_Custo_CustoMedio_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Custo_CustoMedio.MouseUp
        ' A new help popup opens only when none exists or the last one was closed.
        If _Ajuda_Custo Is Nothing OrElse _Ajuda_Custo.Situacao = JaltaRioPopup_Situacao.Fechado Then
            _Ajuda_Custo = New Ajuda_Custo_CustoMedio
            _Ajuda_Custo.Mostrar(Me, B_Ajuda_Custo_CustoMedio)
        End If
    End Sub

End Class
