' Hosts a query tab and a manifestation tab, pointing each user control back to this window and
' starting both editable lists in the constructor. The manifestation tab is disabled for the
' Dalriro edition or when NF-e is unavailable, and the query list runs its search once, on the
' first load.
#Region "Imports"

Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports GrapeCity.ActiveReports.Chart
Imports S9_Classes.Utilidades_NFe_XML
Imports S9_Recursos.Resources

#End Region

Public Class Tela_NFe_Destinadas
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

#Region "Propriedades"

    Public ReadOnly Property UC_Consulta As UC_NFe_Destinadas_Consultas_Notas_Sefaz
        Get
            Return Aba_Consultar.UserControl
        End Get
    End Property

    Public ReadOnly Property UC_Manifestacao As UC_NFe_Destinadas_Manifestacoes
        Get
            Return Aba_Enviar.UserControl
        End Get
    End Property

#End Region

#Region "Construtores"

    Public Sub New()

        InitializeComponent()

        UC_Consulta.Tela_Pai = Me
        UC_Manifestacao.Tela_Pai = Me

        UC_Manifestacao.Controlador.Inicia_Lista_Editavel(Nothing)
        UC_Consulta.Controlador.Inicia_Lista_Editavel(Nothing)

        'o dalriro não manifesta, apenas consulta e baixa, então deixo indisponível esta tela

        If S9_Ambiente.Ambiente.Sistema.Instancia.Versao_ACP_Rodando = S9_Ambiente.Ambiente.Versao_Shop.Dalriro Or Not (S9_Ambiente.Ambiente.NFe.Tem_NFe) Then
            Aba_Enviar.IsEnabled = False
        End If
    End Sub

#End Region

#Region "Eventos"

    Private Sub Tela_NFe_Destinadas_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded

        ' A Static local in an instance method keeps one flag per window, so later Loaded events,
        ' which WPF raises whenever the element rejoins the tree, skip the focus move and search.
        Static Ja_Carregou As Boolean = False

        If Not Ja_Carregou Then

            Ja_Carregou = True

            ' Sends keyboard focus to the next focusable element in tab order.
            Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

            UC_Consulta.Buscar_Registros()

        End If

    End Sub

#End Region

End Class
