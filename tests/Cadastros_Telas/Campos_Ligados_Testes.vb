Imports System.Text.RegularExpressions
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classes
Imports Xunit

''' <summary>
''' The fields the register panels bind to their row (Linha.X in the XAML) are columns of its table: the customer's
''' credit, company, extra and sellers tabs, the employee's personal tab and the branch's NFC-e tab (its token).
''' </summary>
Public Class Campos_Ligados_Testes

    ''' <summary>The text of the screen file Arquivo (src/).</summary>
    Friend Shared Function Fonte(Arquivo As String) As String
        Return IO.File.ReadAllText(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(Campos_Ligados_Testes).Assembly.Location), "..", "..", "..", "..", "src", Arquivo))
    End Function

    <Fact>
    Public Sub Campos_Dos_Paineis_Sao_Colunas_Da_Tabela()
        Dim Script = Sem_Servidor.Esquema
        Dim Paineis As New Dictionary(Of String, String) From {
            {"UC_Cli_For_Credito", "Cli_For"}, {"UC_Cli_For_Cadastro_Empresarial", "Cli_For"}, {"UC_Cli_For_Adicionais", "Cli_For"},
            {"UC_Cli_For_Vendedores", "Cli_For"}, {"UC_Funcionarios_Pessoais", "Funcionarios"}, {"UC_Parametros_Filial_NFCe", "Filiais"}}

        For Each Painel In Paineis
            Dim Colunas = Regex.Match(Script, "create table \[dbo\]\.\[" & Painel.Value & "\] \((.*?)\);", RegexOptions.Singleline).Groups(1).Value
            Dim Campos = Regex.Matches(Fonte(Painel.Key & ".xaml"), "\{Binding (?:Path=)?Linha\.(\w+)").Cast(Of Match)().Select(Function(M) M.Groups(1).Value).ToList()
            Assert.True(Campos.Count >= 2, Painel.Key)
            Assert.All(Campos, Sub(Campo) Assert.Contains("[" & Campo & "]", Colunas))
        Next
    End Sub

    ''' <summary>
    ''' The boxes, lists and grids whose value the screen's controller reads are bound, and every binding of the screen on its
    ''' own DataContext (outside templates, columns and styles) names members of the controller the code-behind gives it
    ''' (by ElementName on the root, through the root's path to it): the vale settlement, a holiday, the installments and
    ''' payment cheques panels, the to-do, the NFS-e batch, the settings panels, the e-mail layouts, the referenced documents,
    ''' the initial stock, the stock count, the price table's payment plan, the export details, the quick product search, the
    ''' agenda's contacts, the serial count, the documents summary, an employee's history, the NF-e query's key, the exit
    ''' settings' default note model and presence, the employees to group or copy appointments to, and others.
    ''' </summary>
    <Fact>
    Public Sub Controles_Ligados_A_Membros_Do_Controlador()
        Ligados("UC_Baixa_Vale_v2", GetType(Classe_Financeiro_Vale_Funcionario), "", "Descricao_Baixa")
        Ligados("UC_Parametros_Filial_Feriados_Novo", GetType(Classe_Filial), "", "Data_Feriado", "TextBox_Descricao")
        Ligados("UC_Rec_Parcelamento", GetType(Classe_Formas_Recebimento_Pagamento_v2), "Tela_Pai.Controlador.",
                "Combobox_Tipo", "Conta_Prevista", "Conta_Busca", "Data_Inicial", "Quantidade_Parcelas", "Intervalo", "Tipo_Intervalo")
        Ligados("UC_Pag_Cheques_v2", GetType(Classe_Formas_Recebimento_Pagamento_Parcela_Cheque_v2), "",
                "Valor", "Numero_Cheque", "Conta_Busca", "Data_Inicial", "Quantidade_Parcelas", "Intervalo", "Tipo_Intervalo")
        Ligados("Tela_A_Fazer", GetType(Classe_A_Fazer), "", "Descricao")
        Ligados("Tela_NFSe_Enviar_Varias", GetType(Classe_Movimento_NFSe), "", "TextBox_Cliente_Codigo", "Date_Data_Inicial", "Date_Data_Final", "DataGrid_NFe")
        Ligados("UC_Movimento_Encomenda_Configuracoes", GetType(Classe_Movimento_Encomendas), "",
                "Check_Verificar_Estoque", "Check_Observacao_Gerente", "Check_Verifica_Encomendas_Iguais")
        Ligados("UC_Financeiro_Manutencao_Receber_Configuracao_Cheque_Cartao", GetType(Classe_Financeiro_Contas_Configuracoes_v2), "",
                "Cheques_Quantidade_Maxima_Cheques", "Cheques_Quantidade_Maxima_Dias", "Cheques_Tipo_Intervalo", "Cheques_Prazo_Padrao",
                "Parcelamento_Permite_Alterar_Intervalo_Padrao")
        Ligados("UC_Saidas_Configuracoes_ProdServ_Descontos", GetType(Classe_Configuracoes_Tela_Saida), "", "Considerar_Limite_Desconto")
        Ligados("Tela_Configuracao_Layout_Email", GetType(Classe_Configuracoes_Email_Layout), "", "Texto_Cabecalho1", "Texto_Cabecalho2", "Texto_Rodape")
        Ligados("UC_Configuracao_Layout_Novo", GetType(Classe_Configuracoes_Email_Layout), "", "Nome", "Exibir_Edicao_Layout", "Configuracao_Padrao")
        Ligados("Tela_Agenda", GetType(Classe_Agenda), "", "UF")
        Ligados("Tela_Rel_Encomendas", GetType(Classe_Encomendas_Relatorio), "", "cboLayout")
        Ligados("UC_Movimento_Documentos_Fiscais_Referenciadas", GetType(Classe_Movimento), "", "Combo_Tipo_Documento", "Combo_Modelo", "Num_ECF", "Fornecedor_Codigo")
        Ligados("UC_ProdServ_Estoque_Inicial", GetType(Classe_ProdServ), "", "Estoque", "Lote", "Serie", "Data_Fabricacao", "Data_Validade")
        Ligados("UC_Contagem_Teclado", GetType(Classe_Contagem_Estoque), "", "Qtde", "Lote", "Serie", "Data_Validade", "Data_Fabricacao")
        Ligados("UC_Configura_Preco_Plano_Pagamento", GetType(Classe_Tabelas_Preco), "", "Parcela", "Tipo_Intervalo", "Qtde", "Perc_Total")
        Ligados("UC_Adicionar_Detalhe_Exportacao", GetType(Movimento_Item), "", "Text_Drawback", "Text_Numero_RE", "Text_Chave_da_NFe", "Text_Quantidade")
        Ligados("UC_Funcionarios_Cadastrais", GetType(Classe_Funcionarios), "", "Estado")
        Ligados("Tela_Agenda_Busca_Contatos", GetType(Classe_Agenda), "", "Lista_Contatos")
        Ligados("Tela_ProdServ_Busca", GetType(Classe_ProdServ), "", "Lista_Busca")
        Ligados("UC_Contangem_Produtos_Series", GetType(Object), "", "Grid_Series")
        Ligados("UC_Documento_Manutencao_Resumo", GetType(Classe_Documentos_Manutencao), "", "DataGrid_Documentos")
        Ligados("UC_Funcionarios_Historico", GetType(Classe_Funcionarios), "", "Lista_Historico")
        Ligados("Tela_Consult_NFe", GetType(Classe_Movimento_NFe), "", "Text_Chave_Acesso")
        Ligados("UC_Saidas_Configuracoes_Padroes_Entrar_Tela", GetType(Classe_Configuracoes_Tela_Saida), "", "Combo_Modelo_Nota", "ComboBox_Valor_Presencial")
        Ligados("Tela_Compromissos_Agrupamento", GetType(Classe_Compromissos_Agrupamento), "", "ListBox_Sem_Agrupamento")
        Ligados("UC_Compromissos_Edicao", GetType(Classe_Compromissos), "", "ListBox_Lista_Funcionarios_Copia")
        Ligados("Tela_SAT_Log", GetType(Classe_SAT_Extrair_Logs), "", "Lista_Log_SAT")
        Ligados("UC_Movimento_Troca_Modelo_Nota", GetType(Object), "", "Combo_Modelo_Nota")
        Ligados("UC_Movimento_Troca_Presencial", GetType(Object), "", "ComboBox_Valor_Presencial_Troca")
        Ligados("Tela_Movimento_Ordem_Servico_Buscas", GetType(Classe_Saida_Tela_Ordem_Servico_Lancamento), "", "DataGrid_Resultados")
        Ligados("Tela_Varias_Grades", GetType(Classe_Importacao_Xml_Grades), "", "Buscar_Cor", "Buscar_Cor_Nome", "Lista_Combinacao")
    End Sub

    ''' <summary>
    ''' The receipt cheques panel's interval unit list shows each unit by the member its DisplayMemberPath names and gives
    ''' the unit chosen by its SelectedValuePath: choosing Meses makes the cheques monthly.
    ''' </summary>
    <Fact>
    Public Sub Cheques_Recebidos_Escolhem_Meses_Como_Unidade_Do_Intervalo()
        Dim Combo = XElement.Parse(Fonte("UC_Rec_Cheques_v2.xaml")).Descendants().Single(Function(E) CStr(E.Attribute(X + "Name")) = "ComboBox_Tipo_Intervalo")
        Dim Cheques As New Classe_Formas_Recebimento_Pagamento_Parcela_Cheque_v2(Pagar_Receber.Receber)
        Dim Valor = Function(Item As Object, Caminho As String) Item.GetType().GetProperty(Caminho)?.GetValue(Item)
        Dim Meses = Cheques.Tipos_De_Intervalo.Cast(Of Object)().Single(Function(I) CStr(Valor(I, CStr(Combo.Attribute("DisplayMemberPath")))) = "Meses")
        Cheques.Tipo_Intervalo = CType(Valor(Meses, CStr(Combo.Attribute("SelectedValuePath"))), Unidade_Medida_Intervalo)
        Assert.Equal(Unidade_Medida_Intervalo.Meses, Cheques.Tipo_Intervalo)
    End Sub

    ''' <summary>The split of an XML item over sizes lists the sizes of the colour chosen by their names, each standing for its grade.</summary>
    <Fact>
    Public Sub Tamanhos_Da_Cor_Sao_Listados_Pelo_Nome()
        Dim Lista = XElement.Parse(Fonte("Tela_Varias_Grades.xaml")).Descendants().Single(Function(E) CStr(E.Attribute(X + "Name")) = "Lista_Combinacao")
        Dim Tamanho As New Classe_Importacao_Xml_Grades.Item_Combinacao With {
            .Tamanho = New Classe_Importacao_Xml_Grades.Item_Nome With {.Nome = "M"}, .Grade = New S9_Classe_Dados.View_Prod_Serv_Grade With {.Ordem = 7}}
        Dim Valor = Function(Caminho As String) Caminho.Split("."c).Aggregate(CObj(Tamanho), Function(Item, Parte) Item.GetType().GetProperty(Parte)?.GetValue(Item))
        Assert.Equal({"M", "7"}, {CStr(Valor(CStr(Lista.Attribute("DisplayMemberPath")))), CStr(Valor(CStr(Lista.Attribute("SelectedValuePath"))))})
    End Sub

    Private Shared ReadOnly X As XNamespace = "http://schemas.microsoft.com/winfx/2006/xaml"

    ''' <summary>Checks the screen Arquivo whose DataContext is a Tipo (Raiz: the root's path to it for bindings by ElementName).</summary>
    Private Shared Sub Ligados(Arquivo As String, Tipo As Type, Raiz As String, ParamArray Controles As String())
        Dim Tela = XElement.Parse(Fonte(Arquivo & ".xaml"))
        Dim Nome As Func(Of XElement, String) = Function(E) If(CStr(E.Attribute(X + "Name")), CStr(E.Attribute("Name")))
        For Each Controle In Controles
            Assert.True(Tela.Descendants().Single(Function(E) Nome(E) = Controle).Attributes().Any(Function(A) A.Value.StartsWith("{Binding ")), Arquivo & ": " & Controle)
        Next
        For Each Valor In Elementos(Tela).SelectMany(Function(E) E.Attributes()).Select(Function(A) A.Value).Where(Function(V) V.StartsWith("{Binding "))
            Dim Caminho = Regex.Match(Valor, "^\{Binding (?:Path=)?([\w.]+)[,}]").Groups(1).Value
            Dim Elemento = Regex.Match(Valor, "ElementName=(\w+)").Groups(1).Value
            If Valor.Contains("Source") OrElse (Elemento <> "" AndAlso (Elemento <> Nome(Tela) OrElse Raiz = "" OrElse Not Caminho.StartsWith(Raiz))) Then Continue For
            Dim Atual = Tipo
            For Each Parte In Caminho.Substring(If(Elemento = "", 0, Raiz.Length)).Split("."c).Where(Function(P) P <> "")
                If Atual Is GetType(Object) Then Exit For
                Atual = Tipo_Do_Membro(Atual, Parte)
                Assert.True(Atual IsNot Nothing, Arquivo & ": não há " & Parte & " em " & Valor)
            Next
        Next
    End Sub

    ''' <summary>
    ''' The type of the property Nome of Tipo or of a type it inherits (Nothing: none), each read on its own declaration (a generic
    ''' one's definition, its parameters then given): a generic type made of the libraries' types is not read whole here.
    ''' </summary>
    Private Shared Function Tipo_Do_Membro(Tipo As Type, Nome As String) As Type
        Dim Declarado = If(Tipo.IsConstructedGenericType, Tipo.GetGenericTypeDefinition(), Tipo)
        Dim Membro = Declarado.GetProperty(Nome, Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Static Or Reflection.BindingFlags.DeclaredOnly)
        If Membro Is Nothing Then Return If(Tipo.BaseType Is Nothing, Nothing, Tipo_Do_Membro(Tipo.BaseType, Nome))
        If Membro.PropertyType.IsGenericParameter Then Return Tipo.GetGenericArguments()(Membro.PropertyType.GenericParameterPosition)
        Return If(Membro.PropertyType.ContainsGenericParameters, GetType(Object), Membro.PropertyType)
    End Function

    ''' <summary>The element and those under it on its DataContext: not in templates, columns, styles or resources, nor under an element given its own.</summary>
    Private Shared Iterator Function Elementos(Elemento As XElement) As IEnumerable(Of XElement)
        Yield Elemento
        If Elemento.Parent IsNot Nothing AndAlso Elemento.Attribute("DataContext") IsNot Nothing Then Return
        For Each Filho In Elemento.Elements().Where(Function(F) Not Regex.IsMatch(F.Name.LocalName, "(Template|Columns?|Style|Resources|Triggers)$"))
            For Each Neto In Elementos(Filho)
                Yield Neto
            Next
        Next
    End Function

End Class
