' Hosts the employee screen under an ITela_Pai_Funcionarios parent, binding both grids to
' Controlador_Funcionarios and the action buttons to the user's Funcionario permissions.
' Tela_Carregada adds tooltips and permissions only once a parent of that type is stored. Changing
' the slider tab loads the chosen tab's content on demand, except for six tabs whose content needs
' no load.
Imports System.Windows.Controls
Imports LanteDor.DirtyChecker
Imports S9_Funcoes

Partial Public Class Tela_Funcionarios
    Inherits UserControl
    Implements ITela_Edicao_Local

#Region "Implementação ITela_Edicao_Local"

    Private WithEvents _Tela_Pai As ITela_Pai_Funcionarios
    Sub Define_Tela_Pai(Tela_Pai As ITela_Pai) Implements ITela_Edicao_Local.Define_Tela_Pai

        If TypeOf Tela_Pai Is ITela_Pai_Funcionarios Then

            _Tela_Pai = Tela_Pai

            Grid_Listagem.DataContext = _Tela_Pai.Controlador.Controlador_Funcionarios
            Grid_Edicao.DataContext = _Tela_Pai.Controlador.Controlador_Funcionarios

            B_Novo.DataContext = Controlador.Permissoes_Usuario_Selecionado.Funcionario
            B_Salvar.DataContext = Controlador.Permissoes_Usuario_Selecionado.Funcionario
            B_Editar.DataContext = Controlador.Permissoes_Usuario_Selecionado.Funcionario
            B_Deletar.DataContext = Controlador.Permissoes_Usuario_Selecionado.Funcionario

        End If

    End Sub

#End Region

#Region "Carregando Estrutura de Telas"

    Private WithEvents _Dialogo_Modal As Dialogo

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

#Region "Abas"

    Private Async Sub Slider_Menu_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Slider_Menu.SelectionChanged

        ' Skips selection changes raised before the slider is loaded, so no tab load runs while
        ' the screen is still being built.
        If Slider_Menu.IsLoaded Then

            Dim Item_Selecionado As JaltaRioControls.JaltaRioSliderItem = CType(Slider_Menu.SelectedItem, JaltaRioControls.JaltaRioSliderItem)

            ' Abas que não precisam de carregamento de conteúdo
            Dim Abas_Sem_Carregamento As UserControl() = {Aba_Adicionais.UserControl, Aba_Cadastrais.UserControl, Aba_Comissao.UserControl, Aba_Pessoais.UserControl, Aba_Documentos.UserControl, Aba_Empresa.UserControl}

            ' Contains compares the UserControl references. Picking Aba_Pessoais skips loading,
            ' while any tab outside the six awaits Carregar_Conteudo_Abas before the index check
            ' below.
            If Not Abas_Sem_Carregamento.Contains(Item_Selecionado.UserControl) Then
                Await Carregar_Conteudo_Abas(Item_Selecionado.UserControl, True)
            End If

            ' Only index 10 shows the _UC_Tabelas balloon, whether or not that tab was loaded
            ' above.
            If Slider_Menu.SelectedIndex = 10 Then
                _UC_Tabelas.Mostra_Balao()
            End If

        End If

    End Sub

#End Region

End Class
