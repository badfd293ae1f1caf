' Binds this bank-account screen to an ITela_Pai_Contas_Bancarias parent. Both grids take its
' Controlador_Contas_Bancarias, and the four action buttons take the user's ContaBancariaVM
' permissions. Tela_Carregada then adds tooltips and permissions, but only when Define_Tela_Pai
' has already stored a parent of that type before Loaded fires.
Imports S9_Classes

Partial Public Class Tela_Contas_Bancarias
    Inherits System.Windows.Controls.UserControl
    Implements ITela_Edicao_Local

#Region "Implementação ITela_Edicao_Local"

    Private WithEvents _Tela_Pai As ITela_Pai_Contas_Bancarias
    Sub Define_Tela_Pai(Tela_Pai As ITela_Pai) Implements ITela_Edicao_Local.Define_Tela_Pai

        ' Any other parent type is ignored and leaves these bindings unset, so the screen stays
        ' without data and without permission state.
        If TypeOf Tela_Pai Is ITela_Pai_Contas_Bancarias Then

            _Tela_Pai = Tela_Pai

            Grid_Listagem.DataContext = _Tela_Pai.Controlador.Controlador_Contas_Bancarias
            Grid_Edicao.DataContext = _Tela_Pai.Controlador.Controlador_Contas_Bancarias

            B_Novo.DataContext = Controlador.Permissoes_Usuario_Selecionado.ContaBancariaVM
            B_Salvar.DataContext = Controlador.Permissoes_Usuario_Selecionado.ContaBancariaVM
            B_Editar.DataContext = Controlador.Permissoes_Usuario_Selecionado.ContaBancariaVM
            B_Deletar.DataContext = Controlador.Permissoes_Usuario_Selecionado.ContaBancariaVM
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
