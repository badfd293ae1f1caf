Imports S9_Classe_Dados

''' <summary>
''' The database logic check (screen Tela_Verificacao_Logica_Banco_Dados): Lista_Comandos holds the checks the screen
''' offers, Comando_Selecionado the one chosen; Controlador_Configuracao is the settings row the chosen check's
''' function (Nome_Funcao) is set in.
''' </summary>
Public Class Classe_Verificacao_Logica_Banco_Dados

    ''' <summary>A check: its name as listed and the function it runs.</summary>
    Public Class Comando_Verificacao
        Public Property Nome As String
        Public Property Nome_Funcao As String

        Public Overrides Function ToString() As String
            Return Nome
        End Function
    End Class

    Public ReadOnly Property Lista_Comandos As New List(Of Comando_Verificacao) From {
        New Comando_Verificacao With {.Nome = "Sequências efetivadas sem financeiro", .Nome_Funcao = "Sequencias_Efetivadas_Sem_Financeiro"}
    }

    Public Property Comando_Selecionado As Comando_Verificacao

    Public ReadOnly Property Controlador_Configuracao As New Configuracoes

End Class
