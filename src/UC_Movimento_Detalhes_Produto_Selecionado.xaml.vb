' Code-behind for a movement item's detail view that opens a photo panel for the item bound as
' DataContext. The button handler builds the panel, copies the header image into slot 0, shows the
' panel and starts the first background worker. Photos 1 to 4 then load one at a time: each
' worker's completion handler fills its slot, removes that slot's spinner and starts the next
' worker. The handlers share Linha_Saida, UC_Fotos and the spinner fields, so the button handler
' must run before any worker does.
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Windows
Imports System.Windows.Media.Animation
Imports JaltaRio_Funcoes
Imports JaltaRio_Funcoes.Arvore_Visual
Imports JaltaRio_Funcoes.Ex_Enumeradores
Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes

Public Class MovimentoDetalhesProduto

    Private WithEvents UC_Fotos As UC_Movimento_Detalhes_Produtos_Fotos

    Private WithEvents _BG_Foto1, _BG_Foto2, _BG_Foto3, _BG_Foto4 As BackgroundWorker
    Private _Espera_Circular1, _Espera_Circular2, _Espera_Circular3, _Espera_Circular4 As Espera_Circular

    Private Linha_Saida As S9_Classes.Movimento_Item

    ''' <summary>
    ''' Nearest MovementScreenBase ancestor of this control; its Tela_Raiz and Tela_Em_Si are passed
    ''' to Exibir_Tela when the photo panel is shown.
    ''' </summary>
    Public ReadOnly Property Tela_Pai As MovementScreenBase
        Get
            Return Localiza_Visual_Parent(Of MovementScreenBase)(Me, Nothing)
        End Get
    End Property

#Region "Voltar"

    Private Sub UC_Movimento_Detalhes_Produto_Selecionado_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Static Ja_Carregou As Boolean = False
        If Ja_Carregou Then Exit Sub
        Ja_Carregou = True
    End Sub

#End Region

