Imports JaltaRio_Funcoes
Imports S9_Ambiente.Enumerador.Movimento

Namespace Global.S9_Ambiente.Enumerador.Listas

    Public Module Movimento

        Private Function Item(Valor As [Enum], Nome As String, Adicional As Object) As Enum_Combo
            Return New Enum_Combo(Valor, Ex_Enumeradores.Ler_Codigo(Valor), Nome, Adicional)
        End Function

        ''' <summary>
        ''' The note models, one item per model code. Adicional is 1 for the models any operation may use and 0
        ''' for those only a sale to the consumer issues (model 2, SAT, NFC-e), which the screens drop when the
        ''' operation is not a sale.
        ''' </summary>
        Public ReadOnly Property Lista_Tipo_Modelo_Nota As Lista_Combo
            Get
                Return New Lista_Combo From {
                    Item(Tipo_Modelo_Nota.Venda_Normal, "Venda Normal", 1),
                    Item(Tipo_Modelo_Nota.Nota_Assuc_Futebol, "Nota Fiscal Modelo 1", 1),
                    Item(Tipo_Modelo_Nota.ICMS, "Nota Fiscal de Venda a Consumidor Modelo 2", 0),
                    Item(Tipo_Modelo_Nota.Modelo_4, "Nota Fiscal de Produtor Modelo 4", 1),
                    Item(Tipo_Modelo_Nota.NFe, "NF-e Modelo 55", 1),
                    Item(Tipo_Modelo_Nota.SAT, "SAT Modelo 59", 0),
                    Item(Tipo_Modelo_Nota.NFCe, "NFC-e Modelo 65", 0)}
            End Get
        End Property

        ''' <summary>
        ''' The buyer-presence indicators, one item per code. Adicional holds the codes of the note models that
        ''' accept the indicator (delivery at home only on NFC-e, internet and not-applicable only on NF-e).
        ''' </summary>
        Public ReadOnly Property Lista_Tipo_Indicador_Presencial_Nota As Lista_Combo
            Get
                Return New Lista_Combo From {
                    Item(Tipo_Indicador_Presencial_Nota.Nao_se_aplica, "Não se aplica", "55"),
                    Item(Tipo_Indicador_Presencial_Nota.Operacao_Presencial, "Operação presencial", "55,59,65"),
                    Item(Tipo_Indicador_Presencial_Nota.Internet, "Operação não presencial, pela Internet", "55"),
                    Item(Tipo_Indicador_Presencial_Nota.Entrega_Em_Domicilio, "NFC-e em operação com entrega a domicílio", "65")}
            End Get
        End Property

    End Module

End Namespace
