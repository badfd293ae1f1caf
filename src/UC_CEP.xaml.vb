' A WPF user control that looks up addresses either by CEP or by street, city and state,
' delegating the searches to a Classe_Funcoes_Cep controller that also serves as its DataContext.
' A search shows a waiting overlay, and the controller's Terminou_Pesquisa event hides it, returns
' focus to the button last used, and switches between the result grid and the no-records panel.
' Picking an address raises Concluiu_Pesquisa_Cep and then animates the control away, raising
' Fechou_Tela once the hide finishes. Callers enter through Exibir_Tela_Cep, which can resolve a
' typed CEP directly without ever showing the control.
Option Explicit On

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes
Imports S9_Funcoes

Public Class UC_CEP

#Region " Eventos "

#Region " Concluiu_Pesquisa_Cep "

    ''' <summary>
    ''' Raised from a list choice, and also by Exibir_Tela_Cep when a typed CEP resolves at once; in
    ''' that second case the control is never shown and Fechou_Tela does not follow.
    ''' </summary>
    Public Event Concluiu_Pesquisa_Cep(ByVal Cep As Logradouros_Detalhe)

#End Region

#Region " Fechou_Tela "

    ''' <summary>
    ''' Raised only from the completion callback of the hide animation in Remove_Tela_Cep, so
    ''' listeners can detach the control once it is no longer visible.
    ''' </summary>
    Public Event Fechou_Tela()

#End Region

#End Region

#Region " Atributos "

    ''' <summary>
    ''' Declared WithEvents so Terminou_Pesquisa reaches the handler below; all code except the
    ''' Loaded handler reaches it through the lazily creating Controlador_Cep property.
    ''' </summary>
    Private WithEvents _Controlador_Cep As Classe_Funcoes_Cep
    Private _Espera_Circular As Espera_Circular = New Espera_Circular
    Private _Sem_Registros As Tela_Sem_Registro = New Tela_Sem_Registro
    ''' <summary>
    ''' Field initializers run before InitializeComponent, so B_Selecionar_End is still Nothing
    ''' here; the constructor assigns it again once the XAML elements exist.
    ''' </summary>
    Private _Botao_Foco As Control = B_Selecionar_End

#End Region

#Region " Construtores "

    Public Sub New(Optional ByVal Borda_Fundo_Modulo As Ambiente.Estilo_Borda_Fundo_Modulos = Nothing)

        MyBase.New()

        Me.InitializeComponent()

        _Botao_Foco = Me.B_Selecionar_End

        ' Reading the property creates the controller here, so it already exists when
        ' UC_CEP_Loaded reads the field directly, and the XAML bindings resolve against it.
        Me.DataContext = Me.Controlador_Cep

        ' For an enum, Nothing is its zero value, so the zero-valued member leaves the default
        ' border style in place.
        If Borda_Fundo_Modulo <> Nothing Then
            Dim Shape_Fundo_Modulo As Object

            ' The resource key comes from Ex_Enumeradores.Ler_Nome applied to the enum value; a
            ' key missing from the dictionary yields Nothing and the style is left unchanged.
            Shape_Fundo_Modulo = Dicionario_Recursos("/S9_Recursos;component/Bordas_Shapes.xaml", Ex_Enumeradores.Ler_Nome(Borda_Fundo_Modulo))
            If Shape_Fundo_Modulo IsNot Nothing Then Me.Borda_Externa.Style = CType(Shape_Fundo_Modulo, Style)
        End If

    End Sub

#End Region

#Region " Métodos "

#Region " Propriedades "

    Public ReadOnly Property Controlador_Cep As Classe_Funcoes_Cep
        Get

            ' The controller is built once, and its page size of 100 is set only at that creation.
            If _Controlador_Cep Is Nothing Then
                _Controlador_Cep = New Classe_Funcoes_Cep
                _Controlador_Cep.Qtde_Por_Pagina = 100
            End If

            Return Me._Controlador_Cep

        End Get
    End Property

#End Region