#Region "UC_Fotos"

    Private Sub B_Ver_Fotos_Click(sender As Object, e As RoutedEventArgs) Handles B_Ver_Fotos.Click
        ' DataContext is taken as the Movimento_Item; when nothing is bound, no panel is created
        ' and no worker starts.
        Linha_Saida = DataContext
        If Linha_Saida Is Nothing Then Exit Sub

        UC_Fotos = New UC_Movimento_Detalhes_Produtos_Fotos

        UC_Fotos.Foto0.Source = Foto_Cabecalho.Source
        UC_Fotos.Foto0.Stretch = New Converter_Tamanho_Stretch().Convert(UC_Fotos.Foto0.Source, Nothing, 300, Nothing)

        ' Tipo is read as a Tipos_Prod_Serv; only services change the heading, so products keep
        ' the panel's own title.
        If Ler_Item(Of Tipos_Prod_Serv, String)(Linha_Saida.Linha_Banco_Dados.Tipo, False) = Tipos_Prod_Serv.Servico Then
            UC_Fotos.Cab_Nome.Text = "Fotos do Serviço"
        End If

        ' One spinner per photo slot, each removed only by the completion handler for that slot.
        _Espera_Circular1 = New Espera_Circular
        _Espera_Circular2 = New Espera_Circular
        _Espera_Circular3 = New Espera_Circular
        _Espera_Circular4 = New Espera_Circular

        UC_Fotos.Grid_Foto1.Children.Add(_Espera_Circular1)
        UC_Fotos.Grid_Foto2.Children.Add(_Espera_Circular2)
        UC_Fotos.Grid_Foto3.Children.Add(_Espera_Circular3)
        UC_Fotos.Grid_Foto4.Children.Add(_Espera_Circular4)

        Exibir_Tela(UC_Fotos, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

        ' Workers 2 to 4 are cleared so that only worker 1 runs now; each later worker is created
        ' only after the one before it finishes.
        _BG_Foto2 = Nothing
        _BG_Foto3 = Nothing
        _BG_Foto4 = Nothing
        _BG_Foto1 = New BackgroundWorker
        ' Linha_Saida goes in as the argument, so DoWork reads the item without touching UI state.
        _BG_Foto1.RunWorkerAsync(Linha_Saida)
    End Sub

    Private Sub UC_Fotos_Clicou_Voltar() Handles UC_Fotos.Clicou_Voltar
        Ocultar_Tela(UC_Fotos, 300, 0, True, Nothing, False, Nothing)
    End Sub

#Region "Linha"

    Private Sub _BG_Foto_DoWork(sender As Object, e As DoWorkEventArgs) Handles _BG_Foto1.DoWork
        ' Runs off the UI thread and only produces the image for photo 1; the result is applied to
        ' the panel in the completion handler.
        e.Result = CType(CType(e.Argument, S9_Classes.Movimento_Item).Controlador_Prod_Serv, Classe_ProdServ).Controlador_Fotos.Foto_Source(1)
    End Sub

    Private Sub _BG_Foto_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles _BG_Foto1.RunWorkerCompleted
        If e.Error IsNot Nothing Then Trace.TraceError(e.Error.ToString())
        ' On an error the slot is left empty, its spinner is still removed and the chain still
        ' goes on. For example, if photo 2 fails, Foto2 stays blank and photo 3 still loads.
        UC_Fotos.Foto1.Source = If(e.Error Is Nothing, e.Result, Nothing)
        ' Stretch comes from the loaded source through the same converter and parameter 300 used
        ' for slot 0.
        UC_Fotos.Foto1.Stretch = New Converter_Tamanho_Stretch().Convert(UC_Fotos.Foto1.Source, Nothing, 300, Nothing)

        UC_Fotos.Grid_Foto1.Children.Remove(_Espera_Circular1)

        _BG_Foto2 = New BackgroundWorker
        _BG_Foto2.RunWorkerAsync(Linha_Saida)
    End Sub

    Private Sub _BG_Foto2_DoWork(sender As Object, e As DoWorkEventArgs) Handles _BG_Foto2.DoWork
        e.Result = CType(CType(e.Argument, S9_Classes.Movimento_Item).Controlador_Prod_Serv, Classe_ProdServ).Controlador_Fotos.Foto_Source(2)
    End Sub

    Private Sub _BG_Foto2_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles _BG_Foto2.RunWorkerCompleted
        If e.Error IsNot Nothing Then Trace.TraceError(e.Error.ToString())
        UC_Fotos.Foto2.Source = If(e.Error Is Nothing, e.Result, Nothing)
        UC_Fotos.Foto2.Stretch = New Converter_Tamanho_Stretch().Convert(UC_Fotos.Foto2.Source, Nothing, 300, Nothing)

        UC_Fotos.Grid_Foto2.Children.Remove(_Espera_Circular2)

        _BG_Foto3 = New BackgroundWorker
        _BG_Foto3.RunWorkerAsync(Linha_Saida)
    End Sub

    Private Sub _BG_Foto3_DoWork(sender As Object, e As DoWorkEventArgs) Handles _BG_Foto3.DoWork
        e.Result = CType(CType(e.Argument, S9_Classes.Movimento_Item).Controlador_Prod_Serv, Classe_ProdServ).Controlador_Fotos.Foto_Source(3)
    End Sub

    Private Sub _BG_Foto3_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles _BG_Foto3.RunWorkerCompleted
        If e.Error IsNot Nothing Then Trace.TraceError(e.Error.ToString())
        UC_Fotos.Foto3.Source = If(e.Error Is Nothing, e.Result, Nothing)
        UC_Fotos.Foto3.Stretch = New Converter_Tamanho_Stretch().Convert(UC_Fotos.Foto3.Source, Nothing, 300, Nothing)

        UC_Fotos.Grid_Foto3.Children.Remove(_Espera_Circular3)

        _BG_Foto4 = New BackgroundWorker
        _BG_Foto4.RunWorkerAsync(Linha_Saida)
    End Sub

    Private Sub _BG_Foto4_DoWork(sender As Object, e As DoWorkEventArgs) Handles _BG_Foto4.DoWork
        e.Result = CType(CType(e.Argument, S9_Classes.Movimento_Item).Controlador_Prod_Serv, Classe_ProdServ).Controlador_Fotos.Foto_Source(4)
    End Sub

    ''' <summary>
    ''' Last step of the chain, so no further worker is started after photo 4.
    ''' </summary>
    Private Sub _BG_Foto4_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles _BG_Foto4.RunWorkerCompleted
        If e.Error IsNot Nothing Then Trace.TraceError(e.Error.ToString())
        UC_Fotos.Foto4.Source = If(e.Error Is Nothing, e.Result, Nothing)
        UC_Fotos.Foto4.Stretch = New Converter_Tamanho_Stretch().Convert(UC_Fotos.Foto4.Source, Nothing, 300, Nothing)

        UC_Fotos.Grid_Foto4.Children.Remove(_Espera_Circular4)
    End Sub

#End Region

#End Region

End Class
