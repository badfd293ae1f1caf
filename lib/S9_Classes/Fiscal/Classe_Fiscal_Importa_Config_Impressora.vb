''' <summary>Reads the configuration file of a fiscal printer (.FR9) chosen by the user into Dados_ECF.</summary>
Public Class Classe_Fiscal_Importa_Config_Impressora
    Inherits JaltaRio_Classe_Dados.BindableBase

    Private _Caminho_Arquivo As String = ""

    Public Property Caminho_Arquivo As String
        Get
            Return _Caminho_Arquivo
        End Get
        Set(value As String)
            SetProperty(_Caminho_Arquivo, If(value, ""))
        End Set
    End Property

    ''' <summary>The printer data of the file read.</summary>
    Public Property Dados_ECF As Dados_Resposta_ECF

    Public Sub Ler_Arquivo()
        Dados_ECF = Dados_Resposta_ECF.Ler(IO.File.ReadAllLines(Caminho_Arquivo))
        Envia_Propriedade_Alterada("Dados_ECF")
    End Sub

End Class
