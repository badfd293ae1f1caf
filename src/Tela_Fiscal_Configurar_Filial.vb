Imports JaltaRioControls
Imports S9_Classes

''' <summary>
''' The branch's fiscal settings, one step at a time: the choice of registration only or the full set-up
''' (UC_Fiscal_Configurar_Filial); for the full set-up, the printer's configuration file read
''' (UC_Fiscal_Ler_Arq_Config_Impressora); then the settings written, with the printer's data or for registration only
''' (UC_Fiscal_Gravar_Config_Filial). Voltar goes back a step; Cancelar, and the settings written, close it.
''' </summary>
Public Class Tela_Fiscal_Configurar_Filial
    Inherits JaltaRioTela_Acoplavel

    Private WithEvents _Escolha As New UC_Fiscal_Configurar_Filial
    Private WithEvents _Leitura As UC_Fiscal_Ler_Arq_Config_Impressora
    Private WithEvents _Gravacao As UC_Fiscal_Gravar_Config_Filial

    Public Sub New()
        Content = _Escolha
    End Sub

    Private Sub _Escolha_Proxima_Tela(Somente_Cadastro As Boolean) Handles _Escolha.Proxima_Tela
        If Somente_Cadastro Then
            _Leitura = Nothing
            _Gravacao = New UC_Fiscal_Gravar_Config_Filial
            Content = _Gravacao
        Else
            _Leitura = New UC_Fiscal_Ler_Arq_Config_Impressora
            Content = _Leitura
        End If
    End Sub

    Private Sub _Leitura_Configuracao_Obtida(Dados_ECF As Dados_Resposta_ECF, Impressora As IImpressorasFiscais) Handles _Leitura.Configuracao_Obtida
        _Gravacao = New UC_Fiscal_Gravar_Config_Filial(Impressora, Dados_ECF)
        Content = _Gravacao
    End Sub

    Private Sub Voltar() Handles _Leitura.Voltar, _Gravacao.Voltar
        Content = If(Content Is _Gravacao AndAlso _Leitura IsNot Nothing, CObj(_Leitura), _Escolha)
    End Sub

    Private Sub Terminar() Handles _Escolha.Cancelou, _Leitura.Cancelou, _Gravacao.Cancelou, _Gravacao.Gravou_Configuracao
        Fechar()
    End Sub

End Class
