' Lets the user pick a branch and an operation, choose an export folder and run the export of
' outputs, with all data held by a controller that the XAML binds to through DataContext. Each
' lookup button first enlarges the screen, opens a search screen inside Tela_Raiz, and then hooks
' that screen's select and close events to shrink the screen back. The sizes saved by
' Aumentar_Tamanho_Tela are the ones Voltar_Tamanho_Tela restores, so enlarging must always come
' before restoring. On load a timestamped default folder is set, and saving awaits the
' controller's export.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Interop
Imports S9_Utilitarios_Dados.Tela_Busca_Basicos
Imports S9_Utilitarios_Dados
Imports S9_Ambiente
Imports S9_Utilitarios_Dados.Detalhes_Sub_Tabela
Imports S9_Utilitarios_Dados.Detalhe_Sub_Tabela_Padrao
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports JaltaRioControls

Public Class Tela_Exportar_Saidas

    ''' <summary>
    ''' Controller that owns the lookup details, the export path, the Reset_Saidas flag and the
    ''' export itself; the screen only forwards user actions to it.
    ''' </summary>
    Dim _Controlador As New Classe_Movimento_Exporta_Saidas

    ''' <summary>
    ''' Sizes captured just before enlarging; Voltar_Tamanho_Tela animates back to these values.
    ''' </summary>
    Private Height_Original As Decimal = 0
    Private Width_Original As Decimal = 0
    Private Width_Janela_Original As Double = 0
    ''' <summary>
    ''' Target size while a search screen is open: 500 high and 600 wide.
    ''' </summary>
    Private Altura_Detalhe As Decimal = 500
    Private Largura_Detalhe As Decimal = 600

    Public Sub New()

        InitializeComponent()

        ' Makes every XAML binding on this screen resolve against the controller.
        DataContext = _Controlador

    End Sub

#Region "Busca"


    Private Sub Busca_Filial_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Filial.Clicou_Lupa

        Aumentar_Tamanho_Tela()

        ' Opens the branch search inside Tela_Raiz, passing the field's current text along with
        ' the field itself.
        _Controlador.Detalhe_Filial.Selecionar(Tela_Raiz,
                                               Tela_Em_Si,
                                               "Filiais - Busca",
                                               Busca_Operacao,
                                               Nothing,
                                               Busca_Filial.Text,
                                               Nothing,
                                               Nothing,
                                               Nothing,
                                               "",
                                               Nothing,
                                               Nothing,
                                               Nothing,
                                               Busca_Filial,
                                               False,
                                               False,
                                               Ambiente.Estilo_Borda_Fundo_Modulos.Padrao,
                                               Nothing,
                                               0,
                                               True,
                                               True,
                                               True,
                                               "")


        ' Finds the search screen that Selecionar just added by its generic type, so that its
        ' events can be hooked.
        Dim Tela_Busca As Tela_Busca_Basicos(Of Filiais, Filiais) = (From Item In Tela_Raiz.Children Where TypeOf Item Is Tela_Busca_Basicos(Of Filiais, Filiais)).FirstOrDefault

        ' Both a selection and a plain close restore the screen's original size.
        AddHandler Tela_Busca.Selecionou_Entidade, AddressOf Voltar_Tamanho_Tela
        AddHandler Tela_Busca.Fechou_Janela, AddressOf Voltar_Tamanho_Tela

    End Sub

    Private Sub Aumentar_Tamanho_Tela()
        Dim Const_Animacao As Decimal = 100
        Dim Janela_Principal As Window = Janela_Responsavel
        Dim Elemento As FrameworkElement = Me

        Height_Original = Elemento.ActualHeight
        Width_Original = Elemento.ActualWidth
        ' The host window's width is saved only when the window is a JaltaRioJanela_Host, matching
        ' the check on restore.
        If TypeOf Janela_Principal Is JaltaRioJanela_Host Then
            Width_Janela_Original = Janela_Principal.Width
        End If

        ' Height goes from the saved value to 500, using 100 as the animation constant; the
        ' callback then fixes the final height and widens the host window to 600.
        Animar_Altura(Elemento, Height_Original, Altura_Detalhe, Nothing, Const_Animacao, 0,
                      Sub()
                          ' Once the height animation finishes, the final height is set directly.
                          ' The host window is widened only when it is a JaltaRioJanela_Host.
                          Elemento.Height = Altura_Detalhe
                          If TypeOf Janela_Principal Is JaltaRioJanela_Host Then
                              Janela_Principal.Width = Largura_Detalhe
                          End If
                      End Sub, False)
        ' Width animates to 600 with no completion callback, so Width is not assigned directly
        ' here.
        Animar_Largura(Elemento, Width_Original, Largura_Detalhe, Nothing, Const_Animacao, 0, Nothing, False)


    End Sub

    Private Sub Voltar_Tamanho_Tela()
        Dim Const_Animacao As Decimal = 100
        Dim Elemento As FrameworkElement = Me

        ' Reverses the enlargement, and each callback sets the saved height or width explicitly at
        ' the end.
        Animar_Altura(Elemento, Altura_Detalhe, Height_Original, Nothing, Const_Animacao, 0,
                      Sub()
                          Elemento.Height = Height_Original
                      End Sub, True)
        Animar_Largura(Elemento, Largura_Detalhe, Width_Original, Nothing, Const_Animacao, 0,
                       Sub()
                           Elemento.Width = Width_Original
                       End Sub, True)

        Dim Janela_Principal As Window = Janela_Responsavel
        If TypeOf Janela_Principal Is JaltaRioJanela_Host Then
            ' The host window's width is restored at once rather than after the animations, using
            ' the width saved when enlarging.
            Janela_Principal.Width = Width_Janela_Original
        End If

    End Sub


    Private Sub Busca_Operacao_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Operacao.Clicou_Lupa
        Aumentar_Tamanho_Tela()


        ' Same flow as the branch lookup, but for operations, with Combo_Selecao passed where the
        ' branch lookup passes Busca_Operacao.
        _Controlador.Detalhe_Operacao.Selecionar(Tela_Raiz,
                                                 Tela_Em_Si,
                                                 "Operações - Busca",
                                                 Combo_Selecao,
                                                 Nothing,
                                                 Busca_Operacao.Text,
                                                 Nothing,
                                                 Nothing,
                                                 Nothing,
                                                 "",
                                                 Nothing,
                                                 Nothing,
                                                 Nothing,
                                                 Busca_Operacao,
                                                 False,
                                                 False,
                                                 Ambiente.Estilo_Borda_Fundo_Modulos.Padrao,
                                                 Nothing,
                                                 0,
                                                 True,
                                                 True,
                                                 True,
                                                 "")

        Dim Tela_Busca As Tela_Busca_Basicos(Of Operacoes, Operacoes) = (From Item In Tela_Raiz.Children Where TypeOf Item Is Tela_Busca_Basicos(Of Operacoes, Operacoes)).FirstOrDefault

        AddHandler Tela_Busca.Selecionou_Entidade, AddressOf Voltar_Tamanho_Tela
        AddHandler Tela_Busca.Fechou_Janela, AddressOf Voltar_Tamanho_Tela
    End Sub

