Partial Public Module Ambiente

    ''' <summary>
    ''' The running program: its folder, the edition running, the working date, the standard
    ''' messages, and the per-customer switches read at start.
    ''' </summary>
    Public Class Sistema

        Public Shared Property Instancia As New Sistema

        ''' <summary>Folder the program runs from (file dialogs and local files start here).</summary>
        Public Shared Property StartUpPath As String = AppDomain.CurrentDomain.BaseDirectory

        Public Const Mensagem_Padrao_Para_Corporate As String = "Esta funcionalidade está disponível apenas na versão Corporate."
        Public Const Mensagem_Padrao_Para_Corporate_Plus As String = "Esta funcionalidade está disponível apenas na versão Corporate Plus."
        Public Const Mensagem_Padrao_Para_Corporate_Relatorio As String = "Este relatório está disponível apenas na versão Corporate."
        Public Const Mensagem_Padrao_Nao_Implementado_Piloto As String = "Esta funcionalidade ainda não está disponível nesta versão."

        ''' <summary>What the customer calls the commissioned party (label of that field).</summary>
        Public Shared Property Texto_Editavel_Comissionado As String = "Comissionado"

        Public Shared Property Nome_Empresa As String = ""

        ''' <summary>Installation number shown with the licence data.</summary>
        Public Shared Property NIS As String = ""

        ''' <summary>Rows read per page when the database is reached over the internet.</summary>
        Public Shared Property Qtde_Registros_Ler_Internet As Integer = 50

        ''' <summary>Ordem of the branches the current employee may work on (empty: no restriction).</summary>
        Public Shared Property Lista_Filiais_Liberadas_Funcionario As New List(Of Integer)

        Public Shared Property Habilita_Limitacao_Funcionario_LanreTor As Boolean
        Public Shared Property Habilita_Limitacao_Funcionario_Oticas_Telbelor As Boolean
        Public Shared Property Habilita_Ambientes_Oticas_Diferenciados As Boolean

        ''' <summary>The edition running (compared with the Versao_Shop members).</summary>
        Public Property Versao_ACP_Rodando As Versao_Shop

        ''' <summary>Version text of the program.</summary>
        Public Property Versao As String = ""

        ''' <summary>The name and version of the program started (of this library when no program started it).</summary>
        Public Shared Function Programa_Iniciado() As Reflection.AssemblyName
            Return If(Reflection.Assembly.GetEntryAssembly(), GetType(Sistema).Assembly).GetName()
        End Function

        Public Property Rodando_Via_Internet As Boolean
        Public Property Utilizando_Base_Offline As Boolean
        Public Property Tem_Serie_Fiscal As Boolean
        Public Property Data_Validade_Corporate As Date?

        ''' <summary>The working date the user chose at login (today unless changed).</summary>
        Public Property Data_Selecionada_Usuario As Date = Date.Today

    End Class

End Module
