' Lets the user build a list of branches for a multi-branch report. The Insert button opens a
' search screen over Filiais, and that screen's Selecionou_Entidade event passes the chosen
' entities to the parent screen's Controlador. The Remove button asks for confirmation and then
' removes each selected branch through the same Controlador by its Ordem. The parent screen is
' found by walking up the visual tree and is then cached. The Remove button is enabled or disabled
' from the Controlador's Controlador_Texto_Filial count after each change.
Imports System.ComponentModel
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports System.Windows
Imports System.Windows.Input
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

Public Class UC_Rel_Varias_Filiais_Geral
    Implements INotifyPropertyChanged

#Region "Variaveis"
    ''' <summary>
    ''' Declared WithEvents so the Handles clause on _Filiais_Selecionou_Entidade follows whatever
    ''' instance is stored here; each new search screen assigned in btnInserir_Click replaces the
    ''' previous one as the event source.
    ''' </summary>
    Dim WithEvents _Filiais As Tela_Busca_Basicos(Of Filiais, Filiais)
#End Region

#Region "Maquina Estados"
    Dim _Tela_Pai As Tela_Rel_Varias_Filiais

    ''' <summary>
    ''' Parent screen that owns the Controlador and the root and host elements every dialog here is
    ''' opened on.
    ''' </summary>
    Public Property Tela_Pai() As Tela_Rel_Varias_Filiais
        Get
            ' The lookup runs only while the cache is empty; if no such ancestor exists yet, the
            ' field stays Nothing and the next read searches again.
            If (_Tela_Pai Is Nothing) Then
                _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Rel_Varias_Filiais)(Me, Nothing)
            End If

            Return _Tela_Pai
        End Get
        Set(value As Tela_Rel_Varias_Filiais)
            _Tela_Pai = value
        End Set
    End Property
#End Region

#Region "Interface Gráfica"
    Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
#End Region

#Region "Botões"
    Private Sub btnInserir_Click(sender As Object, e As RoutedEventArgs) Handles btnInserir.Click

        Dim id As Object = Nothing, Texto As String = ""

        ' A fresh search screen is built on every click; the lambda limits the listed branches to
        ' those whose Ordem is greater than zero, which is also the key Remove_Filial later
        ' receives.
        _Filiais = New Tela_Busca_Basicos(Of Filiais, Filiais)(Tela_Pai.Tela_Raiz,
                                                               Tela_Pai.Tela_Em_Si,
                                                               "Filiais - Busca",
                                                               btnInserir,
                                                               Nothing, "", Nothing, Function(F) F.Ordem > 0, Nothing, "", Nothing, {300, 100}, New Thickness(200, 50, 200, 50),
                                                               btnInserir, True, False, Nothing, Nothing, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, 0, True, True, True, "", Nothing,
                                                               S9DbContext.Modelo_Base.Padrao, Nothing)
    End Sub

    Private Sub btnRemover_Click(sender As Object, e As RoutedEventArgs) Handles btnRemover.Click
        Dim Dialogo As Dialogo
        ' With nothing selected, only an informational dialog is shown and nothing is removed.
        If Text_Filiais.SelectedItems.Count = 0 Then
            Dialogo = New Dialogo(Tela_Pai.Tela_Raiz,
                                  Tela_Pai.Tela_Em_Si,
                                  "Remover",
                                  "Selecione ao menos uma filial para remover.",
                                  Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Auto_Break_Line,
                                  Nothing, Text_Filiais, False, "", True, False)
            Exit Sub
        End If

        ' The selection is copied now because the removal runs later in the dialog's completion
        ' handler; the list fixes which branches are removed, whatever the selection is by then.
        Dim Filiais_Selecionadas As New List(Of Filiais)

        Filiais_Selecionadas.AddRange(From F As Filiais In Text_Filiais.SelectedItems
                                      Select F)

        Dialogo = New Dialogo(_Tela_Pai.Tela_Raiz,
                              _Tela_Pai.Tela_Em_Si,
                              "Remover", "Deseja realmente remover a(s) filial(ais) selecionada(s)?",
                              {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Auto_Break_Line, Nothing, Me.btnInserir,
                              False, "", True, False)
        ' Runs once the confirmation dialog finishes; only the "Não" answer cancels, so any other
        ' result proceeds with removal.
        AddHandler Dialogo.Dialogo_Concluido, Sub(Dialogo_Mensagem As Dialogo,
                                                  Parametros As Dialogo_Concluido_EventArgs)

                                                  If Dialogo_Mensagem.Botao_Selecionado = "Não" Then
                                                      Exit Sub
                                                  End If

                                                  Try
                                                      ' Removals happen one by one; if one throws, the
                                                      ' branches already removed stay removed, the rest
                                                      ' are skipped and the message is shown. Remove is
                                                      ' disabled as soon as the Controlador's collection
                                                      ' becomes empty.
                                                      For i = 0 To Filiais_Selecionadas.Count - 1
                                                          Me._Tela_Pai.Controlador.Remove_Filial(Filiais_Selecionadas(i).Ordem)

                                                          If Me.Tela_Pai.Controlador.Controlador_Texto_Filial.Count = 0 Then
                                                              Me.btnRemover.IsEnabled = False
                                                          End If
                                                      Next
                                                  Catch ex As Exception
                                                      Dialogo.Exibir(_Tela_Pai.Tela_Raiz,
                                                                     _Tela_Pai.Tela_Em_Si,
                                                                     "Atenção", ex.Message, Nothing, Nothing, False, "",
                                                                     Tamanhos_Dialogo_Modal.Auto_Break_Line, Nothing, Me.btnRemover,
                                                                     Nothing, "", TextAlignment.Center, False, True, False)
                                                  End Try

                                              End Sub
    End Sub
#End Region

#Region "Ajudas"

    Private _Ajuda_Filiais As Ajuda_Filiais

    Private Sub B_Ajuda_Filiais_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Filiais.MouseUp
        ' A new help popup is created only when none exists or the previous one was closed, so
        ' clicking while it is open does nothing; the three handlers below follow the same rule
        ' for their own popups.
        If _Ajuda_Filiais Is Nothing OrElse _Ajuda_Filiais.Situacao = JaltaRioPopup_Situacao.Fechado Then

            _Ajuda_Filiais = New Ajuda_Filiais
            _Ajuda_Filiais.Mostrar(Me, B_Ajuda_Filiais, Nothing)

        End If
    End Sub
    Private _Ajuda_Estoque_Igual_Zero As Ajuda_Estoque_Igual_Zero

    Private Sub B_Ajuda_Estoque_Igual_Zero_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Estoque_Igual_Zero.MouseUp
        ' Same open-once rule as the branch help, kept in its own field so each popup is tracked
        ' separately.
        If _Ajuda_Estoque_Igual_Zero Is Nothing OrElse _Ajuda_Estoque_Igual_Zero.Situacao = JaltaRioPopup_Situacao.Fechado Then

            _Ajuda_Estoque_Igual_Zero = New Ajuda_Estoque_Igual_Zero
            _Ajuda_Estoque_Igual_Zero.Mostrar(Me, B_Ajuda_Estoque_Igual_Zero, Nothing)

        End If
    End Sub
    Private _Ajuda_Estoque_Menor_Zero As Ajuda_Estoque_Menor_Zero

    Private Sub B_Ajuda_Estoque_Menor_Zero_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Estoque_Menor_Zero.MouseUp
        ' Same open-once rule, tracked by its own field.
        If _Ajuda_Estoque_Menor_Zero Is Nothing OrElse _Ajuda_Estoque_Menor_Zero.Situacao = JaltaRioPopup_Situacao.Fechado Then

            _Ajuda_Estoque_Menor_Zero = New Ajuda_Estoque_Menor_Zero
            _Ajuda_Estoque_Menor_Zero.Mostrar(Me, B_Ajuda_Estoque_Menor_Zero, Nothing)

        End If
    End Sub
    Private _Ajuda_Estoque_Disponivel As Ajuda_Estoque_Disponivel

    Private Sub B_Ajuda_Estoque_Disponivel_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Estoque_Disponivel.MouseUp
        ' Same open-once rule, tracked by its own field.
        If _Ajuda_Estoque_Disponivel Is Nothing OrElse _Ajuda_Estoque_Disponivel.Situacao = JaltaRioPopup_Situacao.Fechado Then

            _Ajuda_Estoque_Disponivel = New Ajuda_Estoque_Disponivel
            _Ajuda_Estoque_Disponivel.Mostrar(Me, B_Ajuda_Estoque_Disponivel, Nothing)

        End If
    End Sub
#End Region

    ''' <summary>
    ''' Receives the branches chosen in the search screen; an empty choice changes nothing.
    ''' </summary>
    Private Sub _Filiais_Selecionou_Entidade(Entidades_Selecionada As List(Of Filiais)) Handles _Filiais.Selecionou_Entidade
        Dim Codigo As String = "", Texto As String = ""

        If Entidades_Selecionada.Count = 0 Then
            Exit Sub
        End If

        Try
            ' Errors from adding, such as those the Controlador raises, are shown in a dialog
            ' instead of propagating.
            Me.Tela_Pai.Controlador.Adiciona_Filiais(Entidades_Selecionada)
        Catch ex As Exception
            Dialogo.Exibir(_Tela_Pai.Tela_Raiz,
                           _Tela_Pai.Tela_Em_Si,
                           "Atenção", ex.Message, Nothing, Nothing, False, "",
                           Tamanhos_Dialogo_Modal.Auto_Break_Line, Nothing, Me.btnInserir,
                           Nothing, "", TextAlignment.Center, False, True, False)
        End Try

        ' Checked even after a failed add, so Remove is enabled whenever the Controlador holds any
        ' branch, including ones added earlier; it is never disabled here.
        If Tela_Pai.Controlador.Controlador_Texto_Filial.Count > 0 Then
            btnRemover.IsEnabled = True
        End If

    End Sub

    Private Sub UC_Rel_Varias_Filiais_Geral_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' The Static flag persists per instance, so the setup below runs only on the first Loaded
        ' event even if the control is unloaded and loaded again.
        Static Ja_Carregado As Boolean = False
        If Ja_Carregado = True Then
            Exit Sub
        Else
            Ja_Carregado = True
        End If

        ' Remove starts enabled only if the list already has a selection; later it is driven by
        ' the Controlador's count instead.
        If Text_Filiais.SelectedItems.Count = 0 Then
            btnRemover.IsEnabled = False
        Else
            btnRemover.IsEnabled = True
        End If
    End Sub
End Class
