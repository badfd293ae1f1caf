Imports System.Collections.ObjectModel
Imports S9_Classe_Dados

Partial Public Module Funcoes

    ''' <summary>
    ''' The user's own message folders, which the messages screen offers to move a message to (its folders' context
    ''' menu); the folders controller keeps it as it reads the user's folders.
    ''' </summary>
    Public ReadOnly Property Lista_Pastas_Disponiveis As New ObservableCollection(Of Funcionarios_Pastas_Mensagens)

End Module
