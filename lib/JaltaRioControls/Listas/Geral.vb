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

        ''' <summary>
        ''' The kinds of an individual customer (Cli_For.Fisica_Juridica_Tipo when Fisica_Juridica is "F"):
        ''' a final consumer or a rural producer.
        ''' </summary>
        Public ReadOnly Property Lista_Fisica_Juridica_Tipo_Cliente_Fisica As New Lista_Combo From {
            New Enum_Combo("C", "C", "Consumidor final", Nothing),
            New Enum_Combo("P", "P", "Produtor rural", Nothing)}

        ''' <summary>
        ''' The kinds of a company customer (Cli_For.Fisica_Juridica_Tipo when Fisica_Juridica is "J"), as the
        ''' invoice tells the recipient's ICMS standing: a taxpayer, an exempt taxpayer, not a taxpayer, or a
        ''' public body.
        ''' </summary>
        Public ReadOnly Property Lista_Fisica_Juridica_Tipo_Cliente_Juridica As New Lista_Combo From {
            New Enum_Combo("C", "C", "Contribuinte do ICMS", Nothing),
            New Enum_Combo("I", "I", "Contribuinte isento", Nothing),
            New Enum_Combo("N", "N", "Não contribuinte", Nothing),
            New Enum_Combo("O", "O", "Órgão público", Nothing)}

        ''' <summary>
        ''' The units of measure the import content form (FCI) accepts for an item's sale unit, spelled as the form's
        ''' validator takes them (upper case, exact).
        ''' </summary>
        Public ReadOnly Property Lista_Unidade_Vendas_FCI As Lista_Combo
            Get
                Dim Lista As New Lista_Combo
                For Each Unidade In {"AMPOLA", "BALDE", "BANDEJ", "BARRA", "BISNAG", "BLOCO", "BOBINA", "BOMB", "CAPS", "CART", "CENTO",
                                     "CJ", "CM", "CM2", "CX", "CX2", "CX3", "CX5", "CX10", "CX15", "CX20", "CX25", "CX50", "CX100",
                                     "DISP", "DUZIA", "EMBAL", "FARDO", "FOLHA", "FRASCO", "GALAO", "GF", "GRAMAS", "JOGO", "K", "KG",
                                     "KIT", "LATA", "LITRO", "M", "M2", "M3", "MILHEI", "ML", "MWH", "PACOTE", "PALETE", "PARES", "PC",
                                     "POTE", "RESMA", "ROLO", "SACO", "SACOLA", "TAMBOR", "TANQUE", "TON", "TUBO", "UNID", "VASIL", "VIDRO"}
                    Lista.Add(New Enum_Combo(Unidade, Unidade, Unidade, Nothing))
                Next
                Return Lista
            End Get
        End Property

    End Module

End Namespace
