' An employee picker that, given an ITela_Pai_Funcionarios parent, binds both grids to
' Controlador_Funcionarios. It tells the parent to show only the listing navigation bar and an
' actions bar without changes, and it binds no permission buttons.
Imports S9_Classes

Partial Public Class Tela_Seleciona_Funcionario
    Inherits System.Windows.Controls.UserControl

#Region "Implementação ITela_Edicao_Local"

    Private WithEvents _Tela_Pai As ITela_Pai_Funcionarios
    Sub Define_Tela_Pai(Tela_Pai As ITela_Pai)

        If TypeOf Tela_Pai Is ITela_Pai_Funcionarios Then

            _Tela_Pai = Tela_Pai

            Grid_Listagem.DataContext = _Tela_Pai.Controlador.Controlador_Funcionarios
            Grid_Edicao.DataContext = _Tela_Pai.Controlador.Controlador_Funcionarios

            _Tela_Pai.Mostrar_Barra_Navegacao(TipoBarraDeNavegacao.SomenteListagem)
            _Tela_Pai.Mostrar_Barra_Acoes(TipoBarraDeAcoes.SemAlteracoes)
        End If

    End Sub

#End Region


End Class
