' Stand-in for the product synchronisation (an outside service that sends the update of one product from a source no
' file of this program describes, not rebuilt here): no source is reached, so the local product stays as it is.
Public Module Sync_Produtos

    ''' <summary>Brings the update of the product of code Codigo from the source: none is reached, nothing changes.</summary>
    Public Sub verificar_atualizacao_produto_por_codigo(Codigo As String)
    End Sub

End Module
