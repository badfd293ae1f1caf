''' <summary>
''' The employees of the employee area (Controlador_Funcionarios, the employee selection Tela_Seleciona_Funcionario
''' lists them) and the bars its screens ask the host to show (Barra_Navegacao, Barra_Acoes).
''' </summary>
Partial Public Class Classe_Pessoas_Funcionarios
    Inherits JaltaRio_Classe_Dados.BindableBase

    Public ReadOnly Property Controlador_Funcionarios As New Classe_Funcionarios(True, False)

    Private _Barra_Navegacao As TipoBarraDeNavegacao
    Public Property Barra_Navegacao As TipoBarraDeNavegacao
        Get
            Return _Barra_Navegacao
        End Get
        Set(value As TipoBarraDeNavegacao)
            SetProperty(_Barra_Navegacao, value)
        End Set
    End Property

    Private _Barra_Acoes As TipoBarraDeAcoes
    Public Property Barra_Acoes As TipoBarraDeAcoes
        Get
            Return _Barra_Acoes
        End Get
        Set(value As TipoBarraDeAcoes)
            SetProperty(_Barra_Acoes, value)
        End Set
    End Property

End Class
