Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The ABC classification of the products. The last classification is kept in the screen's settings of the branch
''' (Configuracoes): Inicializar reads them, Consultar_Ultimo takes the last one kept (Nothing when none was).
''' </summary>
Public Class Classe_Classificacao_ABC
    Inherits JaltaRio_Classe_Dados.BindableBase

    Public Const Tela_Configuracoes As String = "CLASSIFICACAO_PRODUTOS_ABC"
    Public Const Funcao_Ultima As String = "ULTIMA_CLASSIFICACAO"

    Private _Controlador_Configuracao As Classe_Configuracoes
    Private _Ultima_Classificacao As Configuracoes

    Public Property Ultima_Classificacao As Configuracoes
        Get
            Return _Ultima_Classificacao
        End Get
        Set(value As Configuracoes)
            SetProperty(_Ultima_Classificacao, value)
        End Set
    End Property

    Public Async Function Inicializar() As Task
        Dim Filial = If(Ambiente.Filial_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Filial_Atual.Instancia.Ordem))
        _Controlador_Configuracao = Await Task.Run(Function() New Classe_Configuracoes(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID,
                                                                                       Filial, Tela_Configuracoes, Funcao_Ultima, False, False))
    End Function

    Public Function Consultar_Ultimo() As Task
        Ultima_Classificacao = _Controlador_Configuracao.Configuracao(Funcao_Ultima)
        Return Task.CompletedTask
    End Function

End Class
