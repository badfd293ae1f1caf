Imports JaltaRioControls
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
''' <summary>
''' Abstract search screen whose controller type must derive from Classe_Movimento.
''' </summary>
Partial Public MustInherit Class Tela_Movimento_Busca(Of Tipo_Controlador As Classe_Movimento)
    Inherits MovementSearchScreen

End Class
