Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' Counts the customers whose credit form waits for analysis (Cli_For.Ficha_Credito_Pendente), for a notice of
''' the main window (its property Verificador_Ficha). The customer register calls Atualiza_Valor after a save, so
''' the count follows the forms it sends to analysis or approves.
''' </summary>
Public Class Classe_Verificador_Analise_Credito_Pendente
    Inherits BindableBase

    Private _Quantidade As Integer
    ''' <summary>How many credit forms wait for analysis (as last read by Atualiza_Valor).</summary>
    Public Property Quantidade As Integer
        Get
            Return _Quantidade
        End Get
        Private Set(value As Integer)
            SetProperty(_Quantidade, value)
            Envia_Propriedade_Alterada("Existe_Pendente")
        End Set
    End Property

    ''' <summary>Whether some credit form waits for analysis.</summary>
    Public ReadOnly Property Existe_Pendente As Boolean
        Get
            Return Quantidade > 0
        End Get
    End Property

    ''' <summary>Reads again how many customers' credit forms wait for analysis.</summary>
    Public Sub Atualiza_Valor()
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Quantidade = Contexto.Set(Of Cli_For)().Count(Function(C) C.Ficha_Credito_Pendente)
        End Using
    End Sub

End Class
