Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The vehicles of an own-fleet freight (View_Transporte_Proprio rows of Ordem_Frete): Pesquisar lists
''' them, Nova_Linha/Acha1 start or read one, Gravar_Linha_Proprio checks and writes it with its
''' driver (Responsavel).
''' </summary>
Public Class Classe_Transporte_Proprio
    Inherits S9Classe_Dados(Of View_Transporte_Proprio)

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
        Inicia_Lista_Editavel()
    End Sub

    Private _Responsavel As Detalhes_Sub_Tabela(Of Funcionarios)

    ''' <summary>The employee who drives the vehicle (View_Transporte_Proprio.Ordem_Responsavel).</summary>
    Public ReadOnly Property Responsavel As Detalhes_Sub_Tabela(Of Funcionarios)
        Get
            If _Responsavel Is Nothing Then _Responsavel = New Detalhes_Sub_Tabela(Of Funcionarios)(Conexao, "Codigo", "Nome", "Ordem")
            Return _Responsavel
        End Get
    End Property

    ''' <summary>Lists the vehicles of the freight Ordem_Frete (none for 0), dropping unsaved changes of the list.</summary>
    Public Overloads Sub Pesquisar(Ordem_Frete As Integer)
        Cancela_Alteracoes()
        Inicia_Lista_Editavel()
        If Ordem_Frete = 0 Then Exit Sub
        For Each Veiculo In Contexto_Lista.Set(Of View_Transporte_Proprio)().Where(Function(V) V.Ordem_Frete = Ordem_Frete).OrderBy(Function(V) V.Nome).ToList()
            Lista.Add(Veiculo)
        Next
    End Sub

    ''' <summary>A new vehicle with no driver.</summary>
    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Responsavel.Valor_Salvar = Nothing
        Envia_Propriedade_Alterada("Responsavel")
    End Sub

    ''' <summary>Reads the vehicle Ordem with its driver.</summary>
    Public Overloads Function Acha1(Ordem As Integer) As Boolean
        If Not Acha1(Function(V) V.Ordem = Ordem, Nothing, True) Then Return False
        Responsavel.Valor_Salvar = If(Linha.Ordem_Responsavel = 0, Nothing, CObj(Linha.Ordem_Responsavel))
        Envia_Propriedade_Alterada("Responsavel")
        Return True
    End Function

    ''' <summary>
    ''' Throws Campo_Obrigatorio_Branco without a name or plate, Campo_Incorreto for a plate of
    ''' another vehicle or a plate state that is not one; then writes the vehicle with its driver.
    ''' </summary>
    Public Sub Gravar_Linha_Proprio()
        If String.IsNullOrWhiteSpace(Linha.Nome) Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Nome")
        If String.IsNullOrWhiteSpace(Linha.Placa) Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Placa")
        Linha.Placa = Linha.Placa.Trim().ToUpper()
        If Not String.IsNullOrWhiteSpace(Linha.Placa_UF) AndAlso Not Classe_Frete.Estados_Brasil.Contains(Linha.Placa_UF.Trim().ToUpper()) Then
            Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("UF Placa", "A UF da placa não é válida.")
        End If
        Dim Placa = Linha.Placa
        Dim Ordem_Atual = Linha.Ordem
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            If Contexto.Set(Of View_Transporte_Proprio)().Any(Function(V) V.Placa = Placa AndAlso V.Ordem <> Ordem_Atual) Then
                Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("Placa", "A placa " & Placa & " já está cadastrada em outro veículo.")
            End If
        End Using
        Linha.Ordem_Responsavel = If(Responsavel.Valor_Salvar Is Nothing, 0, CInt(Responsavel.Valor_Salvar))
        Gravar_Linha()
    End Sub

End Class
