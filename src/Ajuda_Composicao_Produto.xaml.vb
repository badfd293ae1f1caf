''' <summary>
''' Help content opened by the composition screen's help button; it has no code of its own.
''' </summary>
Class Ajuda_Composicao_Produto
End Class
