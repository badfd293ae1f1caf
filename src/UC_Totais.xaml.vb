' A totals panel that gathers the loaded lists from four sibling tabs of the parent financial
' screen and passes them to its own controller. Atualizar_Grid asks the parent to force the totals
' search while _Preenchido is False. Pesquisas_Terminadas then reads each tab's controller list,
' hands all four to Controlador, and hides the waiting spinner if it is showing. Configurar must
' run first, because both Controlador and the tab lookups go through Tela_Pai.
Imports S9_Funcoes

Public Class UC_Totais
    Dim WithEvents _Controlador As S9_Classes.Classe_Aviso_Totais

    Private _Espera_Circular_Totais As Espera_Circular

    Private _Preenchido As Boolean

#Region "Auxiliares"

    Public ReadOnly Property Controlador As S9_Classes.Classe_Aviso_Totais
        Get
            ' The controller is cached after the first read and needs Tela_Pai to be set.
            If _Controlador Is Nothing Then
                _Controlador = Tela_Pai.Tela_Pai.Controlador.Controlador_Aviso_Totais
            End If
            Return _Controlador
        End Get
    End Property

#End Region

    Public ReadOnly Property Tela_Pai As UC_Telas_Financeiro

    Public Sub Configurar(Tela_Pai As UC_Telas_Financeiro)
        Me._Tela_Pai = Tela_Pai

        DataContext = Controlador

    End Sub

    Public Sub Atualizar_Grid()

        ' Only forces a search while _Preenchido is False. Once it is True, this call does
        ' nothing.
        If Not _Preenchido Then
            Tela_Pai.Forca_Pesquisa_Totais()
        End If

    End Sub


    Public Sub Pesquisas_Terminadas()

        ' Each tab's UserControl is cast to its concrete type, and its controller is cast to the
        ' generic data class over View_Contas_Receber_Pagar. If a tab holds a different control
        ' type, DirectCast throws InvalidCastException.
        Dim Lista_Debito_Pagar = DirectCast(DirectCast(Tela_Pai.Aba_Cartoes_Recebidos.UserControl, UC_Cartoes_Nao_Recebidos).Controlador, JaltaRio_Classe_Dados.JaltaRioClasse_Dados(Of S9_Classe_Dados.View_Contas_Receber_Pagar, S9_Classe_Dados.S9DbContext)).Lista
        Dim Lista_Cheques_Depositar = DirectCast(DirectCast(Tela_Pai.Aba_Cheques_Depositar.UserControl, UC_Cheques_Depositar).Controlador, JaltaRio_Classe_Dados.JaltaRioClasse_Dados(Of S9_Classe_Dados.View_Contas_Receber_Pagar, S9_Classe_Dados.S9DbContext)).Lista
        Dim Lista_Contas_Pagar = DirectCast(DirectCast(Tela_Pai.Aba_Contas_Pagar.UserControl, UC_Contas_Pagar).Controlador, JaltaRio_Classe_Dados.JaltaRioClasse_Dados(Of S9_Classe_Dados.View_Contas_Receber_Pagar, S9_Classe_Dados.S9DbContext)).Lista
        Dim Lista_Contas_Receber = DirectCast(DirectCast(Tela_Pai.Aba_Contas_Receber.UserControl, UC_Contas_Receber).Controlador, JaltaRio_Classe_Dados.JaltaRioClasse_Dados(Of S9_Classe_Dados.View_Contas_Receber_Pagar, S9_Classe_Dados.S9DbContext)).Lista

        ' Passes the lists as non-generic IList in this order: card tab, cheques, payables,
        ' receivables.
        Controlador.Pesquisas_Terminadas(CType(Lista_Debito_Pagar, IList), CType(Lista_Cheques_Depositar, IList), CType(Lista_Contas_Pagar, IList), CType(Lista_Contas_Receber, IList))

        ' Hides the spinner only when one exists and is currently visible.
        If _Espera_Circular_Totais IsNot Nothing AndAlso _Espera_Circular_Totais.IsVisible Then
            Modulo_Animacoes.Ocultar_Tela(_Espera_Circular_Totais, 300, 0, True, Nothing, False, Nothing)
        End If

    End Sub

End Class
