Imports JaltaRio_Funcoes

Namespace Global.S9_Ambiente.Enumerador.Listas

    Public Module Fiscal

        ''' <summary>The codes of the operations a fiscal pre-sale screen may look up.</summary>
        Public ReadOnly Property Retorna_Operacoes_Pre_Venda_Fiscal As List(Of String)
            Get
                Return New List(Of String) From {CStr(Ex_Enumeradores.Ler_Codigo(Operacao_Saida.Pre_Venda))}
            End Get
        End Property

        ''' <summary>The codes of the operations a fiscal sale screen may look up.</summary>
        Public ReadOnly Property Retorna_Operacoes_Venda_Fiscal As List(Of String)
            Get
                Return New List(Of String) From {CStr(Ex_Enumeradores.Ler_Codigo(Operacao_Saida.Venda))}
            End Get
        End Property

    End Module

End Namespace
