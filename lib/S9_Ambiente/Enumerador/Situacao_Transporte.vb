Namespace Enumerador

    ''' <summary>
    ''' The situation of a delivery trip of the own fleet (View_Transporte_Proprio.Situacao): waiting to
    ''' leave, partly dispatched or dispatched.
    ''' </summary>
    Public Enum Situacao_Transporte
        <Enumerador("A")> Aguardando_Despacho
        <Enumerador("P")> Parcialmente_Despachado
        <Enumerador("D")> Despachado
    End Enum

End Namespace
