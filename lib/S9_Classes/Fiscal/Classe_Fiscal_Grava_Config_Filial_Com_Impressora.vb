''' <summary>An installation that issues in a fiscal printer: its data come from the printer's configuration file.</summary>
Public Class Classe_Fiscal_Grava_Config_Filial_Com_Impressora
    Inherits Classe_Fiscal_Grava_Config_Filial_Base

    Private ReadOnly _Impressora As IImpressorasFiscais
    Private ReadOnly _Dados_ECF As Dados_Resposta_ECF

    Public Sub New(Impressora As IImpressorasFiscais, Dados_ECF As Dados_Resposta_ECF)
        _Impressora = Impressora
        _Dados_ECF = Dados_ECF
    End Sub

    Protected Overrides Sub Preencher(Linha As S9_Classe_Dados.Parametros_Fiscal)
        Linha.Somente_Cadastro = False
        Linha.Marca = _Dados_ECF.Marca
        Linha.Modelo = _Dados_ECF.Modelo
        Linha.Numero_Serie = _Dados_ECF.Numero_Serie
        Linha.MF_Adicional = _Dados_ECF.MF_Adicional
        If _Impressora IsNot Nothing Then Impressora_Fiscal.Instancia = _Impressora
    End Sub

End Class
