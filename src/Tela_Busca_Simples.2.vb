Imports System.ComponentModel
Imports System.Windows.Controls
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports JaltaRioControls
Imports S9_Classes
Imports S9_Excecao
Imports S9_Classe_Dados.ExcecoesClasse_Dados

''' <summary>
''' Explicit values keep each member's number unchanged if members are reordered.
''' </summary>
Public Enum Tipo_Tela
    Fixo = 0
    Normal = 1
End Enum

''' <summary>
''' Members are named after the Entidade and Entidade_Pesquisa type parameters of
''' Tela_Busca_Simples.
''' </summary>
Public Enum Localizacoes_PK
    Entidade = 0
    Entidade_Pesquisa = 1
End Enum

Partial Public Class Tela_Busca_Simples(Of Tipo_Contexto As S9DbContext,
                                    Entidade As {New, BindableBase, INotifyPropertyChanged},
                                    Entidade_Pesquisa As {Class, New},
                                    Classe_Dados As {S9Classe_Dados(Of Entidade), IClasse_Dados_Busca_Simples},
                                    Tipo_Tela_Edicao As {UserControl, ITela_Edicao_Local, New})
    Inherits Tela_Busca_Simples
    Implements INotifyPropertyChanged,
                    ITela_Busca_Simples_Controlador(Of Classe_Dados, Entidade)

End Class
