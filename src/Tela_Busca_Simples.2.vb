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

    ''' <summary>The text of the last search that found nothing: while the search box still holds it, the recent
    ''' items are looked up in its place (Pesquisar_Recentes).</summary>
    Private _Texto_Nao_Localizado As String

    ''' <summary>
    ''' Searches through the controller: Proxima / Anterior page through the last search, otherwise a new search
    ''' for the text starts on its first page. The wait indicator covers the results until Conclui_Pesquisar
    ''' handles the end of the search; a search asked while one runs is ignored. A new search that finds nothing
    ''' looks up the recent items, unless Ignorar_Recentes (a search for a recent item itself).
    ''' </summary>
    Protected Overridable Sub Pesquisar(Optional Texto_Buscar As String = "", Optional Proxima As Boolean = False, Optional Anterior As Boolean = False, Optional Ignorar_Recentes As Boolean = False)
        If _Executando Then Exit Sub
        _Executando = True

        Call Ocultar_Tela_Sem_Registro()
        Call Exibir_Espera_Circular_Grid_Busca()

        If Quantidade_Pagina_Grid > 0 Then _Controlador.Qtde_Por_Pagina = Quantidade_Pagina_Grid

        If Proxima Then
            _Controlador.Proxima_Pagina()
        ElseIf Anterior Then
            _Controlador.Pagina_Anterior()
        Else
            _Controlador.Pesquisar(Texto_Buscar)

            If Not Ignorar_Recentes AndAlso Not _Controlador_Recentes Is Nothing AndAlso Not _Controlador.Lista_Tem_Registros Then
                _Texto_Nao_Localizado = Texto_Buscar
                Call Pesquisar_Recentes()
            End If
        End If
    End Sub

End Class
