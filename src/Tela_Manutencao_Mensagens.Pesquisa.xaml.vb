Imports JaltaRioControls
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Classe_Dados

''' <summary>
''' Screen built on JaltaRioTela_Acoplavel rather than a plain UserControl.
''' </summary>
Public Class Tela_Manutencao_Mensagens
    Inherits JaltaRioTela_Acoplavel

    ''' <summary>Reads the employee's folders, with how many messages each holds, into the tree's list.</summary>
    Private Sub Pesquisa(Ordem_Funcionario As Integer, Nome_Pasta As String)
        Lista = Controlador_Mensagens.Pastas_Funcionario_Gerenciador(Ordem_Funcionario)
    End Sub
End Class
