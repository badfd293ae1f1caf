Imports System.ComponentModel
Imports System.Reflection
Imports System.Xml.Linq
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Layout_Configuravel
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The configurable print layouts (table Layout_Impressao): the layout itself, the fields placed on
''' its grid (Layout_Impressao_Campos), the lines left out when empty (Layout_Impressao_Linhas_Variaveis)
''' and the font of each line of a thermal label (Layout_Impressao_Linhas_Etiqueta); their search,
''' import and export.
''' </summary>
Public Class Classe_Layout_Impressao
    Inherits S9Classe_Dados(Of Layout_Impressao)
    Implements IClasse_Dados_Busca_Simples

    ''' <summary>The margin a change is asked about (Valida_Continuar).</summary>
    Public Enum Tipo_Margem
        Nenhum
        Margem_Superior
        Margem_Inferior
        Margem_Esquerda
        Margem_Direita
    End Enum

    ''' <summary>The kinds of item of a layout, stored in Layout_Impressao_Campos.Tipo_Campo by code.</summary>
    Public Enum Tipos_Campo
        Texto
        Campo_Banco
        Imagem
        Borda
        Linha_Repeticao
        Linha_Totalizadora_Campo
        Retangulo
        Borda_Repeticao
        Borda_Totalizadora
        Texto_Fixo
        Item
    End Enum

    ''' <summary>What the editor is working with: the line or column asked for, the field picked and the font.</summary>
    Public Class Opcoes_Layout
        Inherits BindableBase

        Private _Linha_Alteracao As Integer
        Public Property Linha_Alteracao As Integer
            Get
                Return _Linha_Alteracao
            End Get
            Set(value As Integer)
                SetProperty(_Linha_Alteracao, value)
            End Set
        End Property

        Private _Qtde_Linhas_Alteracao As Integer
        Public Property Qtde_Linhas_Alteracao As Integer
            Get
                Return _Qtde_Linhas_Alteracao
            End Get
            Set(value As Integer)
                SetProperty(_Qtde_Linhas_Alteracao, value)
            End Set
        End Property

        Private _Campo_Selecionado As Classe_Item_Layout
        Public Property Campo_Selecionado As Classe_Item_Layout
            Get
                Return _Campo_Selecionado
            End Get
            Set(value As Classe_Item_Layout)
                SetProperty(_Campo_Selecionado, value)
            End Set
        End Property

        Private _Lista_Campos_Selecionada As List(Of Classe_Item_Layout)
        ''' <summary>The fields of the group chosen in the field combo.</summary>
        Public Property Lista_Campos_Selecionada As List(Of Classe_Item_Layout)
            Get
                Return _Lista_Campos_Selecionada
            End Get
            Set(value As List(Of Classe_Item_Layout))
                SetProperty(_Lista_Campos_Selecionada, value)
            End Set
        End Property

        Private _Formato_Matricial As Boolean
        ''' <summary>True for a dot-matrix layout (Formato_Layout "M"), printed in Courier New.</summary>
        Public Property Formato_Matricial As Boolean
            Get
                Return _Formato_Matricial
            End Get
            Set(value As Boolean)
                SetProperty(_Formato_Matricial, value)
            End Set
        End Property

        Private _Fonte_Selecionada As String = "Segoe UI"
        Public Property Fonte_Selecionada As String
            Get
                Return _Fonte_Selecionada
            End Get
            Set(value As String)
                SetProperty(_Fonte_Selecionada, value)
            End Set
        End Property

        Private _Fonte_Selecionada_Matricial As String
        ''' <summary>The printer font of a dot-matrix field (the grid shows Courier New).</summary>
        Public Property Fonte_Selecionada_Matricial As String
            Get
                Return _Fonte_Selecionada_Matricial
            End Get
            Set(value As String)
                SetProperty(_Fonte_Selecionada_Matricial, value)
            End Set
        End Property

        Private _Tamanho_Fonte_Selecionada As Double = 10
        Public Property Tamanho_Fonte_Selecionada As Double
            Get
                Return _Tamanho_Fonte_Selecionada
            End Get
            Set(value As Double)
                SetProperty(_Tamanho_Fonte_Selecionada, value)
            End Set
        End Property

    End Class

    ''' <summary>Raised when a property of the current layout changes (a margin change only once accepted).</summary>
    Public Event Campo_Linha_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
    ''' <summary>Raised before a margin change is kept: Cancelar puts the previous value back.</summary>
    Public Event Valida_Continuar(Tipo_Margem As Tipo_Margem, Valor_Anterior As Integer, Valor_Novo As Integer, ByRef Cancelar As Boolean)

    Public ReadOnly Property Opcoes As New Opcoes_Layout
    Public ReadOnly Property Controlador_Campos As New S9Classe_Dados(Of Layout_Impressao_Campos)(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    Public ReadOnly Property Controlador_Linhas_Variaveis As New S9Classe_Dados(Of Layout_Impressao_Linhas_Variaveis)(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    Public ReadOnly Property Controlador_Linhas_Etiqueta As New Classe_Layout_Impressao_Linhas_Etiqueta
    ''' <summary>The kinds of document the searches list (none ticked: every layout).</summary>
    Public ReadOnly Property Controlador_Filtro As New Classe_Layout_Impressao_Filtro

    Private ReadOnly _Margens As New Dictionary(Of String, Decimal)
    Private _Revertendo As Boolean

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
        Limpa_Dados(True)
    End Sub

    Private _Habilita_Edicao As Boolean = True
    Public Property Habilita_Edicao As Boolean
        Get
            Return _Habilita_Edicao
        End Get
        Set(value As Boolean)
            SetProperty(_Habilita_Edicao, value)
            Envia_Propriedade_Alterada("Permite_Alteracao")
        End Set
    End Property

    Private _Habilita_Duplicar As Boolean = True
    Public Property Habilita_Duplicar As Boolean
        Get
            Return _Habilita_Duplicar
        End Get
        Set(value As Boolean)
            SetProperty(_Habilita_Duplicar, value)
        End Set
    End Property

    ''' <summary>Whether the layout open may be changed and saved (a standard thermal label may not).</summary>
    Public ReadOnly Property Permite_Alteracao As Boolean
        Get
            Return Habilita_Edicao
        End Get
    End Property

    ''' <summary>Dots per inch of the screen, for layouts brought from files measured in pixels.</summary>
    Public Property Dpi As Double = 96

    Private _Campo_Inserir As Tipos_Campo = Tipos_Campo.Item
    ''' <summary>The kind of item the insert panel is preparing (a field, fixed text, a box or an image).</summary>
    Public Property Campo_Inserir As Tipos_Campo
        Get
            Return _Campo_Inserir
        End Get
        Set(value As Tipos_Campo)
            SetProperty(_Campo_Inserir, value)
        End Set
    End Property

    Public Sub Troca_Visibilidade_Campos_Inserir(Tipo As Tipos_Campo)
        Campo_Inserir = Tipo
    End Sub

    ''' <summary>The groups of fields the current kind of layout offers.</summary>
    Private _Lista_Grupos_Campos As List(Of Enum_Combo)
    Public ReadOnly Property Lista_Grupos_Campos As List(Of Enum_Combo)
        Get
            Return _Lista_Grupos_Campos
        End Get
    End Property

    ''' <summary>The kinds of layout (Tipo_Layout holds the kind's code).</summary>
    Public ReadOnly Property Lista_Tipos_Layout As Lista_Combo = Ex_Enumeradores.Listar(Of Enum_Tipos_Layout)(Nothing)

    ''' <summary>The layout's formats (Formato_Layout): graphic, or dot-matrix ("M"), printed in the printer's font.</summary>
    Public ReadOnly Property Lista_Formatos_Layout As New List(Of Enum_Combo) From {New Enum_Combo("G", "G", "Gráfico", Nothing), New Enum_Combo("M", "M", "Matricial", Nothing)}

    ''' <summary>The paper formats: labels print on label paper or a thermal printer, the others on sheets.</summary>
    Public ReadOnly Property Lista_Formatos_Folha As List(Of Enum_Combo)
        Get
            Dim Formatos As IEnumerable(Of Enum_Formato) = [Enum].GetValues(GetType(Enum_Formato)).Cast(Of Enum_Formato)()
            If Tipo_Etiqueta Then
                Formatos = {Enum_Formato.Zebra, Enum_Formato.Etiqueta}
            ElseIf Linha IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(Linha.Tipo_Layout) Then
                Formatos = {Enum_Formato.Folha_A4, Enum_Formato.Oficio_215_x_350_mm}
            End If
            Return (From F In Formatos Select New Enum_Combo With {.Valor = F, .Codigo = Ex_Enumeradores.Ler_Codigo(F), .Nome = Ex_Enumeradores.Ler_Nome(F)}).ToList()
        End Get
    End Property

    ''' <summary>The label size is asked only of label layouts.</summary>
    Public ReadOnly Property Exibir_Tamanho_Etiqueta As Boolean
        Get
            Return Tipo_Etiqueta
        End Get
    End Property

    Private ReadOnly Property Tipo_Etiqueta As Boolean
        Get
            If Linha Is Nothing OrElse String.IsNullOrWhiteSpace(Linha.Tipo_Layout) Then Return False
            Return {Enum_Tipos_Layout.Etiquetas, Enum_Tipos_Layout.Etiqueta_Nota_Fiscal, Enum_Tipos_Layout.Etiqueta_Pre_Cadastrada}.
                Any(Function(T) CStr(Ex_Enumeradores.Ler_Codigo(T)) = Linha.Tipo_Layout.Trim())
        End Get
    End Property

    Private Shared Function Tipo_Pelo_Codigo(Codigo As String) As Enum_Tipos_Layout
        Return Ex_Enumeradores.Ler_Item(Of Enum_Tipos_Layout, String)(CStr(Codigo), False)
    End Function

#Region "Linha"

    Public Overrides Property Linha As Layout_Impressao
        Get
            Return MyBase.Linha
        End Get
        Set(value As Layout_Impressao)
            If MyBase.Linha IsNot Nothing Then RemoveHandler MyBase.Linha.PropertyChanged, AddressOf Linha_PropertyChanged
            MyBase.Linha = value
            _Margens.Clear()
            If value IsNot Nothing Then
                Guarda_Margens()
                AddHandler value.PropertyChanged, AddressOf Linha_PropertyChanged
            End If
        End Set
    End Property

    Private Sub Guarda_Margens()
        _Margens("Margem_Superior") = Linha.Margem_Superior
        _Margens("Margem_Inferior") = Linha.Margem_Inferior
        _Margens("Margem_Esquerda") = Linha.Margem_Esquerda
        _Margens("Margem_Direita") = Linha.Margem_Direita
    End Sub

    ''' <summary>
    ''' A margin change is first offered to Valida_Continuar; when it is cancelled the previous
    ''' margin is put back and nothing else is told.
    ''' </summary>
    Private Sub Linha_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        If _Revertendo Then Exit Sub
        Dim Anterior As Decimal
        If _Margens.TryGetValue(e.PropertyName, Anterior) Then
            Dim Propriedade = GetType(Layout_Impressao).GetProperty(e.PropertyName)
            Dim Novo = CDec(Propriedade.GetValue(Linha, Nothing))
            Dim Cancelar As Boolean = False
            RaiseEvent Valida_Continuar(CType([Enum].Parse(GetType(Tipo_Margem), e.PropertyName), Tipo_Margem), CInt(Anterior), CInt(Novo), Cancelar)
            If Cancelar Then
                _Revertendo = True
                Propriedade.SetValue(Linha, Anterior, Nothing)
                _Revertendo = False
                Exit Sub
            End If
            _Margens(e.PropertyName) = Novo
        End If
        RaiseEvent Campo_Linha_PropertyChanged(sender, e)
    End Sub

    ''' <summary>A new layout: active, not standard, no margins, an empty grid.</summary>
    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Linha.Ativo = True
        Linha.Padrao = False
        Limpa_Dados(True)
    End Sub

    ''' <summary>
    ''' Empties the grid (fields and lines left out); without Manter_Layout a new layout is started too.
    ''' </summary>
    Public Sub Limpa_Dados(Manter_Layout As Boolean)
        Controlador_Campos.Inicia_Lista_Nao_Editavel(Of Layout_Impressao_Campos)()
        Controlador_Linhas_Variaveis.Inicia_Lista_Nao_Editavel(Of Layout_Impressao_Linhas_Variaveis)()
        If Not Manter_Layout Then Nova_Linha()
    End Sub

    ''' <summary>Reads the layout of that Ordem with its fields and lines; raises an exception when there is none.</summary>
    Public Sub Pesquisa_Layout(Ordem As Integer)
        If Not Acha1(Ordem, Nothing, True) Then Throw New Exception("Registro não encontrado.")
        Controlador_Campos.Executa_Pesquisa(Controlador_Campos.Contexto_Lista.Set(Of Layout_Impressao_Campos)().
                                            Where(Function(C) C.Ordem_Layout_Impressao = Ordem).OrderBy(Function(C) C.Ordem), 1, Sem_Rastreamento:=True, Sem_Evento:=True)
        Controlador_Linhas_Variaveis.Executa_Pesquisa(Controlador_Linhas_Variaveis.Contexto_Lista.Set(Of Layout_Impressao_Linhas_Variaveis)().
                                                      Where(Function(L) L.Ordem_Layout_Impressao = Ordem).OrderBy(Function(L) L.Ordem), 1, Sem_Rastreamento:=True, Sem_Evento:=True)
        Opcoes.Formato_Matricial = Linha.Formato_Layout = "M"
    End Sub

    ''' <summary>The Ordem of the layout of that name and kind (0 when there is none).</summary>
    Public Function Retorna_Ordem_Layout(Nome As String, Tipo_Layout As String) As Integer
        If String.IsNullOrWhiteSpace(Nome) Then Return 0
        Dim Procurado = Nome.Trim()
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Return (From L In Contexto.Set(Of Layout_Impressao)()
                    Where L.Nome = Procurado AndAlso L.Tipo_Layout = Tipo_Layout
                    Select L.Ordem).FirstOrDefault()
        End Using
    End Function

    ''' <summary>The name and the kind are required; two layouts of one kind may not share a name.</summary>
    Public Sub Valida_Campos_Obrigatorios()
        If Linha Is Nothing OrElse String.IsNullOrWhiteSpace(Linha.Nome) Then Throw New Campo_Obrigatorio_Branco("Nome")
        If String.IsNullOrWhiteSpace(Linha.Tipo_Layout) Then Throw New Campo_Obrigatorio_Branco("Tipo de Layout")
        Dim Outro = Retorna_Ordem_Layout(Linha.Nome, Linha.Tipo_Layout)
        If Outro > 0 AndAlso Outro <> Linha.Ordem Then Throw New Campo_Incorreto("Nome", "Já existe um layout deste tipo com o nome '" & Linha.Nome.Trim() & "'.")
    End Sub

    ''' <summary>Writes the layout, then its fields and lines in place of the ones it had.</summary>
    Public Overrides Sub Gravar_Linha()
        Valida_Campos_Obrigatorios()
        MyBase.Gravar_Linha()
        Dim Ordem = Linha.Ordem
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Contexto.Set(Of Layout_Impressao_Campos)().RemoveRange(Contexto.Set(Of Layout_Impressao_Campos)().Where(Function(C) C.Ordem_Layout_Impressao = Ordem))
            Contexto.Set(Of Layout_Impressao_Linhas_Variaveis)().RemoveRange(Contexto.Set(Of Layout_Impressao_Linhas_Variaveis)().Where(Function(L) L.Ordem_Layout_Impressao = Ordem))
            For Each Campo As Layout_Impressao_Campos In Controlador_Campos.Lista
                Contexto.Set(Of Layout_Impressao_Campos)().Add(Copia(Campo, New Layout_Impressao_Campos With {.Ordem_Layout_Impressao = Ordem}))
            Next
            For Each Linha_Variavel As Layout_Impressao_Linhas_Variaveis In Controlador_Linhas_Variaveis.Lista
                Contexto.Set(Of Layout_Impressao_Linhas_Variaveis)().Add(Copia(Linha_Variavel, New Layout_Impressao_Linhas_Variaveis With {.Ordem_Layout_Impressao = Ordem}))
            Next
            Contexto.SaveChanges()
        End Using
        Pesquisa_Layout(Ordem)
    End Sub

    ''' <summary>Deletes the layout with its fields, lines and label line fonts.</summary>
    Public Overrides Sub Apagar_Linha()
        Dim Ordem = If(Linha Is Nothing, 0, Linha.Ordem)
        If Ordem > 0 Then
            Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                Contexto.Set(Of Layout_Impressao_Campos)().RemoveRange(Contexto.Set(Of Layout_Impressao_Campos)().Where(Function(C) C.Ordem_Layout_Impressao = Ordem))
                Contexto.Set(Of Layout_Impressao_Linhas_Variaveis)().RemoveRange(Contexto.Set(Of Layout_Impressao_Linhas_Variaveis)().Where(Function(L) L.Ordem_Layout_Impressao = Ordem))
                Contexto.Set(Of Layout_Impressao_Linhas_Etiqueta)().RemoveRange(Contexto.Set(Of Layout_Impressao_Linhas_Etiqueta)().Where(Function(L) L.Ordem_Layout_Impressao = Ordem))
                Contexto.SaveChanges()
            End Using
        End If
        MyBase.Apagar_Linha()
    End Sub

    ''' <summary>The layouts of the kinds ticked in Controlador_Filtro whose name contains the text (all of them for an empty text), by name.</summary>
    Public Overloads Sub Pesquisar(Texto As String) Implements IClasse_Dados_Busca_Simples.Pesquisar
        Dim Procurado = If(Texto, "").Trim()
        Executa_Pesquisa(Controlador_Filtro.Aplicar(Contexto_Lista.Set(Of Layout_Impressao)()).
                         Where(Function(L) Procurado = "" OrElse L.Nome.Contains(Procurado)).
                         OrderBy(Function(L) L.Nome), 1)
    End Sub

    ''' <summary>The layouts of the kinds ticked in Controlador_Filtro, by name.</summary>
    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Return Controlador_Filtro.Aplicar(Contexto_Pesquisa.Set(Of Layout_Impressao)()).OrderBy(Function(L) L.Nome)
    End Function

#End Region

#Region "Campos"

    ''' <summary>Offers the groups of fields of the kind of layout chosen (by its code).</summary>
    Public Sub Verifica_Visibilidade_Campos(Tipo_Layout As String)
        _Lista_Grupos_Campos = Listas_Campos_Disponiveis.Grupos(Tipo_Pelo_Codigo(Tipo_Layout))
        Envia_Propriedade_Alterada("Lista_Grupos_Campos")
        Envia_Propriedade_Alterada("Exibir_Tamanho_Etiqueta")
    End Sub

    ''' <summary>Lists the fields of one group (Grupo: the group's name) of the kind of layout chosen.</summary>
    Public Sub Altera_Lista_Selecionada(Tipo_Layout As String, Grupo As String)
        Opcoes.Lista_Campos_Selecionada = Listas_Campos_Disponiveis.Campos(Tipo_Pelo_Codigo(Tipo_Layout), Grupo)
        Opcoes.Campo_Selecionado = Nothing
    End Sub

    ''' <summary>The field of that name among the ones the kind of layout offers (Nothing when it offers none).</summary>
    Public Function Retorna_Classe(Tipo As Enum_Tipos_Layout, Campo_Nome As String) As Classe_Item_Layout
        Return Listas_Campos_Disponiveis.Campos(Tipo).FirstOrDefault(Function(C) C.Campo_Nome = Campo_Nome)
    End Function

    ''' <summary>A dot-matrix layout prints in the printer's font, shown in Courier New; the others in Segoe UI.</summary>
    Public Sub Atualizar_Formato_Layout()
        Opcoes.Formato_Matricial = Linha IsNot Nothing AndAlso Linha.Formato_Layout = "M"
        Opcoes.Fonte_Selecionada = If(Opcoes.Formato_Matricial, "Courier New", "Segoe UI")
    End Sub

    ''' <summary>
    ''' Keeps the fields across a change between dot-matrix and graphic format: their text takes
    ''' the font of the new format.
    ''' </summary>
    Public Sub Alterar_Campos_Layout()
        Atualizar_Formato_Layout()
        Dim Fonte = If(Opcoes.Formato_Matricial, If(Opcoes.Fonte_Selecionada_Matricial, ""), Opcoes.Fonte_Selecionada)
        For Each Campo As Layout_Impressao_Campos In Controlador_Campos.Lista
            If CStr(Campo.Tipo_Campo) = CStr(Ex_Enumeradores.Ler_Codigo(Tipos_Campo.Texto)) OrElse
               CStr(Campo.Tipo_Campo) = CStr(Ex_Enumeradores.Ler_Codigo(Tipos_Campo.Campo_Banco)) Then
                Campo.Fonte = Fonte
            End If
        Next
    End Sub

    ''' <summary>
    ''' A label made from a standard model may only carry the fields the model's standard layout
    ''' prints; another field raises Campo_Incorreto.
    ''' </summary>
    Public Sub Validar_Campo_Layout_Original(Campo As Classe_Item_Layout, Modelo_Etiqueta As String)
        If Campo Is Nothing OrElse String.IsNullOrWhiteSpace(Campo.Campo_Banco) Then Exit Sub
        Dim Modelo = Modelo_Etiqueta
        Dim Campo_Banco = Campo.Campo_Banco
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Ordem_Original = (From L In Contexto.Set(Of Layout_Impressao)() Where L.Padrao AndAlso L.Modelo_Etiqueta = Modelo Select L.Ordem).FirstOrDefault()
            If Ordem_Original = 0 Then Exit Sub
            If Not Contexto.Set(Of Layout_Impressao_Campos)().Any(Function(C) C.Ordem_Layout_Impressao = Ordem_Original AndAlso C.Campo_Banco = Campo_Banco) Then
                Throw New Campo_Incorreto(Campo.Campo_Nome, "O campo '" & Campo.Campo_Nome & "' não faz parte do layout original deste modelo de etiqueta.")
            End If
        End Using
    End Sub

    ''' <summary>Thermal label printing is a module licensed separately (a confirmed "Label" licence).</summary>
    Public Function Possui_Licenca_Label() As Boolean
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Return Contexto.Set(Of Licencas)().Where(Function(L) L.Licenca_Tipo = "Label").ToList().
                Any(Function(L) Servidor_Licencas.Confirmar(L.Licenca_Serie, L.Licenca_Tipo, L.Licenca_Numero))
        End Using
    End Function

#End Region

#Region "Arquivo"

    ''' <summary>Writes the layout, its fields and its lines to an XML file.</summary>
    Public Sub Exportar_Arquivo(Caminho As String)
        Valida_Campos_Obrigatorios()
        Dim Raiz = Elemento("Layout_Impressao", Linha)
        Raiz.Add(New XElement("Campos", From C As Layout_Impressao_Campos In Controlador_Campos.Lista Select Elemento("Campo", C)))
        Raiz.Add(New XElement("Linhas_Variaveis", From L As Layout_Impressao_Linhas_Variaveis In Controlador_Linhas_Variaveis.Lista Select Elemento("Linha", L)))
        Raiz.Save(Caminho)
    End Sub

    ''' <summary>
    ''' Reads a layout written by Exportar_Arquivo as a new layout. Tipo_Layout, when given, is the
    ''' kind the file must hold.
    ''' </summary>
    Public Sub Importa_Arquivo(Caminho As String, Tipo_Layout As String)
        Dim Raiz = XElement.Load(Caminho)
        If Raiz.Name.LocalName <> "Layout_Impressao" Then Throw New Exception("O arquivo não contém um layout.")
        Dim Lido As New Layout_Impressao
        Preenche(Raiz, Lido)
        If Not String.IsNullOrWhiteSpace(Tipo_Layout) AndAlso If(Lido.Tipo_Layout, "").Trim() <> Tipo_Layout.Trim() Then
            Throw New Exception("O arquivo não contém um layout do tipo escolhido.")
        End If

        Nova_Linha()
        Copia(Lido, Linha)
        Linha.Ativo = True
        Linha.Padrao = False
        For Each E In Raiz.Elements("Campos").Elements()
            Dim Campo As New Layout_Impressao_Campos
            Preenche(E, Campo)
            Controlador_Campos.Lista.Add(Campo)
        Next
        For Each E In Raiz.Elements("Linhas_Variaveis").Elements()
            Dim Linha_Variavel As New Layout_Impressao_Linhas_Variaveis
            Preenche(E, Linha_Variavel)
            Controlador_Linhas_Variaveis.Lista.Add(Linha_Variavel)
        Next
        Atualizar_Formato_Layout()
    End Sub

    ''' <summary>
    ''' Reads a layout file of any kind as a new layout. A thermal label layout (Formato_Folha "T")
    ''' needs the Label module: without its licence the layout is dropped and Licensa_InvalidaException raised.
    ''' </summary>
    Public Function Importar_Arquivo(Caminho As String) As Task
        Importa_Arquivo(Caminho, "")
        If Linha.Formato_Folha = "T" AndAlso Not Possui_Licenca_Label() Then
            Limpa_Dados(False)
            Throw New S9_Excecao.Excecoes.Gerais.Licensa_InvalidaException("O módulo Label é necessário para importar layouts de etiquetas térmicas.")
        End If
        Return Task.CompletedTask
    End Function

    ''' <summary>
    ''' Reads a layout file of the earlier version as a new layout, 20 mm higher and wider, so the
    ''' fields can be placed and the layout resized afterwards.
    ''' </summary>
    Public Sub Importa_Arquivo_Shop8(Caminho As String)
        Importa_Arquivo(Caminho, "")
        Linha.Altura_Grid += 20
        Linha.Largura_Grid += 20
    End Sub

    Private Shared Function Propriedades(Tipo As Type) As IEnumerable(Of PropertyInfo)
        Return From P In Tipo.GetProperties()
               Where P.CanRead AndAlso P.CanWrite AndAlso P.Name <> "Ordem" AndAlso P.Name <> "Ordem_Layout_Impressao" AndAlso
                     (P.PropertyType.IsPrimitive OrElse P.PropertyType Is GetType(String) OrElse P.PropertyType Is GetType(Decimal))
    End Function

    Private Shared Function Elemento(Nome As String, Origem As Object) As XElement
        Return New XElement(Nome, From P In Propriedades(Origem.GetType())
                                  Let Valor = P.GetValue(Origem, Nothing)
                                  Where Valor IsNot Nothing
                                  Select New XAttribute(P.Name, Convert.ToString(Valor, Globalization.CultureInfo.InvariantCulture)))
    End Function

    Private Shared Sub Preenche(Origem As XElement, Destino As Object)
        For Each P In Propriedades(Destino.GetType())
            Dim Atributo = Origem.Attribute(P.Name)
            If Atributo IsNot Nothing Then P.SetValue(Destino, Convert.ChangeType(Atributo.Value, P.PropertyType, Globalization.CultureInfo.InvariantCulture), Nothing)
        Next
    End Sub

    Private Shared Function Copia(Of T)(Origem As T, Destino As T) As T
        For Each P In Propriedades(GetType(T))
            P.SetValue(Destino, P.GetValue(Origem, Nothing), Nothing)
        Next
        Return Destino
    End Function

#End Region

End Class
