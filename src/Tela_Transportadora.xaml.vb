Imports System.Windows
Imports LanteDor.DirtyChecker

Partial Public Class UC_Tela_Transportadora
    Inherits System.Windows.Controls.UserControl
    Implements ITela_Edicao_Local

#Region "Implementação ITela_Edicao_Local"

    Private WithEvents _Tela_Pai As ITela_Pai_Transportadora
    ''' <summary>
    ''' Binds only to an ITela_Pai_Transportadora parent.
    ''' </summary>
    Sub Define_Tela_Pai(Tela_Pai As ITela_Pai) Implements ITela_Edicao_Local.Define_Tela_Pai

        If TypeOf Tela_Pai Is ITela_Pai_Transportadora Then

            _Tela_Pai = Tela_Pai

            Grid_Listagem.DataContext = _Tela_Pai.Controlador.Controlador_Transportadoras
            Grid_Edicao.DataContext = _Tela_Pai.Controlador.Controlador_Transportadoras

            ' The buttons follow the TransportadoraVM permission object.
            B_Novo.DataContext = Controlador.Permissoes_Usuario_Selecionado.TransportadoraVM
            B_Salvar.DataContext = Controlador.Permissoes_Usuario_Selecionado.TransportadoraVM
            B_Editar.DataContext = Controlador.Permissoes_Usuario_Selecionado.TransportadoraVM
            B_Deletar.DataContext = Controlador.Permissoes_Usuario_Selecionado.TransportadoraVM

        End If

    End Sub

#End Region

#Region "Eventos"

    ''' <summary>
    ''' One handler for eight boxes. Each sender must be a JaltaRioTextBox or the CType throws
    ''' InvalidCastException, so any box added to this list needs that type.
    ''' </summary>
    Private Async Sub TB_Nome_GotFocus(sender As Object, e As RoutedEventArgs) Handles _
        TB_Razao_Social.GotFocus, _
        TB_Transporte_Empresa.GotFocus, _
        TB_Modo.GotFocus, _
        TB_Modelo_Veiculo.GotFocus, _
        TB_Frete_Responsavel.GotFocus, _
        TB_Especie.GotFocus, _
        TB_Marca.GotFocus, _
        TB_Nome.GotFocus


        ' Selects all text on focus, so typing replaces the field's contents.
        Await CType(sender, JaltaRioControls.JaltaRioTextBox).Selec_Tudo()

    End Sub

#End Region

#Region "Carregando Estrutura de Telas"

    ' Carrega Listagem	
    Private WithEvents _Dialogo_Modal As S9_Funcoes.Dialogo

    ''' <summary>
    ''' Tooltips and permissions are applied only when a parent was set before Loaded.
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
