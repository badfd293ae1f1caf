Imports S9_Ambiente

''' <summary>The print of the errors found in a price re-marking's XML file when its prices were to be recovered.</summary>
Public Class Classe_Recupera_Erros_Apos_Remarcacao_Relatorio

    Public Sub Abrir_Relatorio_Recupera_Precos_Apos_Remarcacao_Protdutos_Com_Erros(Erros As IEnumerable(Of String))
        Dim Lista = If(Erros, Enumerable.Empty(Of String)()).Select(Function(E) New With {.Erro = E}).ToList()
        Dim Layout As New Modelo_Relatorio("Recuperação de Preços - Produtos com Erros")
        Layout.Coluna("Erro", "Erro")
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Relatorio.Abrir(Lista, Layout)
    End Sub

End Class
