' Displays the sequences passed to the constructor through a controller built from them, which
' becomes the DataContext for the XAML bindings. The constructor creates the controller and calls
' Desmarcar_Efetivado_Financeiro_Lista_Sequencias on it before binding. On first load, focus moves
' to the next focusable element. Closing is routed through Fechar(False). The copy button has the
' controller copy the sequences to the clipboard, then opens a small modal notice.
Imports System.Windows
Imports System.Windows.Controls
Imports JaltaRioControls
Imports S9_Classes
Imports S9_Funcoes

Public Class Tela_Exibir_Sequencias_Efetivadas_Sem_Financeiro
    Inherits JaltaRioTela_Acoplavel

    Public Property Controlador As Classe_Exibir_Sequencias_Efetivadas_Sem_Financeiro

#Region "Carregar"

    Sub New(Itens As IEnumerable(Of Classe_Verificacao_Logica_Banco_Dados_Erros_Existentes.Sequencias_Efetivadas_Sem_Financeiro))

        ' This call is required by the designer.
        InitializeComponent()

        Controlador = New Classe_Exibir_Sequencias_Efetivadas_Sem_Financeiro(Itens)

        ' Runs before DataContext is set, so bindings see the controller after this call.
        Controlador.Desmarcar_Efetivado_Financeiro_Lista_Sequencias()

        Me.DataContext = Controlador

    End Sub

    Private Sub Tela_Exibir_Sequencias_Efetivadas_Sem_Financeiro_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles Me.Loaded
        ' Static locals live per instance, so a repeated Loaded event (e.g. re-adding to the
        ' visual tree) skips the focus move.
        Static primeira_tela As Boolean = False
        If primeira_tela Then Exit Sub
        primeira_tela = True

        MoveFocus(New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next))
    End Sub

#End Region

#Region "Controles da Tela"

    Private Sub Botoes_Controle_Tela_Antes_Fechar(sender As Object, e As ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar
        ' Cancels the default close so that closing goes through Fechar(False) instead.
        e.Cancelar = True
        Me.Fechar(False)
    End Sub

    Private Sub B_Copiar_Area_Transferencia_Click(sender As Object, e As RoutedEventArgs) Handles B_Copiar_Area_Transferencia.Click

        Controlador.Copiar_Sequencias_Area_De_Transferencia()

        Dim parent As Grid = Me.Tela_Raiz
        Dim owner As Grid = Me.Tela_em_Si
        Dim titulo As String = "Atenção"
        Dim texto As String = "Sequências copiadas para Área de Transferência."
        Dim exibir_botoes_sim_nao As Boolean = False
        Dim icone As String = ""
        Dim tamanho As Tamanhos_Dialogo_Modal = Tamanhos_Dialogo_Modal.Pequeno
        Dim Frame_Com_Foco As Boolean = False

        ' The notice has no yes/no buttons and no callback, and focus returns to the copy button
        ' after it closes.
        Dim foco_apos_fechar_dialogo As UIElement = Me.B_Copiar_Area_Transferencia
        Dim Acao_Dialogo As Dialogo.CallBack_Opcional = Nothing

        Dialogo.Exibir(parent,
                                    owner,
                                    titulo,
                                    texto,
                                    exibir_botoes_modal_opcoes:=exibir_botoes_sim_nao,
                                    icone:=icone,
                                    tamanho:=tamanho,
                                    foco_apos_fechar_dialogo:=foco_apos_fechar_dialogo,
                                    acao:=Acao_Dialogo,
                                    Frame_com_foco:=Frame_Com_Foco)
    End Sub
#End Region

End Class
