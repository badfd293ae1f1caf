''' <summary>
''' Writes a complementary NF-e: it must refer to its origin movement and keep finality 2; the movement is then
''' written with its items, the freight and accessory expenses typed on them summed into its totals (the error of the
''' writing is thrown).
''' </summary>
Public Class Movimento_NFe_Complementar_DAL

    Public Sub Gravar(Controlador As Classe_Movimento_NFe_Complementar)
        If Controlador.Linha Is Nothing Then Throw New InvalidOperationException("Não há nota complementar para gravar.")
        If Controlador.Linha.Ordem_Movimento_Referenciado = 0 Then Throw New InvalidOperationException("A nota complementar não tem a nota de origem.")
        Controlador.Linha.Finalidade = Classe_Movimento_NFe_Complementar.Finalidade_Complementar
        Controlador.Calcula_Frete_Valor_Somado(Controlador.Linha)
        Controlador.Calcula_Despesa_Acessoria_Somada(Controlador.Linha)
        Controlador.Gravar()
    End Sub

End Class
