Partial Public Module Ambiente

    ''' <summary>
    ''' The database the program works on. The start fills it from its settings; the data layer
    ''' connects only through these values.
    ''' </summary>
    Public Class Banco_Dados

        ''' <summary>Main SQL Server connection string.</summary>
        Public Shared Property Conexao_Shop9 As String = ""

        ''' <summary>Connection string of the previous-generation database, for the screens that still read it.</summary>
        Public Shared Property Conexao_Shop8 As String = ""

        ''' <summary>Local database used when the main one cannot be reached (front-of-store mode).</summary>
        Public Shared Property Conexao_Shop9_Offline As String = ""

        ''' <summary>Postcode (CEP) database.</summary>
        Public Shared Property Conexao_Shop9_CEP As String = ""

        ''' <summary>Connection string of the other edition's PostgreSQL database (Npgsql form), where sent e-mails are marked printed.</summary>
        Public Shared Property Conexao_PostgreSQL As String = ""

        ''' <summary>Path of the file the data context reads the model identification from.</summary>
        Public Shared Property Caminho_ArqID As String = ""

        ''' <summary>True while the program works on the offline database: online-only functions are blocked.</summary>
        Public Shared Property Base_OffLine As Boolean

    End Class

End Module
