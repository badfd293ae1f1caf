''' <summary>
''' Holds a private field typed as a simple search screen over Movimento records, tied to the
''' transfer screen.
''' </summary>
Public Class UC_Transferencia_Filiais_Botoes_Adicionais

    Private _Tela_Busca As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Movimento, S9_Classe_Dados.Movimento, S9_Classes.Classe_Saida_Tela_Transferencia, Tela_Transferencia_Entre_Filiais)

End Class
