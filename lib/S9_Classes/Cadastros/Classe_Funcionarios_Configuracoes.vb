Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The settings of the employee register (screen Tela_Funcionarios_Configuracoes), the same for every branch and
''' user. Gravar writes them; Cancela_Alteracoes undoes those not written.
''' </summary>
Public Class Classe_Funcionarios_Configuracoes
    Inherits Classe_Configuracoes_Filtros

    Public Const Nome_Tela As String = "CONFIGURACOES_FUNCIONARIOS"

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID, 0, 0, Nome_Tela, "", True)
    End Sub

    Public Sub Gravar()
        Gravar_Lista_Sync()
    End Sub

End Class
