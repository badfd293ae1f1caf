Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The checks the fiscal sale makes before it opens a coupon in the fiscal printer: the printer attached is the one
''' this computer's fiscal parameters name (its serial number), and its clock shows the computer's date. Each throws
''' ImpressoraFiscalException with the reason; a printer that does not answer throws its own.
''' </summary>
Public Class Classe_Fiscal_Verificacoes

    ''' <summary>The serial number of the fiscal parameters of this computer is set and is the attached printer's.</summary>
    Public Shared Sub Verifica_Serie_Configurada_e_Atual()
        Dim Parametros = Classe_Fiscal_Menu_Fiscal.Parametros_Atuais()
        Verifica_Serie(If(Parametros Is Nothing, Nothing, Parametros.Numero_Serie), Impressora_Fiscal.Instancia.Dados_Configuracao().Numero_Serie)
    End Sub

    ''' <summary>The printer's clock shows the computer's date.</summary>
    Public Shared Sub Verifica_Data_Impressora()
        Dim Data_Impressora As Date = Impressora_Fiscal.Instancia.Data_Hora
        If Data_Impressora.Date <> Date.Today Then
            Throw New ImpressoraFiscalException("A data da impressora fiscal (" & Data_Impressora.ToString("dd/MM/yyyy") & ") é diferente da data do computador (" & Date.Today.ToString("dd/MM/yyyy") & ").")
        End If
    End Sub

    ''' <summary>The configured serial is set and equals the printer's (case and spaces aside).</summary>
    Friend Shared Sub Verifica_Serie(Serie_Configurada As String, Serie_Impressora As String)
        If String.IsNullOrWhiteSpace(Serie_Configurada) Then Throw New ImpressoraFiscalException("Nenhuma impressora fiscal está configurada neste computador (número de série).")
        If Not String.Equals(Serie_Configurada.Trim(), If(Serie_Impressora, "").Trim(), StringComparison.OrdinalIgnoreCase) Then
            Throw New ImpressoraFiscalException("A impressora fiscal conectada (série " & Serie_Impressora & ") não é a configurada neste computador (série " & Serie_Configurada & ").")
        End If
    End Sub

End Class
