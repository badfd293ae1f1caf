Imports System.Linq.Expressions
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Ambiente

''' <summary>
''' The basic register of table T opened on its own: Tela (the register) lists T's rows (code in
''' Campo_Chave up to Codigo_Maximo and Tamanho_Codigo digits, name in Campo_Detalhe) to add and edit
''' them; closing it hides the window. Used as a popup (Configurar_Popup), saving with a row selected
''' chooses that row: Selecionou_Entidade.
''' </summary>
Public Class Tela_Cadastro_Basicos(Of T As Class)
    Inherits Tela_Cadastro_Basicos

    Public Event Selecionou_Entidade(Entidade_Selecionada As T)

    Private ReadOnly _Tabela As Detalhes_Sub_Tabela(Of T)
    Private ReadOnly _Titulo As String
    Private ReadOnly _Tamanho_Nome As Integer
    Private ReadOnly _Tamanho_Codigo As Integer

    Public Sub New(Titulo As String, Tela As UserControl, Codigo_Maximo As Decimal,
                   Optional Campo_Chave As String = "Codigo",
                   Optional Campo_Detalhe As String = "Nome",
                   Optional Campo_Salvar As String = "Ordem",
                   Optional Filtro As Expression(Of Func(Of T, Boolean)) = Nothing,
                   Optional Tamanho_Nome As Integer = 25,
                   Optional Largura As Integer = 0,
                   Optional Tamanho_Codigo As Integer = 0)
        MyBase.New(Tela)
        _Titulo = Titulo
        _Tamanho_Nome = Tamanho_Nome
        _Tamanho_Codigo = Tamanho_Codigo
        _Tabela = New Detalhes_Sub_Tabela(Of T)(Ambiente.Banco_Dados.Conexao_Shop9, Campo_Chave, Campo_Detalhe, Campo_Salvar, Codigo_Maximo, Filtro)
        AddHandler _Tabela.Selecionar_Selecionou_Entidade, Sub() RaiseEvent Selecionou_Entidade(_Tabela.Linha_Detalhe)
        If Largura > 0 Then Tela.Width = Largura
        Tela.DataContext = _Tabela

        Dim Registro = TryCast(Tela, UC_Cadastro_Basico_Inativo)
        If Registro IsNot Nothing Then AddHandler Registro.Fechou, Sub() S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 250, 0, True)
        Carregar(False)
    End Sub

    ''' <summary>Makes the register a popup that chooses a row: saving with a row selected raises Selecionou_Entidade.</summary>
    Public Sub Configurar_Popup()
        Padding = New Thickness(100, 40, 100, 40)
        Carregar(True)
    End Sub

    Private Sub Carregar(Selecionar_Ao_Gravar As Boolean)
        Dim Registro = TryCast(Content, UC_Cadastro_Basico_Inativo)
        If Registro IsNot Nothing Then Registro.Carregar(_Tabela, _Titulo, _Tamanho_Nome, Selecionar_Ao_Gravar, _Tamanho_Codigo)
    End Sub

End Class
