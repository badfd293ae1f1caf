' Binds the second-level chart-of-accounts screen to its parent, which must be an
' ITela_Pai_Contas_Nivel_1, the same parent type as the first-level screen. Both grids take
' Controlador_Classes_Plano_Contas_Nivel2, and the buttons take ClassePlanoContaNivel2
' permissions.
Imports S9_Classes

Partial Public Class Tela_Plano_Contas_Nivel2
    Inherits System.Windows.Controls.UserControl
    Implements ITela_Edicao_Local

#Region "Implementação ITela_Edicao_Local"

    Private WithEvents _Tela_Pai As ITela_Pai_Contas_Nivel_1
    Sub Define_Tela_Pai(Tela_Pai As ITela_Pai) Implements ITela_Edicao_Local.Define_Tela_Pai

        If TypeOf Tela_Pai Is ITela_Pai_Contas_Nivel_1 Then

            _Tela_Pai = Tela_Pai

            Grid_Listagem.DataContext = _Tela_Pai.Controlador.Controlador_Classes_Plano_Contas_Nivel2
            Grid_Edicao.DataContext = _Tela_Pai.Controlador.Controlador_Classes_Plano_Contas_Nivel2


            B_Novo.DataContext = Controlador.Permissoes_Usuario_Selecionado.ClassePlanoContaNivel2
            B_Salvar.DataContext = Controlador.Permissoes_Usuario_Selecionado.ClassePlanoContaNivel2
            B_Editar.DataContext = Controlador.Permissoes_Usuario_Selecionado.ClassePlanoContaNivel2
            B_Deletar.DataContext = Controlador.Permissoes_Usuario_Selecionado.ClassePlanoContaNivel2

        End If

    End Sub

#End Region

#Region "Carregando Estrutura de Telas"

    ''' <summary>
    ''' Runs on Loaded, so Define_Tela_Pai must be called first; with no stored parent, neither
    ''' tooltips nor permissions are applied.
    ''' </summary>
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
