' Scheduling settings control that lets the user look up employee groups from a search field. The
' owning settings window must be assigned to Tela_Pai before the lookup icon is clicked, because
' the handler reaches the controller and the root and counting screens only through that
' reference. A click passes the field's current text to the group-detail selector and passes the
' field itself twice in the argument list.
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados
Imports JaltaRio_Classe_Dados

Public Class UC_Movimento_Ordem_Servico_Lancamento_Configuracoes_Agendamento

    ''' <summary>
    ''' Stays Nothing until the owning window assigns it. Every lookup click dereferences it.
    ''' </summary>
    Private _Tela_Pai As Tela_Movimento_Ordem_Servico_Lancamento_Configuracoes

    ''' <summary>
    ''' Plain pass-through to the backing field, with no validation and no change notification.
    ''' </summary>
    Public Property Tela_Pai As Tela_Movimento_Ordem_Servico_Lancamento_Configuracoes
        Get
            Return Me._Tela_Pai
        End Get
        Set(ByVal Value As Tela_Movimento_Ordem_Servico_Lancamento_Configuracoes)
            Me._Tela_Pai = Value
        End Set
    End Property
    ''' <summary>
    ''' Fires when the magnifier icon on the group search field is clicked.
    ''' </summary>
    Private Sub Grupo_Func_Busca_Clicou_Lupa(ByVal sender As Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Grupo_Func_Busca.Clicou_Lupa

        ' The search opens with the title "Grupos de Usuários - Busca" and uses the typed text as
        ' its starting value. The literal "Nome", an empty Thickness, the default border style and
        ' a zero value are passed as fixed options.
        Me.Tela_Pai.Controlador.Detalhe_Grupo_Funcionario.Selecionar(Me.Tela_Pai.Tela_Raiz_Configuracoes_OS,
                                                                      Me.Tela_Pai.Tela_Em_Si_Contagem_Configuracoes,
                                                                      "Grupos de Usuários - Busca",
                                                                      Me.Grupo_Func_Busca,
                                                                      Nothing,
                                                                      Me.Grupo_Func_Busca.Text,
                                                                      Nothing,
                                                                      Nothing,
                                                                      Nothing,
                                                                      "Nome",
                                                                      Nothing,
                                                                      Nothing,
                                                                      New Thickness(),
                                                                      Me.Grupo_Func_Busca,
                                                                      False,
                                                                      False,
                                                                      Ambiente.Estilo_Borda_Fundo_Modulos.Padrao,
                                                                      Nothing,
                                                                      0,
                                                                      True,
                                                                      True,
                                                                      True,
                                                                      "")
    End Sub
End Class
