Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Movimento.NFe
Imports S9_Classe_Dados

''' <summary>
''' The manifestation events of the NF-e addressed to the branch (table NFe_Destinadas_Notas_Eventos): the event of
''' the kind chosen (Evento_Manifestacao_Destinatario, one of Eventos_Manifestacao) with its XML sent and returned, and
''' the justification an operation not carried out requires.
''' </summary>
Public Class Classe_NFe_Destinadas_Notas_Eventos
    Inherits S9Classe_Dados(Of NFe_Destinadas_Notas_Eventos)

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    Public Property Evento_Manifestacao_Destinatario As Tipo_Evento = Tipo_Evento.Manifestacao_Ciencia_da_Operacao

    Public Property Justificativa As String = ""

    ''' <summary>The recipient's manifestations, each with its description in the event (descEvento).</summary>
    Public Shared ReadOnly Property Eventos_Manifestacao As New Dictionary(Of Tipo_Evento, String) From {
        {Tipo_Evento.Confirmacao_da_Operacao, "Confirmacao da Operacao"}, {Tipo_Evento.Manifestacao_Ciencia_da_Operacao, "Ciencia da Operacao"},
        {Tipo_Evento.Desconhecimento_da_Operacao, "Desconhecimento da Operacao"}, {Tipo_Evento.Operacao_nao_Realizada, "Operacao nao Realizada"}}

    ''' <summary>The situation a note's manifestation takes once the event of each kind is registered.</summary>
    Public Shared ReadOnly Property Situacoes_Manifestacao As New Dictionary(Of Tipo_Evento, Situacao_Manifestacao_Consulta) From {
        {Tipo_Evento.Confirmacao_da_Operacao, Situacao_Manifestacao_Consulta.Confirmação_da_Operação},
        {Tipo_Evento.Manifestacao_Ciencia_da_Operacao, Situacao_Manifestacao_Consulta.Nao_Conhecida_ou_Nao_Realizada},
        {Tipo_Evento.Desconhecimento_da_Operacao, Situacao_Manifestacao_Consulta.Desconhecimento},
        {Tipo_Evento.Operacao_nao_Realizada, Situacao_Manifestacao_Consulta.Operação_não_Realizada}}

End Class
