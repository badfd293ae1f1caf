' Wires a filter panel's save and clear buttons to the freight filter controller of the enclosing
' simple search screen. Each click reaches that controller through Tela_Pai, which finds the
' parent screen by searching up the visual tree on first use and then caches it. Save failures are
' caught and shown in a small modal dialog rather than propagated.
Imports System.Windows
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes

Public Class UC_Frete_Busca_Filtro_Transporte_Proprio

#Region " Variáveis e Objetos "
    Public Property Nao_Altera_Filtro As Boolean = False

    Private _Tela_Pai As Tela_Busca_Simples(Of S9DbContext, Frete, View_Frete_Proprio_Busca, Classe_Frete_Transporte_Proprio, UC_Tela_Frete)
    Public Property Tela_Pai As Tela_Busca_Simples(Of S9DbContext, Frete, View_Frete_Proprio_Busca, Classe_Frete_Transporte_Proprio, UC_Tela_Frete)
        Get
            ' Only an empty cache triggers the visual-tree search, so a screen assigned through
            ' the setter takes precedence over it.
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Busca_Simples(Of S9DbContext, Frete, View_Frete_Proprio_Busca, Classe_Frete_Transporte_Proprio, UC_Tela_Frete))(Me, Nothing)
            End If
            Return _Tela_Pai
        End Get
        Set(value As Tela_Busca_Simples(Of S9DbContext, Frete, View_Frete_Proprio_Busca, Classe_Frete_Transporte_Proprio, UC_Tela_Frete))
            _Tela_Pai = value
        End Set
    End Property
#End Region

#Region " Eventos da Tela "
    Private Sub B_Gravar_Click(sender As Object, e As RoutedEventArgs) Handles B_Gravar.Click
        Try
            Tela_Pai.Controlador.Controlador_Frete_Filtro.Gravar_Lista()
        Catch ex As Exception
            ' The exception message is appended below a fixed heading, and the save button is
            ' passed to the dialog alongside the root and current screens.
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Erro", "Houve o erro abaixo ao gravar." & vbCrLf & vbCrLf & ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Gravar, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub
    Private Sub B_Limpar_Click(sender As Object, e As RoutedEventArgs) Handles B_Limpar.Click
        ' Unlike saving, clearing has no error handling here, so any exception from the controller
        ' leaves this handler.
        Tela_Pai.Controlador.Controlador_Frete_Filtro.Limpar_Propriedades()
    End Sub
#End Region

End Class
