Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Movimento.NFe
Imports S9_Classe_Dados

''' <summary>
''' The manifestation events of the NF-e addressed to the branch (table NFe_Destinadas_Notas_Eventos): the event of
''' the kind chosen (Evento_Manifestacao_Destinatario) with its XML sent and returned.
''' </summary>
Public Class Classe_NFe_Destinadas_Notas_Eventos
    Inherits S9Classe_Dados(Of NFe_Destinadas_Notas_Eventos)

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    Public Property Evento_Manifestacao_Destinatario As Tipo_Evento = Tipo_Evento.Manifestacao_Ciencia_da_Operacao

End Class
