' Binds the employee-group screen to an ITela_Pai_Funcionarios parent, implementing
' ITela_Edicao_Tela_Pai rather than ITela_Edicao_Local. Both grids take
' Controlador_Grupos_Funcionarios, and the four action buttons take the user's GrupoFuncionario
' permissions. Tela_Carregada adds tooltips and permissions only if Define_Tela_Pai stored a
' parent before Loaded.
Imports S9_Classes

Partial Public Class Tela_Grupos_Funcionarios
            Inherits System.Windows.Controls.UserControl
            Implements ITela_Edicao_Tela_Pai

#Region "Implementação ITela_Edicao_Local"

    Private WithEvents _Tela_Pai As ITela_Pai_Funcionarios
    Sub Define_Tela_Pai(Tela_Pai As ITela_Pai) Implements ITela_Edicao_Tela_Pai.Define_Tela_Pai

        ' A parent of another type is ignored, leaving _Tela_Pai Nothing; the screen then loads
        ' without grid data, button permissions, tooltips or the Permissoes call.
        If TypeOf Tela_Pai Is ITela_Pai_Funcionarios Then

            _Tela_Pai = Tela_Pai


            Grid_Listagem.DataContext = _Tela_Pai.Controlador.Controlador_Grupos_Funcionarios
            Grid_Edicao.DataContext = _Tela_Pai.Controlador.Controlador_Grupos_Funcionarios

            B_Novo.DataContext = Controlador.Permissoes_Usuario_Selecionado.GrupoFuncionario
            B_Salvar.DataContext = Controlador.Permissoes_Usuario_Selecionado.GrupoFuncionario
            B_Editar.DataContext = Controlador.Permissoes_Usuario_Selecionado.GrupoFuncionario
            B_Deletar.DataContext = Controlador.Permissoes_Usuario_Selecionado.GrupoFuncionario

        End If

    End Sub

#End Region

#Region "Carregando Estrutura de Telas"

    Private WithEvents _Dialogo_Modal As S9_Funcoes.Dialogo

    Private Sub Tela_Carregada(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' Carrega Listagem	
        ' Verificando se a tela foi carregada em Pessoas
        If _Tela_Pai IsNot Nothing Then

            ' Tooltip em campos
            Atribui_Tooltips()

            'Minhas permissões em tela
            Permissoes()

        End If

    End Sub

#End Region

End Class
