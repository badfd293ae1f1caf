Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The functions of the fiscal menu (PAF-ECF) that the fiscal printer carries out: the X reading, the identification
''' of the program and the configuration parameters (printed as management reports), and the Sintegra and SPED files
''' of the month, written from the printer's fiscal tape memory into the folder the user chooses.
''' </summary>
Public Class Classe_Fiscal_Menu_Fiscal

    Public Shared Sub Leitura_X()
        Impressora_Fiscal.Instancia.Leitura_X()
    End Sub

    ''' <summary>Prints the identification of the program: the company, the program and its version, and the printer.</summary>
    Public Shared Sub Identificacao_PAF_ECF()
        Dim Filial = Ambiente.Filial_Atual.Instancia
        Dim Parametros = Parametros_Atuais()
        Dim Programa = Ambiente.Sistema.Programa_Iniciado()
        Dim Linhas As New List(Of String) From {
            "IDENTIFICAÇÃO DO PAF-ECF",
            "Empresa: " & If(Filial Is Nothing, "", CStr(Filial.Nome)),
            "CNPJ: " & If(Filial Is Nothing, "", CStr(Filial.CNPJ)),
            "Programa: " & Programa.Name,
            "Versão: " & Programa.Version.ToString()}
        If Parametros IsNot Nothing Then
            Linhas.Add("ECF: " & Parametros.Marca & " " & Parametros.Modelo)
            Linhas.Add("Número de série: " & Parametros.Numero_Serie)
        End If
        Impressora_Fiscal.Instancia.Imprime_Gerencial(Ambiente.Fiscal.Gerencial.Indice_Geral, Linhas)
    End Sub

    ''' <summary>Prints the fiscal parameters of this installation.</summary>
    Public Shared Sub Parametros_Config()
        Dim Parametros = Parametros_Atuais()
        Dim Geral = Ambiente.Fiscal.Geral.Instancia
        Dim Sim_Nao = Function(Valor As Boolean) If(Valor, "SIM", "NÃO")
        Dim Linhas As New List(Of String) From {
            "PARÂMETROS DE CONFIGURAÇÃO",
            "Somente cadastro: " & Sim_Nao(Geral.Somente_Cadastro),
            "Emite NFC-e: " & Sim_Nao(Geral.Emite_NFCe),
            "Estado: " & Geral.Estado}
        If Parametros IsNot Nothing Then
            Linhas.Add("Caixa do ECF: " & Parametros.Caixa_ECF)
            Linhas.Add("Utiliza TEF: " & Sim_Nao(Parametros.Utilizo_TEF))
        End If
        Impressora_Fiscal.Instancia.Imprime_Gerencial(Ambiente.Fiscal.Gerencial.Indice_Geral, Linhas)
    End Sub

    Public Shared Sub Chamar_Sintegra()
        Gerar_Arquivo_Mes("Sintegra")
    End Sub

    Public Shared Sub Chamar_Sped_Fiscal()
        Gerar_Arquivo_Mes("SPED_Fiscal")
    End Sub

    ''' <summary>Writes the file of the current month's fiscal tape memory to the folder chosen by the user.</summary>
    Private Shared Sub Gerar_Arquivo_Mes(Nome As String)
        Dim Pasta As String
        Using Dialogo As New System.Windows.Forms.FolderBrowserDialog With {.Description = "Pasta onde gravar o arquivo " & Nome.Replace("_", " ")}
            If Dialogo.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Exit Sub
            Pasta = Dialogo.SelectedPath
        End Using
        Dim Inicio As New Date(Date.Today.Year, Date.Today.Month, 1)
        Impressora_Fiscal.Instancia.Gerar_Arquivo_Memoria(Enumerador.Fiscal_Tipo_Leitura_MF.MFD, True, Inicio, Date.Today, 0, 0,
                                                          IO.Path.Combine(Pasta, Nome & "_" & Inicio.ToString("yyyyMM") & ".txt"))
    End Sub

    ''' <summary>The fiscal parameters of this installation (Ambiente.Fiscal.Geral.Ordem_Parametros_Fiscal), or Nothing.</summary>
    Friend Shared Function Parametros_Atuais() As Parametros_Fiscal
        Dim Ordem As Integer = Ambiente.Fiscal.Geral.Instancia.Ordem_Parametros_Fiscal
        If Ordem = 0 Then Return Nothing
        Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Return Contexto.Set(Of Parametros_Fiscal)().FirstOrDefault(Function(P) P.Ordem = Ordem)
        End Using
    End Function

End Class
