' Drives the options bar of the advanced product/service search, acting on the enclosing search
' screen found through the visual tree. Reading Tela_Pai also sets this control's DataContext to
' that screen's Controlador. The print button shows a wait overlay and starts the export, and
' handlers hooked once on Loaded hide the overlay on completion or error, showing the error in a
' dialog.
Imports System.Windows
Imports JaltaRioControls
Imports S9_Classes
Imports S9_Funcoes
Imports JaltaRio_Funcoes
Imports System.Windows.Threading

Partial Public Class UC_ProdServ_Busca_Avancada_Opcoes


#Region " Variáveis Internas "

    ''' <summary>
    ''' One overlay instance per control, so the handlers that hide it act on the same object that
    ''' Imprimir_Lista shows.
    ''' </summary>
    Private ReadOnly Espera_Circular As New Espera_Circular

#End Region


#Region " Propriedades Publicas "

    Private _Tela_Pai As Tela_Busca_ProdServ_Avancada
    Public Property Tela_Pai As Tela_Busca_ProdServ_Avancada
        Get
            If _Tela_Pai Is Nothing Then

                _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Busca_ProdServ_Avancada)(Me, Nothing)

                If _Tela_Pai IsNot Nothing Then
                    Me.DataContext = _Tela_Pai.Controlador
                End If
            End If
            Return _Tela_Pai
        End Get
        Set(ByVal value As Tela_Busca_ProdServ_Avancada)
            _Tela_Pai = value
        End Set
    End Property

#End Region

#Region "Eventos"

    Private Sub Configurar_Tela_Click(sender As Object, e As RoutedEventArgs) Handles Configurar_Tela.Click
        ' Permission depends on the query type: Produto checks the first flag and Servico the
        ' second, while any other type skips the check and opens the screen.
        If (Tela_Pai.Tipo_Consulta = Tipo_Busca_Avancada_Prod_Serv.Produto _
           AndAlso Not Tela_Pai.Permite_Abrir_Configuracao_Consulta_1) OrElse _
           (Tela_Pai.Tipo_Consulta = Tipo_Busca_Avancada_Prod_Serv.Servico _
       AndAlso Not Tela_Pai.Permite_Abrir_Configuracao_Consulta_2) Then

            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "O funcionário '" & S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para abrir a tela de configurações.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Configurar_Tela, Nothing, "", TextAlignment.Center, False, True, False)
        Else
            Dim Tela As New Tela_ProdServ_Configuracoes_Busca_Avancada(Tela_Pai, Tela_Pai.Controlador.Controlador_Configuracoes_Busca_Avancada)
            Modulo_Animacoes.Exibir_Tela(Tela, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
        End If
    End Sub

    Private Sub Imprimir_Lista_Click(sender As Object, e As RoutedEventArgs) Handles Imprimir_Lista.Click
        ' The export is handed to Exibir_Tela as a callback rather than called here, and the
        ' overlay stays up until a completion or error handler hides it.
        Modulo_Animacoes.Exibir_Tela(Espera_Circular, Tela_Pai.Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Sub() Tela_Pai.Controlador.Exportar_Lista(), Nothing, True, Nothing)
    End Sub

#End Region


    Private Sub Exibe_Erro(ex As Exception)
        Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Configurar_Tela, Nothing, "", TextAlignment.Center, False, True, False)
        Modulo_Animacoes.Ocultar_Tela(Espera_Circular, 300, 0, True, Nothing, False, Nothing)
    End Sub

    Private Sub UC_ProdServ_Busca_Avancada_Opcoes_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method keeps its value per instance across Loaded events,
        ' which can fire again when the control re-enters the tree, so the handlers are added only
        ' once.
        Static _exportHandlersBound As Boolean = False

        If _exportHandlersBound Then Exit Sub

        ' Exits before setting the flag, so a later Loaded retries once the parent screen can be
        ' found.
        If Tela_Pai Is Nothing Then Exit Sub

        AddHandler Tela_Pai.Controlador.Ocorreu_Erro_Exportacao, AddressOf Exibe_Erro
        AddHandler Tela_Pai.Controlador.Concluiu_Exportacao, Sub()
                                                                 Tela_Pai.Controlador.Exportar_Lista()
                                                                 Modulo_Animacoes.Ocultar_Tela(Espera_Circular, 300, 0, True, Nothing, False, Nothing)
                                                             End Sub

        _exportHandlersBound = True
    End Sub

End Class
