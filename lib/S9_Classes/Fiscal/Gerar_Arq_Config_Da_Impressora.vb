Imports S9_Ambiente.Enumerador

''' <summary>
''' Writes the configuration file (.FR9) of the fiscal printer of this computer, of the maker chosen, with the data the
''' printer gives (read back by Classe_Fiscal_Importa_Config_Impressora on the computer being set up).
''' </summary>
Public Class Gerar_Arq_Config_Da_Impressora

    Private ReadOnly _Marca As Fiscal_Marcas_Impressoras

    Public Sub New(Marca As Fiscal_Marcas_Impressoras)
        _Marca = Marca
    End Sub

    ''' <summary>Reads the printer and writes the file in the user's documents; returns its path.</summary>
    Public Function Gerar_Arquivo() As String
        Dim Dados = Impressora_Fiscal.Instancia.Dados_Configuracao()
        If String.IsNullOrEmpty(Dados.Marca) Then Dados.Marca = _Marca.ToString()
        Dim Caminho As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), Dados.Numero_Serie & ".FR9")
        IO.File.WriteAllLines(Caminho, Dados.Linhas())
        Return Caminho
    End Function

End Class
