''' <summary>
''' Empty partial class body that declares no members or logic of its own.
''' </summary>
Public Class Ajuda_Plano_Contas_M_R

End Class
