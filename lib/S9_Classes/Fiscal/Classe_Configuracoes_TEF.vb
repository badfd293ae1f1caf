Imports S9_Ambiente
Imports S9_Utilitarios_Dados

''' <summary>
''' The card payment (TEF) settings of the installation: the folder where the TEF manager exchanges its request and
''' answer files (kept in the general settings, CAMINHO_GERENCIADOR_TEF). The screen's field follows the folder chosen.
''' </summary>
Public Class Classe_Configuracoes_TEF
    Inherits JaltaRio_Classe_Dados.BindableBase

    Private ReadOnly _Configuracoes As New Classe_Configuracoes_Gerais

    Public Property CAMINHO_GERENCIADOR_PADRAO As String
        Get
            Return If(_Configuracoes.CAMINHO_GERENCIADOR_TEF, "")
        End Get
        Set(value As String)
            _Configuracoes.CAMINHO_GERENCIADOR_TEF = value
            Envia_Propriedade_Alterada()
        End Set
    End Property

    ''' <summary>Writes the settings; the folder is in use at once.</summary>
    Public Sub Salvar_Configuracoe()
        _Configuracoes.Salvar_Configuracoes(True)
        Ambiente.Fiscal.TEF.Instancia.Caminho_Gerenciador = CAMINHO_GERENCIADOR_PADRAO
    End Sub

End Class