#End Region


    Private Sub Tela_Exportar_Saidas_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Default folder under C:\Shop9\ named after the current time in the current culture;
        ' slashes and colons become underscores so the name is a valid folder, for example
        ' "dd/MM/yyyy HH:mm:ss" becomes "dd_MM_yyyy HH_mm_ss".
        _Controlador.Caminho_Exportacao = "C:\Shop9\" + DateTime.Now.ToString.Replace("/", "_").Replace(":", "_") + "\"

        ' Moves keyboard focus forward to the next focusable element once the screen is loaded.
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

    Private Async Sub B_Gravar_Click(sender As Object, e As RoutedEventArgs) Handles B_Gravar.Click

        AUTIL_Cursor_Wait(Me)

        ' The success message appears only when Efetivar_Movimento returns True; this handler
        ' shows nothing on failure.
        If Await _Controlador.Efetivar_Movimento Then

            S9_Global.Classe_Mensagem.Show("Operação efetuada com sucesso take him to the lambo!!!", "Exportar Saidas", S9_Global.Classe_Mensagem.Enum_Classe_Mensagem.Lambo)

        End If

        ' Reset_Saidas is cleared after every attempt, whether it succeeded or not.
        _Controlador.Reset_Saidas = False

        AUTIL_Cursor_Default(Me)

    End Sub

    Private Sub B_Caminho_Click(sender As Object, e As RoutedEventArgs) Handles B_Caminho.Click

        Dim Caminho As System.Windows.Forms.FolderBrowserDialog

        Caminho = New System.Windows.Forms.FolderBrowserDialog
        ' Presets the dialog with the current export path; whatever SelectedPath holds after the
        ' dialog closes becomes the new export path.
        Caminho.SelectedPath = _Controlador.Caminho_Exportacao
        Caminho.ShowDialog()

        _Controlador.Caminho_Exportacao = Caminho.SelectedPath

    End Sub

End Class
