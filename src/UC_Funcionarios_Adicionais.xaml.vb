' A user control that builds a supplier search screen when its parent window is assigned and opens
' help popups from two buttons. The search object exists only after Tela_Pai is set. Each help
' button keeps a single popup and replaces it only once it has closed.
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Ambiente
Imports S9_Funcoes

Public Class UC_Funcionarios_Adicionais

#Region "Relatorios"
#End Region

#Region "Componentes"

    ''' <summary>
    ''' Created in the Tela_Pai setter, so it stays Nothing until a parent is assigned.
    ''' </summary>
    Private WithEvents _Pesquisa_Fornecedor As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)

#End Region

    Private _Tela_Pai As Tela_Funcionarios

    Public Property Tela_Pai() As Tela_Funcionarios
        Get
            Return _Tela_Pai
        End Get
        Set(value As Tela_Funcionarios)
            _Tela_Pai = value

            ' Every assignment of a parent discards any earlier search and builds a new one that
            ' offers three named layouts.
            _Pesquisa_Fornecedor = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Fornecedores - Busca",
                                                                                                                     {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"})

            ' Photo searching is on only when the initial layout is the full one, so a simple
            ' initial layout leaves it False.
            _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = (_Pesquisa_Fornecedor.Layout_Inicial = "Busca_Completa_CliFor")
        End Set
    End Property

#Region "Ajuda"

    Private Ajuda_Desconto_Maximo As Ajuda_Desconto_Maximo_Funcionarios
    Private Sub B_Ajuda_Desconto_Maximo_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Desconto_Maximo.MouseUp
        ' A click while the popup is open does nothing; a closed or never-created popup is
        ' replaced by a new one anchored to the button.
        If Ajuda_Desconto_Maximo Is Nothing OrElse Ajuda_Desconto_Maximo.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            Ajuda_Desconto_Maximo = New Ajuda_Desconto_Maximo_Funcionarios
            Ajuda_Desconto_Maximo.Mostrar(Me, B_Ajuda_Desconto_Maximo)
        End If
    End Sub

    Private Ajuda_Redimensionar As Ajuda_Redimensionar_Funcionarios
    Private Sub B_Ajuda_Redimensionar_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Redimensionar.MouseUp
        ' Same single-open-popup rule as the discount help.
        If Ajuda_Redimensionar Is Nothing OrElse Ajuda_Redimensionar.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            Ajuda_Redimensionar = New Ajuda_Redimensionar_Funcionarios
            Ajuda_Redimensionar.Mostrar(Me, B_Ajuda_Redimensionar)
        End If
    End Sub

#End Region

End Class
