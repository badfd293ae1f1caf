Imports System.Windows
Imports System.Windows.Controls
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' Opens the search of carnê layouts described by Busca over Tela_Raiz and hands the layouts chosen to
''' Selecionou_Entidade. A new selection replaces the listeners of the one before.
''' </summary>
Public Class Busca_Basico_Carne

    Public Shared Event Selecionou_Entidade(Entidades_Selecionadas As List(Of Layout_Impressao))

    ''' <summary>Mostrar_Chanfro is not used: the search panel has no header corners.</summary>
    Public Shared Sub Iniciar_Selecao(Of Busca As {Classe_Busca_Basico_Carne, New})(Tela_Em_Si As UIElement,
                                                                              Tela_Raiz As Panel,
                                                                              Selecao_Multipla As Boolean,
                                                                              Mostrar_Chanfro As Boolean,
                                                                              Permitir_Visoes As Boolean,
                                                                              Mostrar_Botao_Selecionar As Boolean,
                                                                              Permitir_Filtro_Inteligente As Boolean)
        Selecionou_EntidadeEvent = Nothing
        Dim Definicao As New Busca
        Dim Tela = New Tela_Busca_Basicos(Of Layout_Impressao, Layout_Impressao)(Tela_Raiz, Tela_Em_Si, Definicao.Titulo,
                                                                                 Det:=Definicao.Filtro,
                                                                                 Coluna_Ordenar:=Definicao.Campos,
                                                                                 Colunas_Visiveis:=Definicao.Colunas_Visiveis,
                                                                                 Selecao_Multipla:=Selecao_Multipla,
                                                                                 Permitir_Visoes:=Permitir_Visoes,
                                                                                 Mostrar_Botao_Selecionar:=Mostrar_Botao_Selecionar,
                                                                                 Permitir_Filtro_Inteligente:=Permitir_Filtro_Inteligente,
                                                                                 Detalhar:=S9DbContext.Modelo_Base.Padrao)
        AddHandler Tela.Selecionou_Entidade, Sub(Entidades) RaiseEvent Selecionou_Entidade(Entidades)
    End Sub

End Class
