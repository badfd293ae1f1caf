' Drives a WPF dockable screen for opening and closing the working day of a branch, with the
' controller acting both as the data source and as the DataContext. The constructor shows a
' circular wait indicator, runs the first search, and then binds the controller. Each action
' button checks the Corporate Plus flag and the user's permission. When detailed logging applies,
' it captures the old values, calls the controller, resets the line, searches again and then
' writes the log. Selecting a grid row loads that record and switches the radios to closing. In
' out-of-menu mode, a close is turned into the Fechou_Tela_Fora_Menu event.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports JaltaRioControls
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Dialogo
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Funcoes.Seguranca
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados
Imports S9_Utilitarios_Dados.Funcoes_Util_Dados

Public Class Tela_Abrir_Fechar_Dias : Inherits JaltaRioControls.JaltaRioTela_Acoplavel


#Region "Objetos"

    ''' <summary>
    ''' Passed to the help opener on F1 and to the detailed log written by the open action.
    ''' </summary>
    Public Property Tela_Enum As Enumerador.Tela_Origem_Logs = Enumerador.Tela_Origem_Logs.Abrir_Fechar_Dias

    ''' <summary>
    ''' Raised in place of a normal close when Abrir_Fora_Menu is set, so whoever hosts the screen
    ''' decides how to remove it.
    ''' </summary>
    Public Event Fechou_Tela_Fora_Menu()

    Dim _Espera_Circular_Pesquisa As Espera_Circular

    ''' <summary>
    ''' WithEvents is what lets the Pesquisa_Concluida handler below attach to this field.
    ''' </summary>
    Private WithEvents _Controlador As Classe_Abrir_Fechar_Dias

    ''' <summary>
    ''' Created lazily on first access, so the search in the constructor and the later DataContext
    ''' assignment share the same instance.
    ''' </summary>
    Public ReadOnly Property Controlador As Classe_Abrir_Fechar_Dias
        Get

            If Me._Controlador Is Nothing Then Me._Controlador = New Classe_Abrir_Fechar_Dias()

            Return Me._Controlador
        End Get
    End Property

    Private _Abrir_Fora_Menu As Boolean
    Public Property Abrir_Fora_Menu() As Boolean
        Get
            Return _Abrir_Fora_Menu
        End Get
        Set(ByVal value As Boolean)
            _Abrir_Fora_Menu = value
        End Set
    End Property

#End Region

#Region "Construtores"


    ''' <summary>
    ''' The wait indicator is shown before Pesquisar runs, and the DataContext is set only after the
    ''' first search has been issued.
    ''' </summary>
    Public Sub New()

        ' ESTA CHAMADA É NECESSÁRIA PARA DESIGNER.
        InitializeComponent()

        ' ADICIONE QUALQUER INICIALIZAÇÃO APÓS A CHAMADA InitializeComponent().
        _Espera_Circular_Pesquisa = New Espera_Circular()
        Exibir_Tela(_Espera_Circular_Pesquisa, Tela_Raiz, Tela_Em_Si, True)

        Me.Controlador.Pesquisar

        Me.DataContext = Me.Controlador

    End Sub

    ''' <summary>
    ''' Sets the flag that Antes_Fechar checks, hides the dock, maximize and minimize buttons, and
    ''' shows the screen at a fixed 600 by 450 size.
    ''' </summary>
    Public Sub Exibir_Tela_Fora_Menu(Container As Grid, Container_Desabilitar As Grid)

        Me.Abrir_Fora_Menu = True

        Me.Botoes_Controle_Tela.Mostra_Acoplar_Desacoplar = False
        Me.Botoes_Controle_Tela.Mostra_Maximizar_Restaurar = False
        Me.Botoes_Controle_Tela.Mostra_Minimizar = False

        Me.Width = 600
        Me.Height = 450

        Exibir_Tela(Me, Container, Container_Desabilitar, True)
    End Sub

#End Region

