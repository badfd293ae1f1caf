Imports JaltaRio_Funcoes

''' <summary>The side of the third-party stock the follow-up report shows.</summary>
Public Enum Tipo_Relatorio_Acompanhamento_Estoque
    ''' <summary>Our goods in the hands of others (consigned, lent, on trial, sent for repair).</summary>
    <Enumerador(1, "Em Poder de Terceiros")> Em_Poder_De_Terceiros = 1
    ''' <summary>The goods of others in our hands (received in consignment, on loan, by technical cession).</summary>
    <Enumerador(2, "De Terceiros em Nosso Poder")> De_Terceiros = 2
End Enum
