Imports JaltaRio_Funcoes

' The lists of S9_Ambiente's enums that the screens bind to combos. They hold Lista_Combo items, which
' S9_Ambiente cannot see, so they live here under the enums' namespace.
Namespace Global.S9_Ambiente.Enumerador.Listas

    Public Module Geral

        ''' <summary>Every kind of outgoing operation (the operation types that make a movement an exit).</summary>
        Public ReadOnly Property Lista_Operacoes_Saida As Lista_Combo
            Get
                Return Ex_Enumeradores.Listar(Of Operacao_Saida)(Nothing)
            End Get
        End Property

    End Module

End Namespace
