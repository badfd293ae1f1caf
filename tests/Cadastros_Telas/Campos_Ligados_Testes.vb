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
    ''' the initial stock, a product's new fraction, the stock count, the price table's payment plan, the export details, the quick product search, the
    ''' agenda's contacts, the serial count, the documents summary, an employee's history, the NF-e query's key, the exit
    ''' settings' default note model and presence, the employees to group or copy appointments to, the entry settings'
    ''' defaults, a sale's export information, a complementary note's other values, the grouped and pending collection
    ''' searches, the purchase orders' settings, the sent e-mails, a tax class's related operations, the receipt of several
    ''' accounts, the sales goals, message folders, bank slips, delivery address, my list, fiscal document popups and a
    ''' carrier's authorised document, the account book closing's and the transfer's settings, the sale's operation swap,
    ''' the cash movement's totals and the product boxes the handlers re-read (the item header's, the consignment and movement
    ''' searches', the components launch's), and others.
    ''' </summary>
    <Fact>
    Public Sub Controles_Ligados_A_Membros_Do_Controlador()
        Ligados("UC_Baixa_Vale_v2", GetType(Classe_Financeiro_Vale_Funcionario), "", "Descricao_Baixa")
        Ligados("UC_Parametros_Filial_Feriados_Novo", GetType(Classe_Filial), "", "Data_Feriado", "TextBox_Descricao")
        Ligados("UC_Parametros_Filial_Geral", GetType(Classe_Filial), "", "Razao_Social")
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
        Ligados("UC_Saidas_Configuracoes_ProdServ_Descontos", GetType(Classe_Configuracoes_Tela_Saida), "", "Considerar_Limite_Desconto", "Bloq_Desc_Prod_Promocional")
        Ligados("Tela_Configuracao_Layout_Email", GetType(Classe_Configuracoes_Email_Layout), "", "Texto_Cabecalho1", "Texto_Cabecalho2", "Texto_Rodape")
        Ligados("UC_Configuracao_Layout_Novo", GetType(Classe_Configuracoes_Email_Layout), "", "Nome", "Exibir_Edicao_Layout", "Configuracao_Padrao")
        Ligados("Tela_Agenda", GetType(Classe_Agenda), "", "UF")
        Ligados("Tela_Rel_Encomendas", GetType(Classe_Encomendas_Relatorio), "", "cboLayout")
        Ligados("UC_Movimento_Documentos_Fiscais_Referenciadas", GetType(Classe_Movimento), "", "Combo_Tipo_Documento", "Combo_Modelo", "Num_ECF", "Fornecedor_Codigo")
        Ligados("UC_ProdServ_Estoque_Inicial", GetType(Classe_ProdServ), "", "Estoque", "Lote", "Serie", "Data_Fabricacao", "Data_Validade")
        Ligados("UC_ProdServ_Fracionamento_Novo", GetType(Classe_ProdServ), "", "TextBox_Qtde_Produto", "TextBox_Nome_Produto")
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
        Ligados("Tela_Meta_Vendas", GetType(Classe_Meta_Vendas), "Controlador.", "Descricao")
        Ligados("Tela_Pastas", GetType(Classe_Funcionarios_Pastas_Mensagens), "", "Nome", "ListBox_Pastas")
        Ligados("UC_Escritorio_Mensagem_Configuracao_Pastas", GetType(Classe_Mensagens), "", "Nome_PastaTextBox", "ListBox_Pastas")
        Ligados("UC_Contas_Bancarias_Boleto", GetType(Classe_Contas_Bancarias), "", "Cliente_Gera_Boleto", "Combo_Layout", "Filial_Busca", "Nosso_Numero", "Carteira",
                "Codigo_Beneficiario", "Especie_Doc", "Local_Pgto", "Texto_Demonstrativo", "Texto_Instrucao")
        Ligados("UC_Endereco_Entrega", GetType(Object), "", "Combo_Endereco", "Text_CEP", "Text_Endereco", "Text_Numero", "Text_Comp_Endereco", "Text_Bairro", "Text_Cidade", "Estado")
        Ligados("UC_Minha_Lista_v2", GetType(Classe_Minha_Lista(Of S9_Classe_Dados.Financeiro_Contas, S9_Classe_Dados.IFinanceiro_Contas, Classe_Financeiro_Contas_Manutencao_Cartao_Lote_v2)), "",
                "DataGrid_Minha_Lista", "Total_Quantidade", "Valor_Total")
        For Each Popup In {"CF", "NM2", "Outros", "NFe", "NFCe"}
            Ligados("UC_Movimento_Popup_" & Popup, GetType(S9_Classe_Dados.Movimento_Documentos_Fiscais), "Documento_Fiscal.", "TextBox_Modelo", "TextBox_Serie", "TextBox_Numero")
        Next
        Ligados("UC_Movimento_Popup_CFe_SAT", GetType(S9_Classe_Dados.Movimento_Documentos_Fiscais), "", "TextBox_Modelo", "TextBox_Serie", "TextBox_Numero", "Chave_Acesso", "Protocolo_Autorizacao")
        Ligados("UC_Transportadora_NFe_Novo_Doc", GetType(Classe_Frete_Transportadora), "", "Nome", "Tipo", "CPF", "CNPJ")
        Ligados("UC_Entradas_Configuracoes_Padroes", GetType(Classe_Configuracoes_Tela_Entrada), "", "Exige_Operacao_Padrao", "Operacao_Busca", "Operacao_Permite_Alterar",
                "Combo_Modelo_Nota", "Modelo_Nota_Permite_Alterar", "ComboBox_Valor_Presencial", "Presencial_Permite_Alterar", "Fornecedor_Busca", "Fornecedor_Permite_Alterar",
                "Caixa_Busca", "Caixa_Permite_Alterar", "Tabela_Preco", "Tabela_Permite_Alterar", "Plano3_Entrada_Padrao", "Plano3_Entrada_Frete_Padrao")
        Ligados("UC_Informacoes_Exportacao_Geral", GetType(Classe_Movimento), "", "Local_Despacho", "Local", "Estado")
        Ligados("UC_NFe_Complementar_Detalhes_Outros", GetType(Movimento_Item), "", "Valor_DA", "Valor_Frete")
        Ligados("Tela_Busca_Cobranca_Agrupado", GetType(Classe_Financeiro_Cobranca_Busca_Agrupada_v2), "", "Tipo_Cobranca", "Nota", "Cupom", "Valor_Opcoes", "Valor",
                "Sequencia", "Mostrar_Avulsas", "Lista_Agrupada")
        Ligados("Tela_Busca_Cobranca_Pendencias", GetType(Classe_Cobranca_Manutencao), "", "Protestado_Inicio", "Protestado_Ate", "DataGrid_Resultados")
        Ligados("UC_Encomenda_Pedido_Compra_Configuracoes", GetType(Classe_Movimento_Encomendas_Pedido_Compra), "", "Operacao", "Tabelas_Preco")
        Ligados("Tela_Email_Manutencao", GetType(Classe_Emails_Enviados), "", "DataGrid_Emails")
        Ligados("UC_Classes_Impostos_Busca_Operacoes_Relacionadas", GetType(Classe_Classe_Imposto_Operacao), "Controlador_Operacoes.", "Lista_Operacoes")
        Ligados("Tela_Financeiro_Recibo_Varias_Contas", GetType(Classe_Financeiro_Recibos_Varias_Contas), "", "Filial_Busca", "Filial_Nome", "Cliente_Busca", "Cliente_Nome")
        Ligados("UC_Movimento_Importar_XML_Vendedores", GetType(Classe_Importacao_XML), "", "Vendedor1_Busca", "Vendedor1_Nome_Busca", "Vendedor2_Busca", "Vendedor2_Nome_Busca")
        Ligados("Tela_Rel_Comparativo_Vendas_Compras", GetType(Classe_Relatorio_Comparativo_Vendas_Compras), "", "cboMes", "cboAno")
        Ligados("UC_Movimento_Descontos_Acrescimos_Adm", GetType(Classe_Liberar_Limite_Desconto_Acrescimo_Movimento), "", "Desconto_Prod", "Desconto_Serv")
        Ligados("Tela_Plano_Contas_Nivel3_Basico", GetType(Classe_Plano_Contas3), "", "Lista_Cadastrados")
        Ligados("Tela_Conta_Caderno_Fecha_Conta_Configuracoes", GetType(Classe_Financeiro_Conta_Caderno_Fecha_Conta_v2), "", "Plano_Contas3_Busca", "Operacao_Saida_Busca", "Busca_Conta_Bancaria")
        Ligados("Tela_Transferencia_Entre_Filiais_Configuracoes", GetType(Classe_Saida_Tela_Transferencia), "", "Operacao_Saida_Busca", "Operacao_Entrada_Busca")
        Ligados("OperationSwapControl", GetType(S9_Utilitarios_Dados.Detalhes_Sub_Tabela(Of S9_Classe_Dados.Operacoes)), "Detalhe_Operacao.", "JaltaRioTextBox_Operacao", "Operacao_Nome")
        Ligados("Tela_Caixa_Movimento_v2", GetType(Classe_Movimento_Caixa_v2), "", "Valor_Total_Adicionado", "Valor_Total_Retirado")
        ' The item header's product box shows the item's code; what is typed there reaches the item only through the lookup.
        Assert.EndsWith("UpdateSourceTrigger=Explicit}", CStr(XElement.Parse(Fonte("UC_Movimento_Prod_Serv_Cabecalho.xaml")).Descendants().Single(Function(E) Nome(E) = "Busca_ProdServ").Attribute("Text")))
        Ligados("UC_Movimento_Prod_Serv_Cabecalho", GetType(Classe_Movimento_Item), "", "Busca_ProdServ")
        Ligados("uc_movimento_busca_filtro_basico", GetType(Classe_Movimento), "", "Observacao", "Valor")
        Ligados("UC_ProdServ_Busca_Avancada_Filtro_Consulta_1", GetType(Classe_ProdServ_Pesquisa_Avancada), "", "Observacao")
        Assert.Equal("Detalhe_Prod_Serv_Busca.Codigo", Caminho("UC_Consignacao_Busca", "Produto", "Text"))
        Assert.Equal("Detalhe_Prod_Serv.Codigo", Caminho("UC_Movimento_Busca", "Busca_Prod_Serv", "Text"))
        Assert.Equal("Detalhe_Produto.Codigo", Caminho("ComponentLaunchScreen", "Busca_Produto", "Text"))
    End Sub

    ''' <summary>
    ''' A binding that goes two ways (Mode=TwoWay, or none on a property bound two ways by default: a box's text or value, a
    ''' check, a list's choice, a popup's IsOpen) writes back into its member, which WPF refuses as the screen opens (in an
    ''' editable grid, as a cell is edited) when the member has no public setter: the receipts' page and origins, the
    ''' commission reports' branch, seller and commissioned, the notices' totals, the XML import's error, the price
    ''' re-marking list and the document filter's area; in editable grids, the XML import's product code, the freight
    ''' documents' kind of freight, the received NF-e's status and the future-delivery items grouped.
    ''' </summary>
    <Fact>
    Public Sub Ligacoes_De_Duas_Vias_Tem_Membro_Gravavel()
        Gravaveis("Tela_Financeiro_Recibo", GetType(Classe_Financeiro_Recibos))
        Gravaveis("Tela_Financeiro_Recibo_Varias_Contas", GetType(Classe_Financeiro_Recibos_Varias_Contas))
        Gravaveis("Tela_Rel_Comissoes_Por_Venda", GetType(Classe_Comissoes_Por_Venda_Relatorio))
        Gravaveis("Tela_Rel_Comissoes_Resumo_Vendedor", GetType(Classe_Comissoes_Resumo_Vendedor_Relatorio))
        Gravaveis("UC_Rel_Comissoes_Geral", GetType(Classe_Comissoes_Simples_Movimento_Relatorio))
        Gravaveis("UC_Cheques_Depositar", GetType(Classe_Aviso_Cheques_Depositar))
        Gravaveis("UC_Contas_Pagar", GetType(Classe_Aviso_Contas_Pagar))
        Gravaveis("UC_Contas_Receber", GetType(Classe_Aviso_Contas_Receber))
        Gravaveis("UC_Movimento_Erro_Item_Nao_Importado", GetType(Exception), "Erro.")
        Gravaveis("UC_Remarcacao_Preco_Lista_Produtos", GetType(Classe_Remarcacao_Preco))
        Gravaveis("Tela_Documento_Cadastro_Busca_Filtro", GetType(Classe_Documentos))
        Gravaveis("UC_Movimento_Importar_XML", GetType(Classe_View_Movimento_Prod_Serv_Importacao_Xml), Grade:="DataGrid_Produtos_XML")
        Gravaveis("UC_Entrega_Conhecimento_Frete", GetType(Classe_Movimento_Documentos_Fiscais_Conhecimento_Frete.Movimento_Conhecimento_Frete_Grid), Grade:="DataGrid_Frete")
        Gravaveis("UC_NFe_Destinadas_Manifestacoes", GetType(S9_Classe_Dados.NFe_Destinadas_Notas), Grade:="DataGrid_Notas")
        Gravaveis("Tela_Movimento_Prod_Serv_VEF", GetType(Produtos_Agrupados_VEF), Grade:="DataGrid_Resultados")
    End Sub

    ''' <summary>
    ''' Bindings left naming members nothing has, as nothing reads what they would hold, by screen: the receipt's "Incluir contas
    ''' pendentes" and its print buttons' lock, the bank account's slip configuration, bank use and extra field, the XML
    ''' import's sellers' Cadastro_Selecionado (a box property nothing reads).
    ''' </summary>
    Private Shared ReadOnly Sem_Leitor As New Dictionary(Of String, String()) From {
        {"Tela_Financeiro_Recibo_Varias_Contas", {"Incluir_Documentos_Sem_Previsao", "Bloquear_Botoes_Imprimir"}},
        {"UC_Movimento_Importar_XML_Vendedores", {"Detalhe_Vendedor1.Cadastro_Selecionado", "Detalhe_Vendedor2.Cadastro_Selecionado"}},
        {"UC_Contas_Bancarias_Boleto", {"Detalhe_Selecionado.Detalhe_Conta_Bancaria_Boleto", "Detalhe_Selecionado.Campo8", "Detalhe_Selecionado.Campo10"}}}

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

    ''' <summary>
    ''' The receipt cheques panel's count and interval boxes hand what is typed (the Decimal of a numeric box) in the type of
    ''' the members they bind, as Regras_Numericas.No_Tipo_De gives it back: 3 typed are launched as 3 cheques a month apart,
    ''' then 2 typed every 15 days as 2.
    ''' </summary>
    <Fact>
    Public Sub Cheques_Recebidos_Digitados_Chegam_Na_Quantidade_E_No_Intervalo()
        Dim Cheques As New Classe_Formas_Recebimento_Pagamento_Parcela_Cheque_v2(Pagar_Receber.Receber)
        Cheques.Detalhe_Banco.Desabilita_Buscas = True
        Cheques.Detalhe_Banco.Valor_Salvar = 7
        Dim Digitar = Sub(Caixa As String, Valor As Decimal)
                          Dim Membro = Propriedade(Cheques, Caminho("UC_Rec_Cheques_v2", Caixa, "Value"))
                          Membro.SetValue(Cheques, JaltaRioControls.Regras_Numericas.No_Tipo_De(Valor, Membro.GetValue(Cheques)))
                      End Sub
        For Each Lancamento In {(Qtde:=3D, Intervalo:=1D, Unidade:=Unidade_Medida_Intervalo.Meses, Fim:=New Date(2026, 3, 10)),
                                (Qtde:=2D, Intervalo:=15D, Unidade:=Unidade_Medida_Intervalo.Dias, Fim:=New Date(2026, 1, 25))}
            Cheques.Lista_Formas_Contas.Clear()
            Cheques.Valor = 90D
            Cheques.Codigo_Cheque = "1"
            Cheques.Data_Inicial = New Date(2026, 1, 10)
            Cheques.Tipo_Intervalo = Lancamento.Unidade
            Digitar("TextBox_Quantidade_Parcelas", Lancamento.Qtde)
            Digitar("TextBox_Intervalo", Lancamento.Intervalo)
            Cheques.Adicionar_Cheque()
            Assert.Equal(CInt(Lancamento.Qtde), Cheques.Lista_Formas_Contas.Count)
            Assert.Equal(Lancamento.Fim, Cheques.Lista_Formas_Contas.Last().Data_Vencimento.Value)
        Next
    End Sub

    ''' <summary>
    ''' Whole numbers typed in the numeric boxes whose text is bound (updated as the focus leaves) to whole-number members reach
    ''' them: as the focus leaves, the box shows its value for the member's type (Regras_Numericas.Formatar_Para_Membro), and
    ''' the binding converts that text by the type's converter in the screens' culture. Day 10 typed in the tab close with no
    ''' customer closes every customer's account on the 10th, and the box emptied leaves no day (the screen refuses it); notes 5
    ''' to 8 typed in the NF-e export export those (the received ones), then the boxes emptied the whole period.
    ''' </summary>
    <Fact>
    Public Sub Numeros_Inteiros_Digitados_Chegam_Ao_Fechamento_E_A_Exportacao()
        Dim Brasil = Globalization.CultureInfo.GetCultureInfo("pt-BR")
        Dim Digitar = Sub(Dono As Object, Tela As String, Caixa As String, Texto As String)
                          Dim Partes = Caminho(Tela, Caixa, "Text").Split("."c)
                          Dim Objeto = Ler(Dono, String.Join(".", Partes.Take(Partes.Length - 1)))
                          Dim Membro = Propriedade(Objeto, Partes.Last())
                          Dim Mostrado = JaltaRioControls.Regras_Numericas.Formatar_Para_Membro(JaltaRioControls.Regras_Numericas.Converter(Texto, Brasil), 2, Texto, Membro.PropertyType, Brasil)
                          Membro.SetValue(Objeto, ComponentModel.TypeDescriptor.GetConverter(Membro.PropertyType).ConvertFrom(Nothing, Brasil, Mostrado))
                      End Sub
        Dim Aberto = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
        Dim Fechamento As New Classe_Financeiro_Conta_Caderno_Fecha_Conta_v2 With {.Data_Compras_Ate = New Date(2026, 6, 30), .Data_Type_Fechamento = 2}
        Digitar(Fechamento, "Tela_Conta_Caderno_Fecha_Conta", "Dia_Fechamento_Conta", "10")
        Fechamento.Fechar({7, 8}.Select(Function(C) New S9_Classe_Dados.View_Financeiro_Contas_Busca_Conta_Caderno With {.Ordem_Cli_For = C, .Tipo_Operacao = "S", .Valor_Base = 5D, .Situacao = Aberto}).ToList(),
                          New Dictionary(Of Integer, Decimal), New Date(2026, 7, 1))
        Assert.Equal({New Date(2026, 7, 10), New Date(2026, 7, 10)}, Fechamento.Fechamentos.Select(Function(C) C.Data_Vencimento.Value))
        Digitar(Fechamento, "Tela_Conta_Caderno_Fecha_Conta", "Dia_Fechamento_Conta", "")
        Assert.Null(Fechamento.Dia_Fechamento_Conta)

        Dim Exportacao As New Classe_Movimento_NFe_Exportar_XML(S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFe)
        Dim Notas = Enumerable.Range(1, 10).Select(Function(N) NFe_Destinadas_Testes.Nota_Baixada(N, "2026-03-05", "11111111000191")).ToList()
        Dim Pasta = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        IO.Directory.CreateDirectory(Pasta)
        Try
            For Each Faixa In {(De:="5", Ate:="8", Notas:=4), (De:="", Ate:="", Notas:=10)}
                Digitar(Exportacao, "Tela_NFe_Exportar_XML", "Nota_Inicial", Faixa.De)
                Digitar(Exportacao, "Tela_NFe_Exportar_XML", "Nota_Final", Faixa.Ate)
                Assert.Equal(Faixa.Notas, Classe_Movimento_NFe_Exportar_XML.Exportar_Recebidas(Notas, Pasta, "55", Exportacao.Controlador_Filtro, "", ""))
            Next
        Finally
            IO.Directory.Delete(Pasta, True)
        End Try
    End Sub

    ''' <summary>
    ''' The entry settings' defaults: every setting ticked on its panel (where its check boxes bind) and the NF-e chosen as the
    ''' note model (by the value its list gives) are written, read back ticked by the settings the entry screen reads, and give
    ''' a new entry that model.
    ''' </summary>
    <Fact>
    Public Sub Configuracoes_Da_Entrada_Marcadas_Voltam_Marcadas_Na_Entrada()
        Const Painel = "UC_Entradas_Configuracoes_Padroes"
        Dim Marcadas = XElement.Parse(Fonte(Painel & ".xaml")).Descendants().Where(Function(E) E.Name.LocalName = "JaltaRioCheckBox" AndAlso E.Attribute("IsChecked") IsNot Nothing).
            Select(Function(E) Caminho_Da_Ligacao(CStr(E.Attribute("IsChecked")))).ToList()
        Dim NFe = S9_Ambiente.Enumerador.Listas.Movimento.Lista_Tipo_Modelo_Nota.Single(Function(M) M.Nome = "NF-e Modelo 55")
        Dim Gravacao = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Configuracoes As New Classe_Configuracoes_Tela_Entrada
                Marcadas.ForEach(Sub(Campo) Escrever(Configuracoes, Campo, True))
                Escrever(Configuracoes, Caminho(Painel, "Combo_Modelo_Nota", "SelectedValue"), Ler(NFe, Caminho(Painel, "Combo_Modelo_Nota", "SelectedValuePath")))
                Configuracoes.Gravar()
            End Sub)
        Dim Gravadas = Enumerable.Range(0, Gravacao.Comandos.Count).Where(Function(I) Gravacao.Comandos(I).StartsWith("INSERT [dbo].[Configuracoes_Filtros]")).Select(Function(I) Gravacao.Valores(I)).
            Select(Function(V) New S9_Classe_Dados.Configuracoes_Filtros With {.Ordem = CInt(V("Ordem")), .Filial = CInt(V("Filial")), .Usuario = CInt(V("Usuario")), .Tela = CStr(V("Tela")), .Campo = CStr(V("Campo")), .Valor = CStr(V("Valor"))}).ToList()
        Assert.Equal(Marcadas.Count + 1, Gravadas.Count)

        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Entrada As New Classe_Movimento_Entrada_Tela_Entrada
                Assert.All(Marcadas, Sub(Campo) Assert.True(CBool(Ler(Entrada.Configuracoes_Movimento, Campo)), Campo))
                Entrada.Linha = New S9_Classe_Dados.Movimento
                Entrada.Atualiza_Modelo_Nota()
                Assert.Equal("55", Entrada.Linha.Modelo_Nota)
            End Sub, New Dictionary(Of String, IEnumerable) From {{"Configuracoes_Filtros", Gravadas}})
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

    ''' <summary>
    ''' Checks the screen Arquivo whose DataContext is a Tipo, or leads to one by the path Raiz: a binding whose path starts with
    ''' Raiz, on the DataContext or by ElementName on the root, is read from Tipo after it. A binding's path is read wherever it
    ''' stands in the braces.
    ''' </summary>
    Private Shared Sub Ligados(Arquivo As String, Tipo As Type, Raiz As String, ParamArray Controles As String())
        Dim Tela = XElement.Parse(Fonte(Arquivo & ".xaml"))
        For Each Controle In Controles
            Assert.True(Tela.Descendants().Single(Function(E) Nome(E) = Controle).Attributes().Any(Function(A) A.Value.StartsWith("{Binding ")), Arquivo & ": " & Controle)
        Next
        Dim Deixados = If(Sem_Leitor.ContainsKey(Arquivo), Sem_Leitor(Arquivo), New String() {})
        ' An element given its own DataContext is read for that binding only.
        For Each Valor In Elementos(Tela, Controles).SelectMany(Function(E) E.Attributes().Where(Function(A) E Is Tela OrElse E.Attribute("DataContext") Is Nothing OrElse A.Name = "DataContext")).
                                                  Select(Function(A) A.Value).Where(Function(V) V.StartsWith("{Binding "))
            Dim Caminho = Caminho_Da_Ligacao(Valor)
            Dim Elemento = Regex.Match(Valor, "ElementName=(\w+)").Groups(1).Value
            If Valor.Contains("Source") OrElse Deixados.Contains(Caminho) OrElse (Elemento <> "" AndAlso (Elemento <> Nome(Tela) OrElse Raiz = "" OrElse Not Caminho.StartsWith(Raiz))) Then Continue For
            Dim Atual = Tipo
            For Each Parte In Caminho.Substring(If(Raiz <> "" AndAlso Caminho.StartsWith(Raiz), Raiz.Length, 0)).Split("."c).Where(Function(P) P <> "")
                If Atual Is GetType(Object) Then Exit For
                Atual = Tipo_Do_Membro(Atual, Parte)
                Assert.True(Atual IsNot Nothing, Arquivo & ": não há " & Parte & " em " & Valor)
            Next
        Next
    End Sub

    ''' <summary>Properties the screens' controls bind two ways unless told otherwise (Text but a TextBlock's).</summary>
    Private Shared ReadOnly Duas_Vias_Por_Padrao As String() = {"Text", "IsOpen", "IsChecked", "SelectedValue", "SelectedItem", "SelectedIndex",
        "Value", "Valor", "Valor_Salvar", "Binding_Chave", "Binding", "Data_Selecionada", "SelectedDate", "DateBinding", "SelectedItemBind"}

    ''' <summary>
    ''' Checks that the screen Arquivo, whose DataContext is a Tipo, binds two ways only members with a public setter (a path
    ''' starting with Raiz is read from Tipo after it; an element's own DataContext is followed); with Grade, the bound columns
    ''' of that grid, whose rows are Tipo, when the grid and the column may be edited. Members Tipo lacks are left to Ligados.
    ''' </summary>
    Private Shared Sub Gravaveis(Arquivo As String, Tipo As Type, Optional Raiz As String = "", Optional Grade As String = Nothing)
        Dim Tela = XElement.Parse(Fonte(Arquivo & ".xaml"))
        Dim Editavel = Function(E As XElement) CStr(E.Attribute("IsReadOnly")) <> "True"
        Dim Grid = If(Grade Is Nothing, Nothing, Tela.Descendants().Single(Function(E) Nome(E) = Grade))
        Dim Lidos = If(Grid Is Nothing, Com_Contexto(Tela, Tipo),
                       Grid.Descendants().Where(Function(C) Regex.IsMatch(C.Name.LocalName, "^[^.]*(Coluna|Column)") AndAlso Not Regex.IsMatch(C.Name.LocalName, "Botao|Template") AndAlso
                                                             Editavel(C) AndAlso Editavel(Grid)).Select(Function(C) (C, Tipo)))
        For Each Lido In Lidos
            For Each Atributo In Lido.Item1.Attributes().Where(Function(A) A.Value.StartsWith("{Binding ") OrElse A.Name.LocalName = "ValorPath")
                Dim Modo = Regex.Match(Atributo.Value, "Mode=(\w+)").Groups(1).Value
                Dim Duas_Vias = If(Modo <> "", Modo = "TwoWay" OrElse Modo = "OneWayToSource",
                                   If(Grade IsNot Nothing, {"Binding", "Binding_IdealSoft", "ValorPath"}.Contains(Atributo.Name.LocalName),
                                      Duas_Vias_Por_Padrao.Contains(Atributo.Name.LocalName) AndAlso Not (Atributo.Name.LocalName = "Text" AndAlso Lido.Item1.Name.LocalName.Contains("TextBlock"))))
                If Not Duas_Vias OrElse Regex.IsMatch(Atributo.Value, "ElementName=|RelativeSource=|[{,]\s*Source=") Then Continue For
                Dim Partes = If(Atributo.Value.StartsWith("{"), Caminho_Da_Ligacao(Atributo.Value), Atributo.Value)
                Partes = If(Raiz <> "" AndAlso Partes.StartsWith(Raiz), Partes.Substring(Raiz.Length), Partes)
                Dim Dono = Tipo_Do_Caminho(Lido.Item2, Partes.Substring(0, Math.Max(Partes.LastIndexOf("."c), 0)))
                Dim Ultimo = Partes.Split("."c).Last()
                If Dono Is Nothing OrElse Dono Is GetType(Object) OrElse Tipo_Do_Membro(Dono, Ultimo) Is Nothing Then Continue For
                Assert.True(Gravavel(Dono, Ultimo), Arquivo & ": " & Atributo.Name.LocalName & "=" & Atributo.Value)
            Next
        Next
    End Sub

    ''' <summary>The type the path Caminho leads to from Tipo (Nothing: a member is missing; Object: not read further).</summary>
    Private Shared Function Tipo_Do_Caminho(Tipo As Type, Caminho As String) As Type
        For Each Parte In Caminho.Split("."c).Where(Function(P) P <> "")
            If Tipo Is Nothing OrElse Tipo Is GetType(Object) Then Exit For
            Tipo = Tipo_Do_Membro(Tipo, Parte)
        Next
        Return Tipo
    End Function

    ''' <summary>Whether the property Nome of Tipo (or of a type it inherits, read on its declaration) has a public setter.</summary>
    Private Shared Function Gravavel(Tipo As Type, Nome As String) As Boolean
        Dim Membro = (If(Tipo.IsConstructedGenericType, Tipo.GetGenericTypeDefinition(), Tipo)).GetProperty(Nome, Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.DeclaredOnly)
        If Membro Is Nothing Then Return Gravavel(Tipo.BaseType, Nome)
        Return Membro.SetMethod IsNot Nothing AndAlso Membro.SetMethod.IsPublic
    End Function

    ''' <summary>
    ''' The element and those under it, outside templates, columns, styles and resources, each with the type of its DataContext:
    ''' Tipo, or the member its own DataContext="{Binding X}" reads from its parent's (none further when that is unknown).
    ''' </summary>
    Private Shared Iterator Function Com_Contexto(Elemento As XElement, Tipo As Type) As IEnumerable(Of (XElement, Type))
        Dim Proprio = CStr(Elemento.Attribute("DataContext"))
        If Elemento.Parent IsNot Nothing AndAlso Proprio IsNot Nothing Then Tipo = If(Proprio.StartsWith("{Binding "), Tipo_Do_Caminho(Tipo, Caminho_Da_Ligacao(Proprio)), Nothing)
        If Tipo Is Nothing OrElse Tipo Is GetType(Object) Then Return
        Yield (Elemento, Tipo)
        For Each Filho In Filhos(Elemento)
            For Each Neto In Com_Contexto(Filho, Tipo)
                Yield Neto
            Next
        Next
    End Function

    ''' <summary>The children of the element outside templates, columns (Coluna), styles, resources and triggers.</summary>
    Private Shared Function Filhos(Elemento As XElement) As IEnumerable(Of XElement)
        Return Elemento.Elements().Where(Function(F) Not Regex.IsMatch(F.Name.LocalName, "(Template|Columns?|Style|Resources|Triggers)$|Coluna"))
    End Function

    Private Shared Function Nome(Elemento As XElement) As String
        Return If(CStr(Elemento.Attribute(X + "Name")), CStr(Elemento.Attribute("Name")))
    End Function

    ''' <summary>The path of a binding ("{Binding Caminho, ...}" or "{Binding ..., Path=Caminho}"; "" when none).</summary>
    Friend Shared Function Caminho_Da_Ligacao(Valor As String) As String
        Dim Achado = Regex.Match(If(Valor, ""), "^\{Binding (?:Path=)?([\w.]+)\s*[,}]|[{,]\s*Path=([\w.]+)")
        Return Achado.Groups(1).Value & Achado.Groups(2).Value
    End Function

    ''' <summary>The path the attribute Atributo of the control Controle of the screen Arquivo binds (its value when not a binding).</summary>
    Friend Shared Function Caminho(Arquivo As String, Controle As String, Atributo As String) As String
        Dim Valor = CStr(XElement.Parse(Fonte(Arquivo & ".xaml")).Descendants().Single(Function(E) Nome(E) = Controle).Attribute(Atributo))
        Return If(Valor.StartsWith("{Binding "), Caminho_Da_Ligacao(Valor), Valor)
    End Function

    ''' <summary>What the path Caminho reads from Objeto, as a binding does.</summary>
    Friend Shared Function Ler(Objeto As Object, Caminho As String) As Object
        Return Caminho.Split("."c).Where(Function(P) P <> "").Aggregate(Objeto, Function(Dono, Parte) Propriedade(Dono, Parte).GetValue(Dono))
    End Function

    ''' <summary>
    ''' Picks, as the user does, the option of Lista that the combo Combo of the screen Tela shows as Texto (DisplayMemberPath):
    ''' its value (SelectedValuePath) is written where the combo's SelectedValue binds from Dono.
    ''' </summary>
    Friend Shared Sub Escolher(Dono As Object, Lista As IEnumerable, Tela As String, Combo As String, Texto As String)
        Dim Opcao = Lista.Cast(Of Object)().Single(Function(O) CStr(Ler(O, Caminho(Tela, Combo, "DisplayMemberPath"))) = Texto)
        Escrever(Dono, Caminho(Tela, Combo, "SelectedValue"), Ler(Opcao, Caminho(Tela, Combo, "SelectedValuePath")))
    End Sub

    ''' <summary>Writes Valor where the path Caminho leads from Objeto, as a binding does (converted to the member's type).</summary>
    Friend Shared Sub Escrever(Objeto As Object, Caminho As String, Valor As Object)
        Dim Partes = Caminho.Split("."c)
        Dim Dono = Ler(Objeto, String.Join(".", Partes.Take(Partes.Length - 1)))
        Dim Membro = Propriedade(Dono, Partes.Last())
        Dim Tipo = If(Nullable.GetUnderlyingType(Membro.PropertyType), Membro.PropertyType)
        Membro.SetValue(Dono, If(Tipo.IsEnum, [Enum].ToObject(Tipo, Valor), Convert.ChangeType(Valor, Tipo, Globalization.CultureInfo.InvariantCulture)))
    End Sub

    ''' <summary>The property Nome of Dono, found by the declarations Tipo_Do_Membro reads (a generic one by its definition).</summary>
    Private Shared Function Propriedade(Dono As Object, Nome As String) As Reflection.PropertyInfo
        Const Declaradas = Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.DeclaredOnly
        Dim Tipo = Dono.GetType()
        While (If(Tipo.IsConstructedGenericType, Tipo.GetGenericTypeDefinition(), Tipo)).GetProperty(Nome, Declaradas) Is Nothing
            Tipo = Tipo.BaseType
        End While
        Return Tipo.GetProperty(Nome, Declaradas)
    End Function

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

    ''' <summary>
    ''' The element and those under it on its DataContext: not in templates, columns (Coluna), styles or resources, nor under an element
    ''' given its own, nor hidden by the markup (Collapsed) unless among the controls Listados.
    ''' </summary>
    Private Shared Iterator Function Elementos(Elemento As XElement, Listados As String()) As IEnumerable(Of XElement)
        If Elemento.Parent IsNot Nothing AndAlso CStr(Elemento.Attribute("Visibility")) = "Collapsed" AndAlso Not Listados.Contains(Nome(Elemento)) Then Return
        Yield Elemento
        If Elemento.Parent IsNot Nothing AndAlso Elemento.Attribute("DataContext") IsNot Nothing Then Return
        For Each Filho In Filhos(Elemento)
            For Each Neto In Elementos(Filho, Listados)
                Yield Neto
            Next
        Next
    End Function

End Class
