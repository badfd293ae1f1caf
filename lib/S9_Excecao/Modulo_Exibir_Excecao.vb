Imports System.Windows

Public Module Modulo_Exibir_Excecao

    ''' <summary>Shows the error's message; with Relatorio, each of its Propriedades on a line below it.</summary>
    Public Sub Exibir_Excecao(Dados As Excecao)
        Dim Texto = Dados.Excecao.Message
        If Dados.Relatorio Then
            For Each Propriedade In Dados.Propriedades
                Texto &= vbNewLine & Propriedade.Key & ": " & Convert.ToString(Propriedade.Value)
            Next
        End If
        MessageBox.Show(Texto, "Atenção", MessageBoxButton.OK, MessageBoxImage.Error)
    End Sub

End Module
