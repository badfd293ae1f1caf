Imports System.Threading.Tasks
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Writes the fiscal parameters of this installation for a branch (Parametros_Fiscal) and puts them in use: the branch
''' and its state, and what the installation issues with (see the derived classes).
''' </summary>
Public MustInherit Class Classe_Fiscal_Grava_Config_Filial_Base
    Inherits JaltaRio_Classe_Dados.BindableBase

    Private _Detalhe_Filial As Detalhes_Sub_Tabela(Of Filiais)

    Private _Estado As Estados

    ''' <summary>The state (UF) of the installation, shown in the screen's state box.</summary>
    Public Property Estado As Estados
        Get
            Return _Estado
        End Get
        Set(value As Estados)
            SetProperty(_Estado, value)
        End Set
    End Property

    ''' <summary>The branch of the installation.</summary>
    Public ReadOnly Property Detalhe_Filial As Detalhes_Sub_Tabela(Of Filiais)
        Get
            If _Detalhe_Filial Is Nothing Then
                _Detalhe_Filial = New Detalhes_Sub_Tabela(Of Filiais)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")
                AddHandler _Detalhe_Filial.Valor_SalvarChanged, Sub()
                                                                    Envia_Propriedade_Alterada("Pega_Codigo_String")
                                                                    Envia_Propriedade_Alterada("Filial_Nome")
                                                                End Sub
            End If
            Return _Detalhe_Filial
        End Get
    End Property

    ''' <summary>The code of the branch as typed (the branch field of the screen).</summary>
    Public Property Pega_Codigo_String As String
        Get
            Return If(Detalhe_Filial.Valor_Chave Is Nothing, "", Detalhe_Filial.Valor_Chave.ToString())
        End Get
        Set(value As String)
            Detalhe_Filial.Valor_Chave = value
            Envia_Propriedade_Alterada("Pega_Codigo_String")
            Envia_Propriedade_Alterada("Filial_Nome")
        End Set
    End Property

    ''' <summary>The name of the branch chosen.</summary>
    Public ReadOnly Property Filial_Nome As String
        Get
            Return If(Detalhe_Filial.Valor_Detalhe Is Nothing, "", Detalhe_Filial.Valor_Detalhe.ToString())
        End Get
    End Property

    ''' <summary>The parameters written by Gravar_Parâmetros.</summary>
    Public Property Parametros As Parametros_Fiscal

    ''' <summary>The row of the parameters as this kind of installation fills it.</summary>
    Protected MustOverride Sub Preencher(Linha As Parametros_Fiscal)

    ''' <summary>Checks the branch, writes the parameters and makes them the installation's.</summary>
    Public Function Gravar_Parâmetros() As Task
        Dim Ordem_Filial As Integer = CInt(Val(If(Detalhe_Filial.Valor_Salvar, 0)))
        If Ordem_Filial = 0 Then Throw New Campo_Obrigatorio_Branco("Filial", "Informe a filial.")
        Dim UF As String = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Estado))
        Return Task.Run(Sub()
                            Dim Linha As New Parametros_Fiscal With {.Ordem_Filial = Ordem_Filial, .Estado = UF}
                            Preencher(Linha)
                            Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                                Contexto.Set(Of Parametros_Fiscal)().Add(Linha)
                                Contexto.SaveChanges()
                            End Using
                            Parametros = Linha
                            Ambiente.Fiscal.Geral.Instancia.Ordem_Parametros_Fiscal = Linha.Ordem
                            Ambiente.Fiscal.Geral.Instancia.Somente_Cadastro = Linha.Somente_Cadastro
                            Ambiente.Fiscal.Geral.Instancia.Estado = UF
                        End Sub)
    End Function

End Class
