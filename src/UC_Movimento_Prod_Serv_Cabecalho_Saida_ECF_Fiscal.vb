' Supplies the fiscal product header for the Saida_Fiscal screen when a fiscal printer is
' configured. It narrows the movement controller to its fiscal type and otherwise defers to its
' parent.
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Classe_Dados
Imports JaltaRioControls
Imports GrapeCity.ActiveReports
Imports S9_Ambiente
Imports System.Windows.Controls

Imports System.ComponentModel
''' <summary>
''' ECF variant of the fiscal sales header, used only for the Saida_Fiscal screen type. It reuses
''' the fiscal header's behaviour as is.
''' </summary>
Public Class UC_Movimento_Prod_Serv_Cabecalho_Saida_ECF_Fiscal
    Inherits UC_Movimento_Prod_Serv_Cabecalho_Saida_Fiscal

    Private Adicionando As Boolean = False

    ''' <summary>
    ''' Shadows rather than overrides, so callers holding a base-typed reference still get the base
    ''' property.
    ''' </summary>
    Public Shadows ReadOnly Property Controlador_Movimento As S9_Classes.Classe_Movimento_Saida_Tela_Saida_Fiscal
        Get
            ' CType throws if the base controller is not a
            ' Classe_Movimento_Saida_Tela_Saida_Fiscal.
            Return CType(MyBase.Controlador_Movimento, S9_Classes.Classe_Movimento_Saida_Tela_Saida_Fiscal)
        End Get
    End Property

    Public Sub New(ByVal Tela_Pai As Tela_Movimento_Saida,
                   ByVal Controlador_Configuracoes_Prod_Serv_Cabecalho As UC_Movimento_Prod_Serv_Cabecalho.Movimento_Prod_Serv_Cabecalho_Configuracoes,
                   ByVal Container_Raiz As Grid,
                   ByVal Container_Desabilitar As Grid)
        ' The base receives its containers from Tela_Pai, not from the Container_Raiz and
        ' Container_Desabilitar arguments.
        MyBase.New(Tela_Pai, Controlador_Configuracoes_Prod_Serv_Cabecalho, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si)
    End Sub

    ''' <summary>
    ''' Adds nothing to the base, which it simply awaits.
    ''' </summary>
    Protected Overrides Async Function Adicionar_Item() As Task
        Await MyBase.Adicionar_Item()
    End Function
End Class
