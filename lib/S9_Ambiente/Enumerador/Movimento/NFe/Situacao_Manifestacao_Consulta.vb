Namespace Enumerador.Movimento.NFe

    ''' <summary>
    ''' The situation of the recipient's manifestation of a received NF-e, by the code the note keeps: a note received
    ''' has none yet (0); a registered manifestation gives it its kind's (Nao_Conhecida_ou_Nao_Realizada is the
    ''' awareness of the operation, after which the note may be downloaded).
    ''' </summary>
    Public Enum Situacao_Manifestacao_Consulta
        <Enumerador(0, "Sem Manifestação")> Sem_Manifestacao = 0
        Confirmação_da_Operação = 1
        Operação_não_Realizada = 3
        Nao_Conhecida_ou_Nao_Realizada = 4
        Desconhecimento = 2
    End Enum

End Namespace
