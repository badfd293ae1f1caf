Imports S9_Ambiente.Enumerador

''' <summary>The file of the fiscal memory (MF) or of the fiscal tape memory (MFD) of the fiscal printer, by dates or counters.</summary>
Public Class Classe_Fiscal_Arq_MF
    Inherits JaltaRio_Classe_Dados.BindableBase

    Private ReadOnly _Arquivo As Fiscal_Tipo_Leitura_MF

    Public Sub New(Arquivo As Fiscal_Tipo_Leitura_MF)
        _Arquivo = Arquivo
    End Sub

    ''' <summary>How the range is given (by dates, by COO, or none: the whole memory).</summary>
    Public Property Intervalo As Fiscal_Intervalo_Geracao_Arquivos
    Public Property Data_Inicial As Date?
    Public Property Data_Final As Date?
    Public Property COO_Inicial As Integer
    Public Property COO_Final As Integer
    ''' <summary>The file to write.</summary>
    Public Property Caminho_Arquivo As String = ""

    ''' <summary>Checks the range (unless the whole memory is asked) and writes the file from the fiscal printer.</summary>
    Public Sub Gerar()
        Dim Por_Data As Boolean = Intervalo.HasFlag(Fiscal_Intervalo_Geracao_Arquivos.Por_Data)
        If Intervalo <> Fiscal_Intervalo_Geracao_Arquivos.Indefinido Then Classe_Fiscal_LMF.Validar_Intervalo(Por_Data, Data_Inicial, Data_Final, COO_Inicial, COO_Final)
        If String.IsNullOrWhiteSpace(Caminho_Arquivo) Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Arquivo", "Informe o arquivo a gerar.")
        Impressora_Fiscal.Instancia.Gerar_Arquivo_Memoria(_Arquivo, Por_Data, Data_Inicial, Data_Final, COO_Inicial, COO_Final, Caminho_Arquivo)
    End Sub

End Class
