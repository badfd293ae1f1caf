' Tracks the product or service typed into a search text box, resolving its code through
' Encontra_Produto and exposing the record, a display name and a type for data binding. Assigning
' Codigo is the central path: it normalizes the input and looks up the record. On an incomplete
' grade or edition code it keeps a partial record and puts the error message on the text box. It
' then copies the order values into the target object by reflection and raises PropertyChanged for
' four properties and then Linha_DetalheChanged. The advanced search, grade picker and edition
' picker all report back by assigning Codigo from their selection events. The non-generic subclass
' passes no target, so no reflection writes happen.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports JaltaRioControls
Imports JaltaRio_Funcoes.Ex_Enumeradores
Imports S9_Ambiente.Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Banco_Dados
Imports S9_Classes
Imports S9_Classes.Classe_Mensagens
Imports S9_Excecao.Excecoes
Imports S9_Excecao.Excecoes.Movimento
Imports S9_Funcoes.S9_Funcoes
Imports S9_Utilitarios_Dados
Imports S9_Utilitarios_Dados.Funcoes_Util_Dados

''' <summary>
''' Entidade_Alvo is the type of the object whose order, color-order and size-order properties
''' receive the values of the resolved record.
''' </summary>
Public Class Detalhe_Prod_Serv(Of Entidade_Alvo)
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Raised after the four PropertyChanged notifications, each time the record is cleared or
    ''' recomputed.
    ''' </summary>
    Public Event Linha_DetalheChanged()

    Private _Ignorar_Codigo_Incompleto_Edicao As Boolean = False
    ''' <summary>
    ''' When False, a lookup that returns a service is discarded as if nothing were found.
    ''' </summary>
    Private _Exibir_Servicos As Boolean = True

    Private _Nome_Estilo_Borda_Externa As String
    Private _Nome_Estilo_Expander_Busca As String

    ''' <summary>
    ''' Declared WithEvents so Tela_Selecao_Terminou_Pesquisa receives the result; the screen itself
    ''' is created lazily by Tela_Selecao.
    ''' </summary>
    Private WithEvents _Tela_Selecao As Tela_Busca_ProdServ_Avancada

    Private _Linha_Detalhe As Retorno_Encontra_Produto
    Public ReadOnly Property Linha_Detalhe() As Retorno_Encontra_Produto
        Get
            ' Lazily creates a blank record, so callers never see Nothing; code elsewhere resets
            ' _Linha_Detalhe to Nothing to mean "no selection".
            If _Linha_Detalhe Is Nothing Then _Linha_Detalhe = New Retorno_Encontra_Produto

            Return _Linha_Detalhe
        End Get
    End Property

    Private _Busca As JaltaRioTextBox

    Private _Alvo As Entidade_Alvo

    ''' <summary>
    ''' Resolved once in the constructor; it stays Nothing when Alvo is Nothing or its type has no
    ''' property of that name, and Codigo then skips the write.
    ''' </summary>
    Private _Campo_Ordem As System.Reflection.PropertyInfo
    Private _Campo_Ordem_Cor As System.Reflection.PropertyInfo
    Private _Campo_Ordem_Tamanho As System.Reflection.PropertyInfo

    Dim _Titulo_Tela_Selecao As String
    Private WithEvents _Busca_Produto_Grade As Tela_Busca_Produtos_Grade
    Private _Controle_Produto_Grade As Boolean = False

    Private WithEvents _Busca_Produto_Edicao As Tela_Busca_Produtos_Edicao
    Private _Controle_Produto_Edicao As Boolean = False

    Public Sub New(TextBox_Busca As JaltaRioTextBox, Campo_Ordem As String, Campo_Ordem_Cor As String, Campo_Ordem_Tamanho As String, Alvo As Entidade_Alvo, Nome_Estilo_Borda_Externa As String, Nome_Estilo_Expander_Busca As String, Optional Ignorar_Codigo_Incompleto_Edicao As Boolean = False, Optional Exibir_Servicos As Boolean = True)
        _Alvo = Alvo

        _Busca = TextBox_Busca

        _Nome_Estilo_Borda_Externa = Nome_Estilo_Borda_Externa
        _Nome_Estilo_Expander_Busca = Nome_Estilo_Expander_Busca

        _Ignorar_Codigo_Incompleto_Edicao = Ignorar_Codigo_Incompleto_Edicao
        _Exibir_Servicos = Exibir_Servicos

        ' With no target the three PropertyInfo fields stay Nothing, which disables every
        ' reflection write in Codigo.
        If _Alvo Is Nothing Then Exit Sub

        _Campo_Ordem = _Alvo.GetType.GetProperty(Campo_Ordem)
        _Campo_Ordem_Cor = _Alvo.GetType.GetProperty(Campo_Ordem_Cor)
        _Campo_Ordem_Tamanho = _Alvo.GetType.GetProperty(Campo_Ordem_Tamanho)

    End Sub
    ''' <summary>
    ''' Clears the selection and notifies bindings, but unlike assigning an empty Codigo it leaves
    ''' the text box error message as it was.
    ''' </summary>
    Public Sub Inicializar()
        _Linha_Detalhe = Nothing

        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Codigo"))
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Linha_Detalhe"))
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Nome_Completo"))
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Tipo"))

        RaiseEvent Linha_DetalheChanged()
    End Sub

#Region "Busca Avançada"
    Private ReadOnly Property Tela_Selecao As Tela_Busca_ProdServ_Avancada
        Get
            If _Tela_Selecao Is Nothing Then
                ' Built on first use of this property; Controlador_Filtros,
                ' Controlador_Filtros_Avancado and Titulo_Tela_Selecao also trigger creation.
                _Tela_Selecao = New Tela_Busca_ProdServ_Avancada(Tipo_Busca_Avancada_Prod_Serv.Tudo, True, _Nome_Estilo_Borda_Externa, _Nome_Estilo_Expander_Busca, "", False, New UC_Texto_Adicional_Busca_Avancada_2, True)
            End If

            Return _Tela_Selecao
        End Get
    End Property

    Public ReadOnly Property Controlador_Filtros As Classe_ProdServ_Filtros
        Get
            Return Tela_Selecao.Controlador.Controlador_Filtro
        End Get
    End Property

    Public ReadOnly Property Controlador_Filtros_Avancado As Classe_ProdServ_Filtros_Avancados
        Get
            Return Tela_Selecao.Controlador.Controlador_Filtro_Busca_Avancada
        End Get
    End Property

    Public Property Codigo() As String
        Get
            Return Linha_Detalhe.Codigo
        End Get
        Set(value As String)
            value = Trim(value)
            ' An empty value discards the record first. If the fresh record's code is Nothing it
            ' becomes "0". In VB, Nothing = "" is True, so without that step clearing would exit
            ' below without notifying. With "0", "" differs and the clear proceeds.
            If value = "" Then _Linha_Detalhe = Nothing
            If Linha_Detalhe.Codigo Is Nothing Then _Linha_Detalhe.Codigo = "0"
            ' An unchanged code exits with no lookup and no events.
            If value = _Linha_Detalhe.Codigo Then Exit Property

            ' A numeric zero such as "000" is treated the same as an empty code.
            If IsNumeric(value) AndAlso Val(value) = 0 Then value = ""
            _Busca.Mensagem_Erro = ""
            _Linha_Detalhe = Nothing

            If value = "" Then
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Codigo"))
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Linha_Detalhe"))
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Nome_Completo"))
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Tipo"))

                RaiseEvent Linha_DetalheChanged()

                Exit Property
            End If

            Try
                _Linha_Detalhe = Funcoes_Util_Dados.Encontra_Produto(value, 0, _Ignorar_Codigo_Incompleto_Edicao, False, Nothing)

                ' Grade codes get the size and then the color appended, each padded to three
                ' digits. For example, code "123" with Tamanho 5 and Cor 12 becomes "123005012".
                If Linha_Detalhe.Tipo = Ler_Codigo(Tipos_Prod_Serv.Grade) Then _Linha_Detalhe.Codigo = Linha_Detalhe.Codigo & Right("000" & Linha_Detalhe.Tamanho, 3) & Right("000" & Linha_Detalhe.Cor, 3)

                ' Nulling the record makes the getter return a blank record, so the service is
                ' hidden from every bound property.
                If _Exibir_Servicos = False AndAlso Linha_Detalhe.Tipo = Ler_Codigo(Tipos_Prod_Serv.Servico) Then _Linha_Detalhe = Nothing
            Catch Ex As Codigo_Incompleto_Grade
                ' Keeps the typed code with the Grade type so that Busca_Grade, which checks that
                ' type, can still open the grade picker.
                _Busca.Mensagem_Erro = Ex.Message

                Linha_Detalhe.Codigo = value
                Linha_Detalhe.Tipo = Ler_Codigo(Tipos_Prod_Serv.Grade)
            Catch Ex As Codigo_Incompleto_Edicao
                ' Keeps the typed code with the Edicao type so that Busca_Edicao can open the
                ' edition picker.
                _Busca.Mensagem_Erro = Ex.Message

                Linha_Detalhe.Codigo = value
                Linha_Detalhe.Tipo = Ler_Codigo(Tipos_Prod_Serv.Edicao)
            Catch Ex As Exception
                ' Any other failure leaves the record blank, because _Linha_Detalhe was reset
                ' above and the failed call assigned nothing.
                _Busca.Mensagem_Erro = Ex.Message
            End Try

            ' These writes also run after a failed lookup, copying the blank record's order values
            ' into the target. Convert.ChangeType adapts each value to the target property's type.
            If Not _Campo_Ordem Is Nothing Then _Campo_Ordem.SetValue(_Alvo, Convert.ChangeType(Linha_Detalhe.Ordem, _Campo_Ordem.PropertyType))
            If Not _Campo_Ordem_Cor Is Nothing Then _Campo_Ordem_Cor.SetValue(_Alvo, Convert.ChangeType(Linha_Detalhe.Ordem_Cor, _Campo_Ordem_Cor.PropertyType))
            If Not _Campo_Ordem_Tamanho Is Nothing Then _Campo_Ordem_Tamanho.SetValue(_Alvo, Convert.ChangeType(Linha_Detalhe.Ordem_Tamanho, _Campo_Ordem_Tamanho.PropertyType))

            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Codigo"))
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Linha_Detalhe"))
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Nome_Completo"))
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Tipo"))

            RaiseEvent Linha_DetalheChanged()
        End Set
    End Property
    Public ReadOnly Property Nome_Completo As String
        Get
            ' An empty name means no existing record; the parenthesised suffix is added only when
            ' its parts are non-empty.
            If Not Linha_Detalhe.Existe Then Return ""

            If Linha_Detalhe.Tipo = Ler_Codigo(Tipos_Prod_Serv.Grade) And _Linha_Detalhe.Nome_Cor <> "" And _Linha_Detalhe.Nome_Tamanho <> "" Then
                ' For example, a grade named "Camisa" with color "Azul" and size "M" shows "Camisa
                ' (Azul - M)".
                Return _Linha_Detalhe.Nome & " (" & _Linha_Detalhe.Nome_Cor & " - " & _Linha_Detalhe.Nome_Tamanho & ")"
            ElseIf Linha_Detalhe.Tipo = Ler_Codigo(Tipos_Prod_Serv.Edicao) And _Linha_Detalhe.Nome_Edicao <> "" Then
                Return _Linha_Detalhe.Nome & " (" & _Linha_Detalhe.Nome_Edicao & ")"
            Else
                Return _Linha_Detalhe.Nome
            End If
        End Get
    End Property

    Public ReadOnly Property Tipo As String
        Get
            ' The bound type is blank unless the record exists; Busca_Grade and Busca_Edicao read
            ' Linha_Detalhe.Tipo directly instead.
            If Not Linha_Detalhe.Existe Then Return ""

            Return _Linha_Detalhe.Tipo
        End Get
    End Property

    Public Property Titulo_Tela_Selecao As String
        Get
            Return Tela_Selecao.Label_Titulo.Text
        End Get
        Set(value As String)
            Tela_Selecao.Label_Titulo.Text = value
        End Set
    End Property
    Public Sub Selecionar(Container As Grid, Container_Desabilitar As Grid, Titulo_Janela As String, Retorno_Foco As Control, Optional Texto_Inicial As String = "", Optional Padding_Raiz As Thickness = Nothing, Optional Retorno_Foco_Cancelamento As Control = Nothing)
        Tela_Selecao.Label_Titulo.Text = Titulo_Janela

        Tela_Selecao.Abrir_Selecao(Container, Container_Desabilitar, Retorno_Foco, Texto_Inicial, Padding_Raiz, Retorno_Foco_Cancelamento, False, True, True, 0)
    End Sub

    Private Sub Tela_Selecao_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As S9_Classes.Linha_Pesquisa_Avancada_Prod_Serv) Handles _Tela_Selecao.Terminou_Pesquisa
        ' Cancelling clears the current selection through the normal Codigo path.
        If Cancelado Then Codigo = "" : Exit Sub

        Codigo = Entidade_Selecionada.Linha_Banco_Dados.Codigo
    End Sub
#End Region

#Region "Busca Produto Grade"
    Public Sub Busca_Grade(Container As Grid, Container_Desabilitar As Grid, Retorno_Foco As Control, Optional Retorno_Foco_Cancelamento As Control = Nothing, Optional Borda As Estilo_Borda_Fundo_Modulos = Estilo_Borda_Fundo_Modulos.Padrao)
        ' Pushes the text box's pending text through its binding into Codigo before the type
        ' check. The code typed but not yet committed is resolved first, and a binding on
        ' TextProperty must exist.
        _Busca.GetBindingExpression(TextBox.TextProperty).UpdateSource()
        If Linha_Detalhe.Tipo = Ler_Codigo(Tipos_Prod_Serv.Grade) Then
            ' The picker receives the current code, which for an incomplete grade code is the text
            ' as typed.
            _Busca_Produto_Grade = New Tela_Busca_Produtos_Grade(Container, Container_Desabilitar, Retorno_Foco, Codigo, Retorno_Foco_Cancelamento, Borda)
        Else
            _Busca.Mensagem_Erro = "Este código não corresponde a um produto do tipo Grade"
        End If
    End Sub
    Private Sub _Busca_Produto_Grade_Selecionou_Grade(Grade_Selecionada As View_Prod_Serv_Grade) Handles _Busca_Produto_Grade.Selecionou_Grade
        ' The chosen grade code goes through the full lookup in Codigo.
        Codigo = Grade_Selecionada.Codigo
    End Sub
#End Region

#Region "Busca Produto Edição"
    Public Sub Busca_Edicao(Container As Grid, Container_Desabilitar As Grid, Retorno_Foco As Control, Optional Retorno_Foco_Cancelamento As Control = Nothing, Optional Borda As Estilo_Borda_Fundo_Modulos = Estilo_Borda_Fundo_Modulos.Padrao)
        _Busca.GetBindingExpression(TextBox.TextProperty).UpdateSource()
        If Linha_Detalhe.Tipo = Ler_Codigo(Tipos_Prod_Serv.Edicao) Then
            _Busca_Produto_Edicao = New Tela_Busca_Produtos_Edicao(Container, Container_Desabilitar, Retorno_Foco, Codigo, Retorno_Foco_Cancelamento, Borda)
        Else
            _Busca.Mensagem_Erro = "Este código não corresponde a um produto do tipo Edição"
        End If
    End Sub
    Private Sub _Busca_Produto_Edicao_Selecionou_Edicao(Edicao_Selecionada As View_Prod_Serv_Edicao) Handles _Busca_Produto_Edicao.Selecionou_Edicao
        ' The edition's code is appended to the current code, normally the incomplete base code
        ' kept by the Codigo_Incompleto_Edicao branch. For example, "456" and "02" give "45602",
        ' which is then looked up.
        Codigo = _Linha_Detalhe.Codigo & Edicao_Selecionada.Codigo
    End Sub
#End Region

End Class

''' <summary>
''' Non-generic form for screens with no target object; Padrao_Vazio only fills the type parameter.
''' </summary>
Public Class Detalhe_Prod_Serv
    Inherits Detalhe_Prod_Serv(Of Detalhe_Prod_Serv.Padrao_Vazio)

    Public Class Padrao_Vazio
    End Class

    Public Sub New(TextBox_Buscar As JaltaRioTextBox, Nome_Estilo_Borda_Externa As String, Nome_Estilo_Expander_Busca As String, Optional Ignorar_Codigo_Incompleto_Edicao As Boolean = False, Optional Exibir_Servicos As Boolean = True)
        ' Passing Nothing as the target makes the base constructor exit before using the empty
        ' property names.
        MyBase.New(TextBox_Buscar, "", "", "", Nothing, Nome_Estilo_Borda_Externa, Nome_Estilo_Expander_Busca, Ignorar_Codigo_Incompleto_Edicao, Exibir_Servicos)

    End Sub


End Class
