Partial Public Module Ambiente

    ''' <summary>
    ''' The fixed lists of the consumption bills (energy, communication, telecommunication, gas and water bills), with
    ''' the codes of the fiscal bookkeeping layout (SPED EFD) for these documents: the kind of consumption is the
    ''' document's model, the class of consumption and the document's situation their tables' codes.
    ''' </summary>
    Private ReadOnly Listas_Grupos_Dados As New Dictionary(Of String, List(Of Item_Grupo_Dados))(StringComparer.OrdinalIgnoreCase) From {
        {"Tipos_Consumo", New List(Of Item_Grupo_Dados) From {
            New Item_Grupo_Dados("06", "06 - Energia Elétrica"),
            New Item_Grupo_Dados("21", "21 - Serviço de Comunicação"),
            New Item_Grupo_Dados("22", "22 - Serviço de Telecomunicação"),
            New Item_Grupo_Dados("28", "28 - Gás Canalizado"),
            New Item_Grupo_Dados("29", "29 - Água Canalizada")}},
        {"Classe_Documento_Contas_Consumo_Itens", New List(Of Item_Grupo_Dados) From {
            New Item_Grupo_Dados("01", "01 - Comercial"),
            New Item_Grupo_Dados("02", "02 - Consumo Próprio"),
            New Item_Grupo_Dados("03", "03 - Iluminação Pública"),
            New Item_Grupo_Dados("04", "04 - Industrial"),
            New Item_Grupo_Dados("05", "05 - Poder Público"),
            New Item_Grupo_Dados("06", "06 - Residencial"),
            New Item_Grupo_Dados("07", "07 - Rural"),
            New Item_Grupo_Dados("08", "08 - Serviço Público")}},
        {"Situacao_Documento", New List(Of Item_Grupo_Dados) From {
            New Item_Grupo_Dados("00", "00 - Documento regular"),
            New Item_Grupo_Dados("01", "01 - Escrituração extemporânea de documento regular"),
            New Item_Grupo_Dados("02", "02 - Documento cancelado"),
            New Item_Grupo_Dados("03", "03 - Escrituração extemporânea de documento cancelado"),
            New Item_Grupo_Dados("06", "06 - Documento fiscal complementar"),
            New Item_Grupo_Dados("07", "07 - Escrituração extemporânea de documento complementar"),
            New Item_Grupo_Dados("08", "08 - Documento fiscal emitido com base em regime especial ou norma específica")}}}

    ''' <summary>The entries of the fixed list named Nome (a combo's Grupo_Dados); Nothing when there is no such list.</summary>
    Public Function Grupo_Dados(Nome As String) As List(Of Item_Grupo_Dados)
        Dim Lista As List(Of Item_Grupo_Dados) = Nothing
        If Nome IsNot Nothing AndAlso Listas_Grupos_Dados.TryGetValue(Nome, Lista) Then Return Lista
        Return Nothing
    End Function

End Module
