' Binds the first-level chart-of-accounts screen to an ITela_Pai_Contas_Nivel_1 parent. Both grids
' take Controlador_Classes_Plano_Contas_Nivel1, and the four action buttons take the user's
' ClassePlanoContaNivel1 permissions. When TB_Nome gets focus, its whole text is selected.
' Tela_Carregada applies tooltips and permissions only after Define_Tela_Pai has stored a parent
' of that type.
Imports S9_Classes
Partial Public Class Tela_Plano_Contas_Nivel1
    Inherits System.Windows.Controls.UserControl
    Implements ITela_Edicao_Local


#Region "Implementação ITela_Edicao_Local"

    Private WithEvents _Tela_Pai As ITela_Pai_Contas_Nivel_1
    Sub Define_Tela_Pai(Tela_Pai As ITela_Pai) Implements ITela_Edicao_Local.Define_Tela_Pai

        ' Other parent types are ignored, so _Tela_Pai stays Nothing and Tela_Carregada does
        ' nothing.
        If TypeOf Tela_Pai Is ITela_Pai_Contas_Nivel_1 Then

            _Tela_Pai = Tela_Pai

            Grid_Listagem.DataContext = _Tela_Pai.Controlador.Controlador_Classes_Plano_Contas_Nivel1
            Grid_Edicao.DataContext = _Tela_Pai.Controlador.Controlador_Classes_Plano_Contas_Nivel1


            B_Novo.DataContext = Controlador.Permissoes_Usuario_Selecionado.ClassePlanoContaNivel1
            B_Salvar.DataContext = Controlador.Permissoes_Usuario_Selecionado.ClassePlanoContaNivel1
            B_Editar.DataContext = Controlador.Permissoes_Usuario_Selecionado.ClassePlanoContaNivel1
            B_Deletar.DataContext = Controlador.Permissoes_Usuario_Selecionado.ClassePlanoContaNivel1

        End If

    End Sub


#End Region


#Region "Eventos"


    ''' <summary>
    ''' Only TB_Nome is handled here. The sender must be a JaltaRioTextBox.
    ''' </summary>
    Private Async Sub TB_Nome_GotFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles TB_Nome.GotFocus

        ' The handler is Async Sub, so GotFocus returns to WPF at this Await while Selec_Tudo may
        ' still be running.
        Await CType(sender, JaltaRioControls.JaltaRioTextBox).Selec_Tudo()

    End Sub

#End Region


#Region "Carregando Estrutura de Telas"

    ' Carrega Listagem	
    Private WithEvents _Dialogo_Modal As S9_Funcoes.Dialogo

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
