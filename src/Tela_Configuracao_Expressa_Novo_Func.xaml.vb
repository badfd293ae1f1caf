''' <summary>
''' Code-behind for the step 3 page; the wizard window reads its Nome_Funcionario1, Nova_Senha and
''' Confirmar_Senha controls directly, and the page adds no logic.
''' </summary>
Public Class Tela_Configuracao_Expressa_Novo_Func

#Region "Declaração Controladores / Telas"

#End Region

#Region "Declaração Variáveis"
#End Region

#Region "Métodos Construtores"

#End Region

#Region "Sub New"

    Public Sub New()

        InitializeComponent()

        ' Adicione quaisquer inicializações após a chamada InitializeComponent().

    End Sub
#End Region

#Region "Métodos de Inicialização da Tela"

#End Region

#Region "Métodos Destrutores"

#End Region

#Region "Métodos Click"
#End Region

#Region "Métodos Controlador"

#End Region

#Region "Métodos Auxiliares"

#End Region

End Class
