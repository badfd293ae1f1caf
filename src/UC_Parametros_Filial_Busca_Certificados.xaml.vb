' A popup control that lists installed certificates in a grid and adds the chosen ones to the
' parent Tela_Parametros_Filial screen. It finds that screen by walking up the visual tree each
' time it is needed and reaches the certificate controller through the screen's Controlador.
' Because of this, the control must sit inside that screen when its buttons are used. Select
' inserts the selected rows, refresh asks for the installed list again, and the header close
' button is redirected to an animated hide.
Imports System.Windows
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Funcoes

Partial Public Class UC_Parametros_Filial_Busca_Certificados

    ''' <summary>
    ''' Found on every access, not cached, so it reflects the control's current position in the
    ''' visual tree.
    ''' </summary>
    Private ReadOnly Property Tela_Pai As Tela_Parametros_Filial
        Get
            Return Arvore_Visual.Localiza_Visual_Parent(Of Tela_Parametros_Filial)(Me, Nothing)
        End Get
    End Property

    Private ReadOnly Property Controlador_Certificados As S9_Classes.Classe_Certificados
        Get
            Return Tela_Pai.Controlador.Controlador_Certificados
        End Get
    End Property

    Public Sub New()

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização depois da chamada InitializeComponent().

    End Sub

    Private Sub B_Selecionar_Click(sender As Object, e As RoutedEventArgs) Handles B_Selecionar.Click

        Try
            ' An exception stops the loop at the failing row; rows inserted before it stay
            ' inserted, and the popup stays open showing the message.
            For i As Int32 = 0 To DataGrid_Certificados.SelectedItems.Count - 1
                Controlador_Certificados.Insere_Certificado(Me.DataGrid_Certificados.SelectedItems(i))
            Next
        Catch ex As Exception
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, dialogo_botoes:=Dialogo.Botoes.Ok,
                           tamanho_dialogo:=Tamanhos_Dialogo_Modal.Alerta, Elemento_Foco_Apos_Fechar:=B_Selecionar)
            Exit Sub
        End Try

        Modulo_Animacoes.Ocultar_Tela(Me)

    End Sub

    Private Sub B_Refresh_Click(sender As Object, e As RoutedEventArgs) Handles B_Refresh.Click

        Controlador_Certificados.Buscar_Certificados_Instalados()

    End Sub

    Private Sub Botoes_Cabecalho_Antes_Fechar(sender As Object, e As JaltaRioControls.ControleTelaEventArgs) Handles Botoes_Cabecalho.Antes_Fechar
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)
        ' Cancels the header's own close so that only the animated hide above removes the control.
        e.Cancelar = True
    End Sub

End Class