#Region " Sub e Functions "

    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        Remove_Tela_Cep()

    End Sub

    ''' <summary>
    ''' One handler serves both search buttons and tells them apart by the Name of e.OriginalSource.
    ''' The dialog at the end is reached only when a search throws, because a successful search
    ''' leaves through Exit Sub.
    ''' </summary>
    Private Sub Botao_Busca_Cep_Endereco(ByVal sender As System.Object, ByVal e As RoutedEventArgs) Handles B_CEP_Ok.Click, B_End_Ok.Click

        Dim Mensagem_Ero As String = ""
        ' Declared As Object so it can later hold the input fields, with Mensagem_Erro resolved
        ' late-bound at runtime.
        Dim controle As Object = CType(e.OriginalSource, Button)

        Try

            If controle.Name = "B_End_Ok" Then ' Origem do click foi o botão Ir

                Pesquisa_Por_Endereco()
                _Botao_Foco = Me.B_End_Ok

            Else

                Pesquisa_Por_Cep()
                _Botao_Foco = Me.B_CEP_Ok

            End If

            Exit Sub

        Catch ex As Validacao.Campo_Obrigatorio_Branco

            ' Maps the blank field to the input that shows the error text and gets focus back
            ' after the dialog. "CEP8" is not a field but the marker Pesquisa_Por_Cep throws for a
            ' CEP shorter than eight characters, with its own fixed message.
            Select Case ex.Nome_Campo

                Case "Logradouro"

                    Mensagem_Ero = ex.Message
                    controle = End_Logradouro

                Case "Cidade"

                    Mensagem_Ero = ex.Message
                    controle = End_Cidade

                Case "Estado"

                    Mensagem_Ero = ex.Message
                    controle = End_Estado

                Case "CEP"

                    Mensagem_Ero = ex.Message
                    controle = CEP_Inicio

                Case "CEP8"

                    Mensagem_Ero = "O campo CEP deve ser preenchido com 8 dígitos."
                    controle = CEP_Inicio

            End Select

            controle.Mensagem_Erro = Mensagem_Ero

        Catch ex As Exception

            ' For any other failure controle is still the clicked button, so focus returns there
            ' and no field is marked.
            Mensagem_Ero = ex.Message

        End Try

        Dialogo.Exibir(Me.Tela_Raiz, _
                       Me.Tela_Em_Si, _
                       "Atenção", _
                       Mensagem_Ero, _
                       Nothing, _
                       Nothing, _
                       False, _
                       "", _
                       Tamanhos_Dialogo_Modal.Media, _
                       Nothing, _
                       CType(controle, Control), _
                       Nothing, _
                       "", _
                       TextAlignment.Center, _
                       False, _
                       True, _
                       False)

    End Sub

    Private Sub Pesquisa_Por_Endereco()

        ' Checked in the order Logradouro, Cidade, Estado, so only the first blank field is
        ' reported.
        If Me.Controlador_Cep.Controlador_Cep_Pesquisa.Logradouro.Trim.Length = 0 Then Throw New Validacao.Campo_Obrigatorio_Branco("Logradouro")
        If Me.Controlador_Cep.Controlador_Cep_Pesquisa.Cidade.Trim.Length = 0 Then Throw New Validacao.Campo_Obrigatorio_Branco("Cidade")
        If Me.Controlador_Cep.Controlador_Cep_Pesquisa.Estado.Trim.Length = 0 Then Throw New Validacao.Campo_Obrigatorio_Branco("Estado")

        ' The overlay stays up until _Controlador_Cep_Terminou_Pesquisa hides it.
        Modulo_Animacoes.Exibir_Tela(_Espera_Circular, Me.Tela_Raiz, Me.Tela_Em_Si, False, 200, 0, True, Nothing, Nothing, True, Nothing)

        Me.Controlador_Cep.Busca_Cep_por_Endereco()

    End Sub

    Private Sub Pesquisa_Por_Cep()

        ' Mask characters are removed and written back to the search model before the length
        ' checks. Example: "20040-0__" becomes "200400", which has length 6 and throws "CEP8".
        If Me.Controlador_Cep.Controlador_Cep_Pesquisa.CEP.Contains("-") Or _
            Me.Controlador_Cep.Controlador_Cep_Pesquisa.CEP.Contains("_") Then Me.Controlador_Cep.Controlador_Cep_Pesquisa.CEP = _
                Me.Controlador_Cep.Controlador_Cep_Pesquisa.CEP.Replace("-", "").Replace("_", "")

        If Me.Controlador_Cep.Controlador_Cep_Pesquisa.CEP.Trim.Length = 0 Then Throw New Validacao.Campo_Obrigatorio_Branco("CEP")
        If Me.Controlador_Cep.Controlador_Cep_Pesquisa.CEP.Trim.Length < 8 Then Throw New Validacao.Campo_Obrigatorio_Branco("CEP8")

        Modulo_Animacoes.Exibir_Tela(_Espera_Circular, Me.Tela_Raiz, Me.Tela_Em_Si, False, 200, 0, True, Nothing, Nothing, True, Nothing)

        Me.Controlador_Cep.Busca_Endereco_por_Cep()

    End Sub

    Private Sub B_Selecionar_End_Click(sender As Object, e As RoutedEventArgs) Handles B_Selecionar_End.Click

        RaiseEvent Concluiu_Pesquisa_Cep(CType(Me.Lista_Enderecos.SelectedItem, Logradouros_Detalhe))

        Remove_Tela_Cep()

    End Sub

    ''' <summary>
    ''' Only Escape and F5 are marked handled; every other key keeps routing. Each shortcut runs
    ''' only while its matching button is enabled, so disabling a button also disables its key.
    ''' </summary>
    Private Sub UC_CEP_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        Dim Delegar_Click As Boolean = True

        e.Handled = True

        Select Case e.Key

            Case Key.Escape

                If B_Voltar.IsEnabled Then Remove_Tela_Cep()

            Case Key.F5

                If Me.B_Limpar_End.IsEnabled Then Call B_Limpar_End_Click()

            Case Else

                Delegar_Click = False

        End Select

        e.Handled = Delegar_Click

    End Sub

    Private Sub UC_CEP_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Dim CEP_S9 As String = Me.CEP_Inicio.Text.Replace("-", "").Replace("_", "")

        ' Focus goes to the CEP field only when there are no results yet and CEP_Inicio holds a
        ' numeric value once its mask characters are stripped; in every other case it goes to the
        ' street field.
        If Me._Controlador_Cep.Lista Is Nothing OrElse Me._Controlador_Cep.Lista.Count = 0 Then

            If CEP_S9 <> "" AndAlso IsNumeric(CEP_S9) Then

                Me.CEP_Inicio.Focus()
                Exit Sub

            End If

        End If

        Me.End_Logradouro.Focus()

    End Sub

    Private Sub Lista_Enderecos_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles _
        Lista_Enderecos.MouseDoubleClick

        ' A double-click on empty space leaves no selection, so no event is raised and the control
        ' stays open.
        If Me.Lista_Enderecos.SelectedIndex < 0 Then Exit Sub

        RaiseEvent Concluiu_Pesquisa_Cep(CType(Me.Lista_Enderecos.SelectedItem, Logradouros_Detalhe))

        Remove_Tela_Cep()

    End Sub

    Private Sub B_Ajuda_Logradouro_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Logradouro.MouseUp

        ' Static keeps one help popup across clicks; a new one is created only when none exists or
        ' the previous one is closing, so repeated clicks do not stack popups.
        Static Tela_Ajuda As Ajuda_Logradouro_CEP

        If Tela_Ajuda Is Nothing OrElse Tela_Ajuda.Situacao = JaltaRioPopup_Situacao.Fechando Then

            Tela_Ajuda = New Ajuda_Logradouro_CEP

            Tela_Ajuda.Mostrar(Me, Me.B_Ajuda_Logradouro, Nothing)

        End If

    End Sub

    Private Sub Lista_Enderecos_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Lista_Enderecos.SelectionChanged

        ' Selecting is allowed only while a row is selected.
        Me.B_Selecionar_End.IsEnabled = (Me.Lista_Enderecos.SelectedIndex > -1)

    End Sub

    ''' <summary>
    ''' Takes no parameters so the F5 shortcut in UC_CEP_KeyDown can call it directly.
    ''' </summary>
    Private Sub B_Limpar_End_Click() Handles B_Limpar_End.Click

        Funcoes.Limpa_Mensagens_Erro(Me)

        Me.Controlador_Cep.Limpa_Enderecos()

        Me.Grid_Resultado_Busca.Ocultar(200, 0, Nothing, True)

    End Sub

    Private Sub _Controlador_Cep_Terminou_Pesquisa() Handles _Controlador_Cep.Terminou_Pesquisa

        ' The focus lambda runs after the overlay's hide animation, returning focus to the button
        ' recorded by the last search.
        Modulo_Animacoes.Ocultar_Tela(Me._Espera_Circular, 200, 0, True, Sub() If Me._Botao_Foco IsNot Nothing Then Me._Botao_Foco.Focus(), False, Nothing)

        ' An empty result hides the grid and shows the no-records panel; any result does the
        ' reverse.
        If Me.Controlador_Cep.Lista.Count = 0 Then

            Me.Grid_Resultado_Busca.Ocultar(200, 0, Nothing, True)
            Modulo_Animacoes.Exibir_Tela(Me._Sem_Registros, Me.Grid_Sem_Registros, Nothing, False, 200, 0, True, Nothing, Nothing, True, Nothing)

        Else

            Me.Grid_Resultado_Busca.Exibir(200, 0, Nothing, True)
            Modulo_Animacoes.Ocultar_Tela(Me._Sem_Registros, 200, 0, True, Nothing, False, Nothing)

        End If

    End Sub

    ''' <summary>
    ''' Remove a tela de CEP!
    ''' </summary>
    Public Sub Remove_Tela_Cep()

        ' The control animates itself out over 300 ms and raises Fechou_Tela only when the
        ' animation completes.
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() RaiseEvent Fechou_Tela(), False, Nothing)

    End Sub

    ''' <summary>
    ''' Exibe a tela de CEP!
    ''' </summary>
    Public Sub Exibir_Tela_Cep(ByRef Container As Grid, ByRef Container_Desabilitar As Grid, ByVal Retorno_Foco_Erro As Control, Optional ByVal Cep_Digitado As String = "")

        ' The Corporate version shows the standard message and never displays the control; that
        ' dialog returns focus to this control's End_Logradouro instead of Retorno_Foco_Erro.
        If Ambiente.Sistema.Instancia.Versao_ACP_Rodando = Ambiente.Versao_Shop.Corporate Then

            Dialogo.Exibir(Container, _
                           Container_Desabilitar, _
                           "Atenção", _
                           Ambiente.Sistema.Mensagem_Padrao_Para_Corporate, _
                           Nothing, _
                           Nothing, _
                           False, _
                           "", _
                           Tamanhos_Dialogo_Modal.Media, _
                           Nothing, _
                           Me.End_Logradouro, _
                           Nothing, _
                           "", _
                           TextAlignment.Center, _
                           False, _
                           True, _
                           False)

        Else

            Try

                ' If this check throws, its message is shown with focus returned to
                ' Retorno_Foco_Erro, and the control is not displayed.
                Me.Controlador_Cep.Verifica_Base_S9_Cep()

            Catch ex As Exception

                Dialogo.Exibir(Container, _
                               Container_Desabilitar, _
                               "Atenção", _
                               ex.Message, _
                               Nothing, _
                               Nothing, _
                               False, _
                               "", _
                               Tamanhos_Dialogo_Modal.Media, _
                               Nothing, _
                               CType(Retorno_Foco_Erro, Control), _
                               Nothing, _
                               "", _
                               TextAlignment.Center, _
                               False, _
                               True, _
                               False)

                Exit Sub

            End Try

            Dim Cep_S9 As String = Cep_Digitado.Trim.Replace("-", "").Replace("_", "")
            Dim logr As Logradouros_Detalhe

            If Cep_S9.Length > 0 AndAlso IsNumeric(Cep_S9) Then

                ' The value is right-padded with zeros and cut to eight characters. Example:
                ' "20040" becomes "20040000", and "2004001099" becomes "20040010".
                Cep_Digitado = Left(Cep_S9 & "00000000", 8)

                Me.Controlador_Cep.Controlador_Cep_Pesquisa.CEP = Cep_Digitado

                logr = Me.Controlador_Cep.Retorna_Endereco_Cep

                ' A match is handed straight to the caller and the method exits without showing
                ' the control; with no match the no-records panel is prepared and the control is
                ' shown below.
                If logr IsNot Nothing Then

                    RaiseEvent Concluiu_Pesquisa_Cep(logr)
                    Exit Sub

                Else

                    Modulo_Animacoes.Exibir_Tela(_Sem_Registros, Me.Grid_Sem_Registros, Nothing, False, 200, 0, True, Nothing, Nothing, True, Nothing)

                End If

            Else

                ' Text that is empty or not numeric is treated as a street name, and the
                ' controller is called directly, without the blank-field checks of
                ' Pesquisa_Por_Endereco and without the waiting overlay.
                Me.Controlador_Cep.Controlador_Cep_Pesquisa.Logradouro = Cep_S9

                Me.Controlador_Cep.Busca_Cep_por_Endereco()

            End If

            ' The control is shown inside Container while Container_Desabilitar is disabled.
            Modulo_Animacoes.Exibir_Tela(Me, Container, Container_Desabilitar, True, 200, 0, True, Nothing, Nothing, True, Nothing)

        End If

    End Sub

    Private Function Dicionario_Recursos(ByVal url As String, ByVal item As String) As Object

        Dim Recursos As ResourceDictionary
        Dim Objeto As Object

        ' The dictionary is loaded from its relative component URI on every call; the
        ' ResourceDictionary indexer gives Nothing for a missing key.
        Recursos = CType(System.Windows.Application.LoadComponent(New Uri(url, UriKind.Relative)), ResourceDictionary)

        Objeto = New System.Object

        Objeto = CType(Recursos(item), Object)

        Return Objeto

    End Function

#End Region

#End Region

End Class
