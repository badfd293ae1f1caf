Imports System.Runtime.CompilerServices

''' <summary>A screen of the employee area asks its host for the navigation and action bars it works with.</summary>
Public Module Barras_Tela_Pai

    <Extension>
    Public Sub Mostrar_Barra_Navegacao(Tela_Pai As ITela_Pai_Funcionarios, Tipo As TipoBarraDeNavegacao)
        Tela_Pai.Controlador.Barra_Navegacao = Tipo
    End Sub

    <Extension>
    Public Sub Mostrar_Barra_Acoes(Tela_Pai As ITela_Pai_Funcionarios, Tipo As TipoBarraDeAcoes)
        Tela_Pai.Controlador.Barra_Acoes = Tipo
    End Sub

End Module
