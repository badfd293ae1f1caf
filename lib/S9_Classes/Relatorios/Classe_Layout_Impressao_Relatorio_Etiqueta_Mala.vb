Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Layout_Configuravel
Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The mailing labels printed from a layout: the addressees of the mailing list (View_Mala_Direta_Manutencao) in
''' the order chosen, one label each up to the quantity asked, each laid out by a mass address label layout
''' (Transportadora_Em_Massa: its customer and branch fields) and opened in the report preview.
''' </summary>
Public Class Classe_Layout_Impressao_Relatorio_Etiqueta_Mala
    Inherits BindableBase

    ''' <summary>A layout the labels can be printed with.</summary>
    Public Class Layout_Etiqueta
        Public Property Ordem As Integer
        Public Property Descricao As String
    End Class

    ''' <summary>A field the labels can be ordered by.</summary>
    Public Class Campo_Ordem
        Public Property Codigo As Integer
        Public Property Desc As String
    End Class

    ''' <summary>Reading or printing the labels failed (raised after Imprimir returned).</summary>
    Public Event Ocorreu_Erro(Ex As Exception)
    ''' <summary>The labels were opened in the report preview.</summary>
    Public Event Concluiu_Impressao()

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Private _Lista_Layout As List(Of Layout_Etiqueta)
    Private _Ordem_Layout_Selecionado As Integer
    Private _Campo_Ordenacao As Integer
    Private _Quantidade_Etiquetas As Integer

    ''' <summary>The active mass address label layouts, by name (read when first asked).</summary>
    Public ReadOnly Property Lista_Layout As List(Of Layout_Etiqueta)
        Get
            If _Lista_Layout Is Nothing Then
                Dim Tipo = CStr(Ex_Enumeradores.Ler_Codigo(Enum_Tipos_Layout.Transportadora_Em_Massa))
                Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                    _Lista_Layout = Contexto.Set(Of Layout_Impressao)().AsNoTracking().Where(Function(L) L.Ativo AndAlso L.Tipo_Layout = Tipo).OrderBy(Function(L) L.Nome).
                        Select(Function(L) New Layout_Etiqueta With {.Ordem = L.Ordem, .Descricao = L.Nome}).ToList()
                End Using
            End If
            Return _Lista_Layout
        End Get
    End Property

    Public ReadOnly Property Lista_Relatorio_Impressao_Etiquetas_Ordenacao As List(Of Campo_Ordem) =
        [Enum].GetValues(GetType(Tipo_Relatorio_Impressao_Etiquetas_Ordem)).Cast(Of Tipo_Relatorio_Impressao_Etiquetas_Ordem)().
            Select(Function(T) New Campo_Ordem With {.Codigo = CInt(Ex_Enumeradores.Ler_Codigo(T)), .Desc = Ex_Enumeradores.Ler_Nome(T)}).ToList()

    ''' <summary>The Ordem of the layout chosen (0: none).</summary>
    Public Property Ordem_Layout_Selecionado As Integer
        Get
            Return _Ordem_Layout_Selecionado
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Layout_Selecionado, value)
        End Set
    End Property

    ''' <summary>The code of the field the labels are ordered by (Tipo_Relatorio_Impressao_Etiquetas_Ordem).</summary>
    Public Property Campo_Ordenacao As Integer
        Get
            Return _Campo_Ordenacao
        End Get
        Set(value As Integer)
            SetProperty(_Campo_Ordenacao, value)
        End Set
    End Property

    ''' <summary>How many labels are printed at most.</summary>
    Public Property Quantidade_Etiquetas As Integer
        Get
            Return _Quantidade_Etiquetas
        End Get
        Set(value As Integer)
            SetProperty(_Quantidade_Etiquetas, value)
        End Set
    End Property

    ''' <summary>How many blank labels come before the first (labels of the sheet already used).</summary>
    Public Property Etiquetas_Em_Branco As Integer

    ''' <summary>
    ''' Prints the labels with the layout Ordem_Layout: the quantity is checked here; the labels are read on another
    ''' thread and opened in the report preview, then Concluiu_Impressao, or Ocorreu_Erro on a failure.
    ''' </summary>
    Public Function Imprimir(Ordem_Layout As Integer) As Task
        If Quantidade_Etiquetas <= 0 Then Throw New Campo_Obrigatorio_Branco("Quantidade de etiquetas")
        Return Imprimir_Etiquetas(Ordem_Layout, Ex_Enumeradores.Ler_Item(Of Tipo_Relatorio_Impressao_Etiquetas_Ordem, Integer)(Campo_Ordenacao), Quantidade_Etiquetas)
    End Function

    Private Async Function Imprimir_Etiquetas(Ordem_Layout As Integer, Ordem As Tipo_Relatorio_Impressao_Etiquetas_Ordem, Quantidade As Integer) As Task
        Try
            ' The screen attaches its handlers after calling Imprimir: nothing is raised before it returns.
            Await Task.Yield()
            Dim Filial = Ambiente.Filial_Atual.Instancia
            Dim Nome_Layout As String = ""
            Dim Etiquetas = Await Task.Run(Function()
                                               Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                                                   Nome_Layout = Contexto.Set(Of Layout_Impressao)().Where(Function(L) L.Ordem = Ordem_Layout).Select(Function(L) L.Nome).FirstOrDefault()
                                                   Dim Campos = Contexto.Set(Of Layout_Impressao_Campos)().AsNoTracking().Where(Function(C) C.Ordem_Layout_Impressao = Ordem_Layout).ToList()
                                                   If Campos.Count = 0 Then Throw New Lista_Esta_Vazia("Layout", "O layout escolhido não tem campos.")
                                                   Dim Linhas = Contexto.Set(Of View_Mala_Direta_Manutencao)().AsNoTracking().ToList()
                                                   Dim Ordens = Linhas.Select(Function(L) L.Ordem_Cli_For).Distinct().ToList()
                                                   Dim Clientes = Contexto.Set(Of Cli_For)().AsNoTracking().Where(Function(C) Ordens.Contains(C.Ordem)).ToDictionary(Function(C) C.Ordem)
                                                   Return Etiquetas_Impressas(Linhas, Clientes, Filial, Campos, Ordem, Quantidade)
                                               End Using
                                           End Function)
            If Etiquetas.Count = 0 Then Throw New Lista_Esta_Vazia("Mala Direta", "Não há destinatários na mala direta para imprimir.")
            Etiquetas.InsertRange(0, Enumerable.Repeat("", Math.Max(Etiquetas_Em_Branco, 0)))
            Dim Modelo As New Modelo_Relatorio(Nome_Layout)
            Modelo.Coluna("Texto", "")
            Relatorio.Abrir(Etiquetas.Select(Function(T) New With {.Texto = T}).ToList(), Modelo, Titulo_Janela:="Etiquetas - " & Nome_Layout)
            RaiseEvent Concluiu_Impressao()
        Catch ex As Exception
            RaiseEvent Ocorreu_Erro(ex)
        End Try
    End Function

    ''' <summary>
    ''' The texts of the labels: the addressees in the order asked (Nenhum: as written), one label each up to Quantidade;
    ''' each the layout's lines (Campos) read from the addressee, then its customer/supplier; the fields of the
    ''' branch (Filiais) from the branch.
    ''' </summary>
    Public Shared Function Etiquetas_Impressas(Linhas As IEnumerable(Of View_Mala_Direta_Manutencao), Clientes As IDictionary(Of Integer, Cli_For), Filial As Object,
                                               Campos As IList(Of Layout_Impressao_Campos), Ordem As Tipo_Relatorio_Impressao_Etiquetas_Ordem, Quantidade As Integer) As List(Of String)
        Dim Chave As Func(Of View_Mala_Direta_Manutencao, String) = Function(L) ""
        Select Case Ordem
            Case Tipo_Relatorio_Impressao_Etiquetas_Ordem.Nome : Chave = Function(L) L.Nome
            Case Tipo_Relatorio_Impressao_Etiquetas_Ordem.CEP : Chave = Function(L) L.CEP
            Case Tipo_Relatorio_Impressao_Etiquetas_Ordem.Cidade : Chave = Function(L) L.Cidade
            Case Tipo_Relatorio_Impressao_Etiquetas_Ordem.UF : Chave = Function(L) L.UF
        End Select
        Dim Ordenadas = Linhas.OrderBy(Chave).ThenBy(Function(L) L.Ordem)
        ' The branch's fields are the same on every label: read once from the branch, they print as texts.
        Dim Banco = CStr(Ex_Enumeradores.Ler_Codigo(Classe_Layout_Impressao.Tipos_Campo.Campo_Banco))
        Dim Texto = CStr(Ex_Enumeradores.Ler_Codigo(Classe_Layout_Impressao.Tipos_Campo.Texto))
        Dim Do_Layout = Campos.Select(Function(C) If(C.Tipo_Campo = Banco AndAlso C.Tabela_Banco = NameOf(Filiais),
                                                     New Layout_Impressao_Campos With {.Linha = C.Linha, .Coluna = C.Coluna, .Tipo_Campo = Texto, .Campo_Nome = Modulo_Relatorios.Valor_Campo({Filial}, C.Campo_Banco)},
                                                     C)).ToList()
        Return Ordenadas.Take(Quantidade).Select(Function(L)
                                                     Dim Cliente As Cli_For = Nothing
                                                     Clientes.TryGetValue(L.Ordem_Cli_For, Cliente)
                                                     Return String.Join(vbLf, Modulo_Relatorios.Montar_Texto(Do_Layout, {L, Cliente}, New Object() {}))
                                                 End Function).ToList()
    End Function

End Class
