''' <summary>The mirror of the fiscal tape memory (MFD) of the fiscal printer for a period, written to a file.</summary>
Public Class Classe_Fiscal_Espelho_MFD
    Inherits JaltaRio_Classe_Dados.BindableBase

    Public Property Data_Inicial As Date?
    Public Property Data_Final As Date?
    Public Property Caminho_Arquivo As String = ""

    ''' <summary>Checks the period and the file and writes the mirror from the fiscal printer.</summary>
    Public Sub Gerar()
        Classe_Fiscal_LMF.Validar_Intervalo(True, Data_Inicial, Data_Final, 0, 0)
        If String.IsNullOrWhiteSpace(Caminho_Arquivo) Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Arquivo", "Informe o arquivo a gerar.")
        Impressora_Fiscal.Instancia.Gerar_Espelho_MFD(Data_Inicial.Value, Data_Final.Value, Caminho_Arquivo)
    End Sub

End Class
