' Customer swap control for exit movements that can stand for the commissioned party instead,
' using the system's editable label for captions, the search title and the filter key. For a
' customer, it also loads the default exit operation.
Imports S9_Ambiente

Public Class UC_Movimento_Troca_Cliente_Saida
    Inherits CustomerSwapControl

    Sub New(ByVal Tela_Pai As ITela_Movimento, Optional ByVal Representa_Comissionado As Boolean = False)
        MyBase.New(Tela_Pai, Representa_Comissionado)

        ' Kept for Configura_Filtro_Cliente and Titulo_Busca, which switch their text on it.
        Me._Representa_Comissionado = Representa_Comissionado

        If Representa_Comissionado = True Then
            Cab_Nome_Compl.Text = Ambiente.Sistema.Texto_Editavel_Comissionado
            Me.Label_Cli_For.Text = Ambiente.Sistema.Texto_Editavel_Comissionado
        End If
    End Sub

    Private _Representa_Comissionado As Boolean

    Protected Overrides Sub Configura_Filtro_Cliente()
        ' The filter key is the screen type code followed by the commissioned label or "Clientes",
        ' giving a different key for each screen type and party.
        Me._Tela_Busca_Cliente.Controlador.Criar_Controlador_Filtros(True, String.Concat(JaltaRio_Funcoes.Ler_Codigo(Me.Tela_Pai.Tipo_Tela).ToString(), If(Me._Representa_Comissionado = True, Ambiente.Sistema.Texto_Editavel_Comissionado, "Clientes")))
    End Sub

    Protected Overrides ReadOnly Property Titulo_Busca As String
        Get
            If Me._Representa_Comissionado = False Then
                Return "Clientes"
            Else
                Return Ambiente.Sistema.Texto_Editavel_Comissionado
            End If
        End Get
    End Property

    Protected Overrides Function Retorna_Operacao_Cli_For() As S9_Classe_Dados.Operacoes
        ' Zero means there is no default exit operation. Otherwise the matching row is returned,
        ' or Nothing when no Operacoes row has that Ordem.
        If Me.Cliente.Ordem_Operacao_Padrao_Saida <> 0 Then
            Using cont As S9_Classe_Dados.S9DbContext = S9_Classe_Dados.S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Return (From F In cont.Set(Of S9_Classe_Dados.Operacoes)() Where F.Ordem = Me.Cliente.Ordem_Operacao_Padrao_Saida).FirstOrDefault
            End Using
        Else
            Return Nothing
        End If
    End Function
End Class
