Imports S9_Ambiente

''' <summary>
''' The settings of the purchase (entry) screen, kept as those of the sale screens under the name
''' of the entry screen.
''' </summary>
Public Class Classe_Configuracoes_Tela_Entrada
    Inherits Classe_Configuracoes_Tela_Saida

    Public Sub New()
        MyBase.New(Enumerador.Movimento.Telas.Telas_Movimento.Entrada)
    End Sub

End Class