#Region "KeyDown"

    ''' <summary>
    ''' The key is marked handled up front and released only in Case Else, so F1, F2 and Escape do
    ''' not reach parent elements.
    ''' </summary>
    Private Sub Tela_Abrir_Fechar_Dias_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles Me.KeyDown

        e.Handled = True

        Select Case e.Key
            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Me.Tela_Enum)

            Case Key.F2
                ' F2 runs the action that matches the selected radio, but only when its button is
                ' enabled; the KeyEventArgs is passed on because it derives from RoutedEventArgs.
                If Me.Radio_Abrir_Dia.IsChecked Then
                    If Me.B_Abrir_Dia.IsEnabled Then Me.B_Abrir_Dia_Click(sender, e)
                Else
                    If Me.B_Fechar_Dia.IsEnabled Then Me.B_Fechar_Dia_Click(sender, e)
                End If

            Case Key.Escape
                Me.Botoes_Controle_Tela.Fechar()

            Case Else
                e.Handled = False
        End Select
    End Sub
#End Region

    Private Sub Tela_Abrir_Fechar_Dias_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method lives per instance, so the first focus happens only
        ' on the first Loaded even if docking raises Loaded again.
        Static Ja_Carregou As Boolean = False

        If Ja_Carregou Then Return
        Ja_Carregou = True

        Me.Filial_Busca.Focus()
    End Sub

