''' <summary>
''' Lists the errors that stopped the swap of an exit's invoice model.
''' </summary>
Public Class Tela_Movimento_Erro_Troca_Modelo_Nota_Saida
    Inherits TrocaOperacaoErroTela

    Public Sub New(Tela_Pai As FrameworkElement, Erros As IEnumerable)
        MyBase.New(Tela_Pai, Erros)

        Titulo = "Não foi possível trocar o modelo da nota"

    End Sub

End Class
