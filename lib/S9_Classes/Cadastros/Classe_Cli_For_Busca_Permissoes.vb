''' <summary>
''' What the employee may do in the customer/supplier search (screen Busca_Cli_For): moving to the
''' previous or next register with F7/F8 from inside the register.
''' </summary>
Public Class Classe_Cli_For_Busca_Permissoes
    Inherits Permissoes

    Public Sub New(Ordem_Funcionario As Integer)
        MyBase.New("Busca_Cli_For", Ordem_Funcionario, "PODE_USAR_F7_F8")
    End Sub

    Public ReadOnly Property PODE_USAR_F7_F8 As Boolean
        Get
            Return Valor_Boolean("PODE_USAR_F7_F8")
        End Get
    End Property

End Class