#Region "Eventos controlados"

    Private Sub _Controlador_Pesquisa_Concluida(ByVal sender As Object, ByVal e As Pesquisa_ConcluidaEventArgs) Handles _Controlador.Pesquisa_Concluida
        ' Marks the search-completed notification as handled; no other work is done here.
        e.Handled = True

    End Sub

    Private Sub B_Abrir_Dia_Click(sender As Object, e As RoutedEventArgs) Handles B_Abrir_Dia.Click
        ' Moving focus to the button takes it away from the input fields before the controller is
        ' used.
        Me.B_Abrir_Dia.Focus()

        Dim Mensagem_Erro As String = ""
        Dim Controle_Erro As System.Windows.Controls.Control = Me.B_Abrir_Dia

        If Not Ambiente.Seguranca.Habilita_Corporate_Plus Then
            Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate_Plus,,, True,,,, Me.B_Abrir_Dia)
            Return
        End If

        ' When the user lacks the button permission, the click ends here with no further action.
        If Not Funcao_Existe(Ambiente.Usuario_Atual.Instancia.Ordem, "Abrir_Fechar_Dias", Classe_Segurancas.Tipo_Funcao.Botao, Me.B_Abrir_Dia) Then Return

        Dim _Abrir_Log As Boolean

        Try

            ' And evaluates both sides. A line whose Ordem is 0, for example a fresh Nova_Linha,
            ' is never logged, even with detailed logging on.
            _Abrir_Log = Ambiente.Filial_Atual.Instancia.Gravar_Log_Mais_Detalhado And Me.Controlador.Linha.Ordem > 0

            Dim Log_Detalhado As New Log_Detalhado
            ' Old values are taken before Gravar_Linha, so the log compares the state before the
            ' save with the state after it.
            If _Abrir_Log Then Log_Detalhado.Registrar_Valores_Antigos(Me.Controlador.Linha)

            Me.Controlador.Gravar_Linha()

            Me.Filial_Busca.Focus()
            ' After saving, the form is cleared and the grid is refreshed by searching again.
            Me.Controlador.Nova_Linha()
            Me.Controlador.Pesquisar()

            If _Abrir_Log Then

                Dim _Detalhes As New List(Of S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log)
                ' Only the Dia_Aberto field is compared and reported in the detailed log.
                _Detalhes.Add(New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Dia_Aberto", .Nome_Campo_Apresentar = "Dia Aberto"})
                Log_Detalhado.Gravar_Log_Detalhado(S9_Utilitarios_Dados.Funcoes_Util_Dados.Modulo_Log.Abrir_Fechar_Dia, Tela_Enum, _Detalhes, " Registro " & Me.Controlador.Detalhe_Filial.Valor_Detalhe)

            End If

        Catch CI As Campo_Incorreto
            ' An incorrect branch sends focus to Filial_Busca; any other field name leaves the
            ' button as the target.
            Mensagem_Erro = CI.Message
            If CI.Nome_Campo = "Filial" Then Controle_Erro = Me.Filial_Busca

            Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Abrir Dia", Mensagem_Erro,,, True,,,, Controle_Erro)

        Catch CO As Campo_Obrigatorio_Branco
            Mensagem_Erro = CO.Message
            ' A blank Filial or Data also places the message on the matching control; other names
            ' only show the dialog.
            Select Case CO.Nome_Campo
                Case "Filial"
                    Controle_Erro = Me.Filial_Busca
                    Me.Filial_Busca.Mensagem_Erro = CO.Message
                Case "Data"
                    Controle_Erro = Me.Data_Abrir_Fechar
                    Me.Data_Abrir_Fechar.Mensagem_Erro = CO.Message
            End Select

            Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Abrir Dia", Mensagem_Erro,,, True,,,, Controle_Erro)

        Catch ex As Exception
            Mensagem_Erro = ex.Message
            Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Abrir Dia", Mensagem_Erro,,, True,,,, Controle_Erro)

        End Try
    End Sub

    Private Sub B_Fechar_Dia_Click(sender As Object, e As RoutedEventArgs) Handles B_Fechar_Dia.Click
        ' Same flow as opening, except that the branch and date are read up front and handed to
        ' Fechar_Dia.
        Me.B_Fechar_Dia.Focus()

        Dim Mensagem_Erro As String = ""
        Dim Controle_Erro As System.Windows.Controls.Control = Me.B_Fechar_Dia

        If Not Ambiente.Seguranca.Habilita_Corporate_Plus Then
            Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", Ambiente.Sistema.Mensagem_Padrao_Para_Corporate_Plus,,, True,,,, Me.B_Abrir_Dia)
            Return
        End If

        If Not Funcao_Existe(Ambiente.Usuario_Atual.Instancia.Ordem, "Abrir_Fechar_Dias", Classe_Segurancas.Tipo_Funcao.Botao, Me.B_Fechar_Dia) Then Return

        Dim _Filial As Integer
        Dim _Dia As Date?

        Dim _Abrir_Log As Boolean

        Try
            ' If the conversion fails, the generic handler at the end catches it and shows the
            ' message anchored to the close button.
            _Filial = CInt(Me.Controlador.Detalhe_Filial.Valor_Salvar)
            ' Kept nullable and passed to Fechar_Dia as it is, without a check here.
            _Dia = Me.Controlador.Linha.Dia_Aberto

            _Abrir_Log = Ambiente.Filial_Atual.Instancia.Gravar_Log_Mais_Detalhado And Me.Controlador.Linha.Ordem > 0

            Dim Log_Detalhado As New Log_Detalhado
            If _Abrir_Log Then Log_Detalhado.Registrar_Valores_Antigos(Me.Controlador.Linha)

            Me.Controlador.Fechar_Dia(_Filial, _Dia)

            Me.Filial_Busca.Focus()
            Me.Controlador.Nova_Linha()
            Me.Controlador.Pesquisar()

            If _Abrir_Log Then

                Dim _Detalhes As New List(Of S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log)
                _Detalhes.Add(New S9_Utilitarios_Dados.Funcoes_Util_Dados.Log_Detalhado.Classe_Detalhe_Valores_Comparar_Log With {.Nome_Campo_Comparar = "Dia_Aberto", .Nome_Campo_Apresentar = "Dia Aberto"})
                Log_Detalhado.Gravar_Log_Detalhado(S9_Utilitarios_Dados.Funcoes_Util_Dados.Modulo_Log.Abrir_Fechar_Dia, Enumerador.Tela_Origem_Logs.Abrir_Fechar_Dia, _Detalhes, " Registro " & Me.Controlador.Detalhe_Filial.Valor_Detalhe)

            End If

        Catch CO As Campo_Obrigatorio_Branco
            Mensagem_Erro = CO.Message
            Select Case CO.Nome_Campo
                Case "Filial"
                    Controle_Erro = Me.Filial_Busca
                    Me.Filial_Busca.Mensagem_Erro = CO.Message
                Case "Data"
                    Controle_Erro = Me.Data_Abrir_Fechar
                    Me.Data_Abrir_Fechar.Mensagem_Erro = CO.Message
            End Select

            Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Fechar Dia", Mensagem_Erro,,, True,,,, Controle_Erro)

        Catch CI As Campo_Incorreto
            Mensagem_Erro = CI.Message

            ' Both Filial and Filial/Data send focus to Filial_Busca; unlike the blank-field case,
            ' no Mensagem_Erro is set on the control.
            Select Case CI.Nome_Campo

                Case "Filial"
                    Controle_Erro = Me.Filial_Busca

                Case "Filial/Data"
                    Controle_Erro = Me.Filial_Busca

            End Select

            Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Fechar Dia", Mensagem_Erro,,, True,,,, Controle_Erro)

        Catch ex As Exception
            Mensagem_Erro = ex.Message
            Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Fechar Dia", Mensagem_Erro,,, True,,,, Controle_Erro)


        End Try
    End Sub
#End Region

    Private Sub Filial_Busca_Clicou_Lupa(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Filial_Busca.Clicou_Lupa
        ' Opens the branch search through Detalhe_Filial, passing the text currently typed in
        ' Filial_Busca along with the screen containers.
        Me.Controlador.Detalhe_Filial.Selecionar(Me.Tela_Raiz, Me.Tela_Em_Si, "Filiais - Busca", Me.Data_Abrir_Fechar,, Filial_Busca.Text,,,, "Nome",,, New Thickness(40, 40, 40, 40), Me.Filial_Busca)
    End Sub

    Private Sub Botoes_Controle_Tela_Antes_Fechar(sender As Object, e As ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar
        ' Cancelling stops the normal close; the event lets the host take over.
        If Me.Abrir_Fora_Menu Then
            e.Cancelar = True
            RaiseEvent Fechou_Tela_Fora_Menu()
        End If
    End Sub

    Private Sub DataGrid_Dias_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles DataGrid_Dias.SelectionChanged
        ' Rows are acted on only when exactly one is selected, so multi-select and clearing the
        ' selection do nothing.
        If Me.DataGrid_Dias.SelectedItems.Count <> 1 Then Return

        ' The cast assumes every grid item is a View_Dias_Abertos.
        Dim _Ordem = CType(Me.DataGrid_Dias.SelectedItem, View_Dias_Abertos).Ordem

        ' Loads the controller record whose Ordem matches the selected row.
        Me.Controlador.Acha1(Function(F) F.Ordem = _Ordem)

        Me.Radio_Abrir_Dia.IsChecked = False
        ' Switching to closing makes F2 run the close action, and the Checked handler moves focus
        ' to Filial_Busca.
        Me.Radio_Fechar_Dia.IsChecked = True

    End Sub

    Private Sub Radio_Abrir_Dia_Checked(sender As Object, e As RoutedEventArgs) Handles Radio_Abrir_Dia.Checked
        Me.Setar_Foco_Filial()
    End Sub

    Private Sub Radio_Fechar_Dia_Checked(sender As Object, e As RoutedEventArgs) Handles Radio_Fechar_Dia.Checked
        Me.Setar_Foco_Filial()
    End Sub

    Public Sub Setar_Foco_Filial()
        ' Returns quietly when the field is not yet assigned, as can happen if a radio's Checked
        ' event fires during InitializeComponent.
        If Me.Filial_Busca Is Nothing Then Return

        Me.Filial_Busca.Focus()

    End Sub
End Class
