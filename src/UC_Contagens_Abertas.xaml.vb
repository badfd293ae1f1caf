' A user control for the open-counts notice that takes its data from a controller owned by the
' screen two levels above it. Configurar stores the parent and then binds the control to
' Controlador, which fetches that controller on first read. Configurar must run before Controlador
' is read, because the getter goes through Tela_Pai. F1 opens the help page for Tela_Enum, and
' Grava_Log writes detail-level log entries tagged with this screen and the current branch.
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports System.Windows
Imports System.Windows.Input

Public Class UC_Contagens_Abertas

    Public Property Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs = S9_Ambiente.Enumerador.Tela_Origem_Logs.Contas_Contagens_Abertas

    Public ReadOnly Property Tela_Pai As UC_Telas_Movimento

    Dim WithEvents _Controlador As S9_Classes.Classe_Aviso_Contagens_Abertas

    Private _Espera_Circular As New Espera_Circular
    Dim _Quantidade_Registros_Originais As Long = 0
    Private _Inicializado As Boolean = False

#Region "Auxiliares"

    Public ReadOnly Property Controlador As S9_Classes.Classe_Aviso_Contagens_Abertas
        Get
            ' The controller is cached on first read. Tela_Pai must already be set, otherwise the
            ' chain Tela_Pai.Tela_Pai throws.
            If _Controlador Is Nothing Then
                _Controlador = Tela_Pai.Tela_Pai.Controlador.Controlador_Aviso_Contagens_Abertas
            End If
            Return _Controlador
        End Get
    End Property

#End Region

    Public Sub Configurar(Tela_Pai As UC_Telas_Movimento)
        ' Writes the backing field directly because Tela_Pai is a ReadOnly auto-property.
        Me._Tela_Pai = Tela_Pai

        ' This must follow the assignment above, since reading Controlador dereferences Tela_Pai.
        DataContext = Controlador

    End Sub

    Private Sub UC_Contagens_Abertas_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        ' Marks the key as handled by default. The Else branch clears it so that every key other
        ' than F1 keeps routing.
        e.Handled = True

        Select Case e.Key

            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)

            Case Else
                e.Handled = False

        End Select


    End Sub

    Private Sub Tela_Grade_Avisos(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' In an instance method, a Static local persists per instance, so only the first Loaded
        ' event gets past this check.
        Static Protegido As Boolean = False

        If Protegido Then
            Exit Sub
        Else
            Protegido = True
        End If

    End Sub

    Public Async Sub Atualizar_Grid(Configuracoes_Funcionarios As S9_Classes.Classe_Funcionarios_Configuracoes_Avisos)
    End Sub

    Public Sub Grava_Log(Descricao As String, Tipo As S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log, Optional Buscados As String = "")
        ' Every entry goes to the Contas_Receber_Pagar module at Detalhe level with the current
        ' branch's Ordem. Buscados defaults to an empty text.
        S9_Utilitarios_Dados.Funcoes_Util_Dados.Gravar_Log(S9_Utilitarios_Dados.Funcoes_Util_Dados.Modulo_Log.Contas_Receber_Pagar, Tela_Enum, Tipo, S9_Utilitarios_Dados.Funcoes_Util_Dados.Nivel_Log.Detalhe, Descricao, 0, 0, Buscados, S9_Ambiente.Ambiente.Filial_Atual.Instancia.Ordem, 0, False)
    End Sub

End Class
