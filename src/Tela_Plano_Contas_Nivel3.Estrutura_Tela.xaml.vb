' Binds the third-level chart-of-accounts screen to an ITela_Pai_Contas_Nivel_1 parent, like the
' first two levels. Both grids take Controlador_Classes_Plano_Contas_Nivel3, and the four action
' buttons take the user's ClassePlanoContaNivel3 permissions. Tela_Carregada applies tooltips and
' permissions only when that parent was stored before Loaded.
Imports S9_Classes
Imports S9_Funcoes

Partial Public Class Tela_Plano_Contas_Nivel3
    Inherits System.Windows.Controls.UserControl
    Implements ITela_Edicao_Local

#Region "Implementação ITela_Edicao_Local"

    Private WithEvents _Tela_Pai As ITela_Pai_Contas_Nivel_1
    Sub Define_Tela_Pai(Tela_Pai As ITela_Pai) Implements ITela_Edicao_Local.Define_Tela_Pai

        ' Any other parent type is ignored and leaves _Tela_Pai Nothing, so none of the bindings
        ' below are set and Loaded skips its setup.
        If TypeOf Tela_Pai Is ITela_Pai_Contas_Nivel_1 Then

            _Tela_Pai = Tela_Pai

            Grid_Listagem.DataContext = _Tela_Pai.Controlador.Controlador_Classes_Plano_Contas_Nivel3
            Grid_Edicao.DataContext = _Tela_Pai.Controlador.Controlador_Classes_Plano_Contas_Nivel3

            B_Novo.DataContext = Controlador.Permissoes_Usuario_Selecionado.ClassePlanoContaNivel3
            B_Salvar.DataContext = Controlador.Permissoes_Usuario_Selecionado.ClassePlanoContaNivel3
            B_Editar.DataContext = Controlador.Permissoes_Usuario_Selecionado.ClassePlanoContaNivel3
            B_Deletar.DataContext = Controlador.Permissoes_Usuario_Selecionado.ClassePlanoContaNivel3

        End If

    End Sub

#End Region

#Region "Carregando Estrutura de Telas"

    ' Carrega Listagem	
    Private WithEvents _Dialogo_Modal As Dialogo

    Private Sub Tela_Carregada(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded


        ' Verificando se a tela foi carregada corretamente
        If _Tela_Pai IsNot Nothing Then

            ' Tooltip em campos
            Atribui_Tooltips()

            'Minhas permissões em tela
            Permissoes()

        End If

    End Sub

#End Region

End Class
