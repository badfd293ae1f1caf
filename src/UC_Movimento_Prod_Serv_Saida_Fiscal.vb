' Fiscal sales product panel that chooses which header control to create, hides the item edit
' button and supplies fiscal template names. Before an item is removed on the Saida_Fiscal screen,
' it checks whether the user may cancel items.
Imports S9_Classes
Imports JaltaRioControls
Imports S9_Funcoes
Imports S9_Classe_Dados
Imports GrapeCity.ActiveReports
Imports S9_Ambiente


Public Class UC_Movimento_Prod_Serv_Saida_Fiscal
    Inherits UC_Movimento_Prod_Serv_Saida

#Region "Variaveis"

#End Region

#Region "Eventos"

    Public Sub New()

    End Sub

#End Region

#Region "Métodos"

    Protected Overrides Function Criar_Cabecalho_Prod_Serv() As UC_Movimento_Prod_Serv_Cabecalho
        ' Only Saida_Fiscal, on a computer with a fiscal printer, gets the ECF header. Every other screen gets the generic fiscal
        ' header.
        If Tela_Pai.Tipo_Tela = Enumerador.Movimento.Telas.Telas_Movimento.Saida_Fiscal AndAlso Impressora_Fiscal.Configurado Then
            Return New UC_Movimento_Prod_Serv_Cabecalho_Saida_ECF_Fiscal(Tela_Pai,
                                                                 Instanciar_Configuracoes_Prod_Serv_Cabecalho,
                                                                 Tela_Pai.Tela_Raiz,
                                                                  Tela_Pai.Tela_Em_Si)
        Else
            Return New UC_Movimento_Prod_Serv_Cabecalho_Saida_Fiscal(Tela_Pai,
                                                                 Instanciar_Configuracoes_Prod_Serv_Cabecalho,
                                                                 Tela_Pai.Tela_Raiz,
                                                                  Tela_Pai.Tela_Em_Si)
        End If
    End Function

    Private Sub UC_Movimento_Prod_Serv_Saida_Fiscal_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' Hidden each time the control loads, so the edit button is never available on this panel.
        Button_Editar_Item.Visibility = Windows.Visibility.Collapsed

    End Sub

    ''' <summary>
    ''' Replaces the base name for the simple view's template.
    ''' </summary>
    Protected Overrides Function Retorna_Nome_Template_Simples() As String
        Return "Simples_Fiscal"
    End Function

    ''' <summary>
    ''' Replaces the base name for the medium view's template.
    ''' </summary>
    Protected Overrides Function Retorna_Nome_Template_Medio() As String
        Return "Medio_Fiscal"
    End Function

    Protected Overrides Sub Continua_Apagando_Produto(ByVal Item_Selecionado As Movimento_Item)
        ' Only on Saida_Fiscal is permission checked first, and the same message text is passed to
        ' VENDAS_PODE_CANCELAR_ITEM. When the check fails, a modal names the employee by nickname
        ' and the base removal does not run. Other screen types skip the check entirely.
        If Tela_Pai.Tipo_Tela = Enumerador.Movimento.Telas.Telas_Movimento.Saida_Fiscal AndAlso Not Tela_Pai.Controlador_Movimento.Permissoes_Movimento.VENDAS_PODE_CANCELAR_ITEM("O funcionário '" & S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para cancelar um item.") Then
            S9_Funcoes.Dialogo_Modal.Mostrar("Atenção", "O funcionário '" & S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para cancelar um item.", Tela_Pai.Retorna_Objeto_Foco_Aba_Atual, Nothing, Nothing, False, "OK", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio)

            Exit Sub

        End If
        ' Reached only when the screen is not Saida_Fiscal or the permission was granted.
        MyBase.Continua_Apagando_Produto(Item_Selecionado)
    End Sub

#End Region

End Class
