Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The cost assistant of a product (price calculation tab of the product register, Prod_Serv_Assis_Custo): Calcular
''' makes the cost of the purchase side and the sale price of the sale side, which can be copied from another product
''' (Copiar_Custo_De) or to the products chosen by classification (Copiar_Custo_Para_Filtrados).
''' </summary>
Public Class Classe_Prod_Serv_Assistente_Custo
    Inherits Classe_Base_Filtro_Prod_Serv(Of Prod_Serv_Assis_Custo)

    Public Sub New(Ordem_Prod_Serv As Integer)
        MyBase.New(Ordem_Prod_Serv)
        Carregar()
    End Sub

    ''' <summary>The price assistant by the SEBRAE method (Inicializa_Classe_Sebrae starts it from the cost).</summary>
    Public Property Classe_Calculo_Sebrae As Classe_Calculo_Sebrae

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Ordem = Ordem_Prod_Serv
        Return Contexto_Pesquisa.Set(Of Prod_Serv_Assis_Custo)().Where(Function(C) C.Ordem_Prod_Serv = Ordem)
    End Function

    ''' <summary>Reads the product's assistant, or starts a new one calculating over the cost.</summary>
    Public Sub Carregar()
        Dim Ordem = Ordem_Prod_Serv
        If Ordem <> 0 AndAlso Acha1(Function(C) C.Ordem_Prod_Serv = Ordem) Then Exit Sub
        Nova_Linha()
        Linha.Ordem_Prod_Serv = Ordem
        Linha.Tipo_Calculo = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Prod_Serv_Assis_Custo_Tipo_Calculo.CALCULAR_SOBRE_PRECO_CUSTO))
    End Sub

    ''' <summary>Writes the assistant of the product (a product just written gets it under its order).</summary>
    Public Sub Gravar(Ordem As Integer)
        Ordem_Prod_Serv = Ordem
        Linha.Ordem_Prod_Serv = Ordem
        Gravar_Linha()
    End Sub

    ''' <summary>The product of the tab, whose profit rate (Perc_Lucro, the tab's profit box) a calculation over the cost applies.</summary>
    Public Property Produto As Prod_Serv

    Public Sub Calcular()
        If Produto IsNot Nothing AndAlso Not Sobre_Preco_Venda(Linha) Then Linha.Lucro_Percentual = Produto.Perc_Lucro
        Calcular_Linha(Linha)
        Envia_Propriedade_Alterada("Linha")
    End Sub

    ''' <summary>
    ''' The cost: the list price less the supplier's discount, plus IPI, freight, ICMS ST (calculated from the MVA, the ST
    ''' rate and its reduction when a rate is given), financial and other costs, less the ICMS credit. The sale price:
    ''' given (calculating over the sale price) or the cost over the markup divisor of the sale percentages and the
    ''' profit (the profit over the cost: the cost plus the profit over the divisor of the taxes); then each sale value
    ''' and the profit left.
    ''' </summary>
    Public Shared Sub Calcular_Linha(L As Prod_Serv_Assis_Custo)
        Dim Base = L.Compra_Preco_Lista * (1D - L.Compra_Desconto_Percentual / 100D)
        Dim IPI = Base * L.Compra_IPI_Percentual / 100D
        Dim Frete = Base * L.Compra_Frete_Percentual / 100D
        Dim Credito_ICMS = Base * L.Compra_ICMS_Normal_Percentual / 100D
        If L.Compra_Aliquota_ICMS_ST > 0D Then
            Dim Base_ST = (Base + IPI + Frete) * (1D + L.Compra_Margem_MVA_ST / 100D) * (1D - L.Compra_Reducao_Aliquota_ST / 100D)
            L.Compra_ICMS_Subst_Valor = Math.Round(Math.Max(0D, Base_ST * L.Compra_Aliquota_ICMS_ST / 100D - Credito_ICMS), 2)
        End If
        Dim Custo = Base + IPI + Frete + L.Compra_ICMS_Subst_Valor - Credito_ICMS +
                    Base * (L.Compra_Custo_Financeiro_Percentual + L.Compra_Outros_Percentual) / 100D
        L.Compra_Preco_Total = Math.Round(Custo, 2)

        Dim Impostos = L.Venda_ICMS_Percentual + L.Venda_Simples_Percentual + L.Venda_IPI_Percentual + L.Venda_Frete_Percentual + L.Venda_Outras_Despesas_Percentual
        Dim Sobre_Venda = Sobre_Preco_Venda(L)
        If Not Sobre_Venda Then
            Dim Divisor = 1D - (Impostos + If(L.Lucro_Sobre_Custo, 0D, L.Lucro_Percentual)) / 100D
            If Divisor <= 0D Then Throw New Exception("A soma dos percentuais de venda e do lucro deve ser menor que 100%.")
            L.Venda_Preco_Calculado = Math.Round(L.Compra_Preco_Total * If(L.Lucro_Sobre_Custo, 1D + L.Lucro_Percentual / 100D, 1D) / Divisor, 2)
        End If
        Dim Preco = L.Venda_Preco_Calculado
        L.Venda_ICMS_Valor = Math.Round(Preco * L.Venda_ICMS_Percentual / 100D, 2)
        L.Venda_Simples_Valor = Math.Round(Preco * L.Venda_Simples_Percentual / 100D, 2)
        L.Venda_IPI_Valor = Math.Round(Preco * L.Venda_IPI_Percentual / 100D, 2)
        L.Venda_Frete_Valor = Math.Round(Preco * L.Venda_Frete_Percentual / 100D, 2)
        L.Venda_Outras_Despesas_Valor = Math.Round(Preco * L.Venda_Outras_Despesas_Percentual / 100D, 2)
        L.Venda_Lucro_Valor = Preco - L.Compra_Preco_Total - L.Venda_ICMS_Valor - L.Venda_Simples_Valor - L.Venda_IPI_Valor - L.Venda_Frete_Valor - L.Venda_Outras_Despesas_Valor
        If Sobre_Venda Then
            Dim Referencia = If(L.Lucro_Sobre_Custo, L.Compra_Preco_Total, Preco)
            L.Lucro_Percentual = If(Referencia = 0D, 0D, Math.Round(L.Venda_Lucro_Valor / Referencia * 100D, 2))
        End If
    End Sub

    ''' <summary>Whether the assistant calculates over the sale price (the price given, the profit found) rather than over the cost.</summary>
    Private Shared Function Sobre_Preco_Venda(L As Prod_Serv_Assis_Custo) As Boolean
        Return L.Tipo_Calculo = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Prod_Serv_Assis_Custo_Tipo_Calculo.CALCULAR_SOBRE_PRECO_VENDA))
    End Function

    ''' <summary>The ICMS ST is typed by hand: its MVA, rate and reduction no longer calculate it.</summary>
    Public Sub Limpar_Calculo_ICMS()
        Linha.Compra_Margem_MVA_ST = 0
        Linha.Compra_Aliquota_ICMS_ST = 0
        Linha.Compra_Reducao_Aliquota_ST = 0
    End Sub

    ''' <summary>Refuses a sale price below the cost.</summary>
    Public Sub Validar_Valores()
        If Linha.Venda_Preco_Calculado < Linha.Compra_Preco_Total Then
            Throw New Exception("O preço de venda (" & Linha.Venda_Preco_Calculado.ToString("N2") & ") está abaixo do preço de custo (" & Linha.Compra_Preco_Total.ToString("N2") & ").")
        End If
    End Sub

    ''' <summary>Starts the SEBRAE price assistant from the cost, with the sale percentages as its variable expenses.</summary>
    Public Sub Inicializa_Classe_Sebrae()
        Classe_Calculo_Sebrae = New Classe_Calculo_Sebrae With {
            .Custo = Linha.Compra_Preco_Total,
            .Percentual_Despesas_Variaveis = Linha.Venda_ICMS_Percentual + Linha.Venda_Simples_Percentual + Linha.Venda_IPI_Percentual + Linha.Venda_Frete_Percentual + Linha.Venda_Outras_Despesas_Percentual,
            .Percentual_Lucro = If(Linha.Lucro_Sobre_Custo, 0D, Linha.Lucro_Percentual)}
        Envia_Propriedade_Alterada("Classe_Calculo_Sebrae")
    End Sub

    ''' <summary>Copies the values of the assistant (all but its keys) from De to Para.</summary>
    Public Shared Sub Copiar_Valores(De As Prod_Serv_Assis_Custo, Para As Prod_Serv_Assis_Custo)
        For Each Propriedade In GetType(Prod_Serv_Assis_Custo).GetProperties()
            If Propriedade.Name = "Ordem" OrElse Propriedade.Name = "Ordem_Prod_Serv" OrElse Not Propriedade.CanWrite Then Continue For
            Propriedade.SetValue(Para, Propriedade.GetValue(De))
        Next
    End Sub

    ''' <summary>Takes the assistant of another product into this one's; False when that product has none.</summary>
    Public Function Copiar_Custo_De(Ordem_Origem As Integer) As Boolean
        Dim Origem As Prod_Serv_Assis_Custo
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Origem = Contexto.Set(Of Prod_Serv_Assis_Custo)().AsNoTracking().FirstOrDefault(Function(C) C.Ordem_Prod_Serv = Ordem_Origem)
        End Using
        If Origem Is Nothing Then Return False
        Copiar_Valores(Origem, Linha)
        Calcular()
        Return True
    End Function

    ''' <summary>Writes this product's assistant into each product of Ordens_Filtradas; returns how many were written.</summary>
    Public Function Copiar_Custo_Para_Filtrados() As Integer
        Dim Destinos = Ordens_Filtradas.ToList()
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Existentes = Contexto.Set(Of Prod_Serv_Assis_Custo)().Where(Function(C) Destinos.Contains(C.Ordem_Prod_Serv)).ToList()
            For Each Destino In Destinos
                Dim Linha_Destino = Existentes.FirstOrDefault(Function(C) C.Ordem_Prod_Serv = Destino)
                If Linha_Destino Is Nothing Then
                    Linha_Destino = New Prod_Serv_Assis_Custo With {.Ordem_Prod_Serv = Destino}
                    Contexto.Set(Of Prod_Serv_Assis_Custo)().Add(Linha_Destino)
                End If
                Copiar_Valores(Linha, Linha_Destino)
            Next
            Contexto.SaveChanges()
        End Using
        Return Destinos.Count
    End Function

End Class
