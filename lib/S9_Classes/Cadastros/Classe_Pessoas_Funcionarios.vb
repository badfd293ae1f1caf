''' <summary>
''' The controllers of the employee area's screens: the employee groups (Controlador_Grupos_Funcionarios) and what the
''' user may do on them (Permissoes_Usuario_Selecionado).
''' </summary>
Public Class Classe_Pessoas_Funcionarios

    Public ReadOnly Property Controlador_Grupos_Funcionarios As New Classe_Grupos_Funcionarios

    Public ReadOnly Property Permissoes_Usuario_Selecionado As New Permissoes_Pessoas_Funcionarios

End Class
