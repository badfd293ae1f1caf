Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Permissao
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the balances of the cash registers (a Corporate report): what each active register of
''' the branch chosen in Detalhe_Filial (of every branch when none) holds now, in money, card slips,
''' cheques and vouchers, as a withdrawal reads it (Classe_Sangria_Caixa_v2).
''' </summary>
Public Class Classe_Saldo_Caixa_Relatorio
    Inherits JaltaRio_Classe_Dados.BindableBase
    Implements IClasse_Aviso

    Public Event Pesquisa_Concluida As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventHandler

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    ''' <summary>The registers read by the last search, in code order.</summary>
    Public Property Linhas As New List(Of Linha_Saldo_Caixa)

    ''' <summary>
    ''' Reads the balance of each register of the filter; Pesquisa_Concluida follows (with the error,
    ''' if any). Refused (Relatorio_Exclusivo_Corporate) unless the licence grants the Corporate edition.
    ''' </summary>
    Public Sub Pesquisar_Saldo_Caixas()
        If Not Ambiente.Seguranca.Habilita_Corporate Then Throw New Relatorio_Exclusivo_Corporate()
        Dim Erro As Exception = Nothing
        Try
            Dim Filial = CInt(If(Detalhe_Filial.Valor_Salvar, 0))
            Dim Registros As List(Of Caixas)
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Registros = Contexto.Set(Of Caixas)().AsNoTracking().
                    Where(Function(C) (Filial = 0 OrElse C.Ordem_Filial = Filial) AndAlso Not C.Inativo).
                    OrderBy(Function(C) C.Codigo).ToList()
            End Using
            Linhas = Registros.Select(Function(C)
                                          Dim Saldo As New Classe_Sangria_Caixa_v2(C.Ordem)
                                          Return New Linha_Saldo_Caixa With {.Codigo = C.Codigo, .Nome = C.Nome, .Dinheiro = Saldo.Valor_Disponivel,
                                                                             .Cartoes = Saldo.Valor_Cartoes, .Cheques = Saldo.Valor_Cheques, .Vales = Saldo.Valor_Vales}
                                      End Function).ToList()
            Envia_Propriedade_Alterada(NameOf(Linhas))
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs(Linhas.Count, Linhas, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>The cash balances notice of the notices board: the balances read again (off the screen's thread), none outside the Corporate edition.</summary>
    Public Function Atualizar_Aviso() As Task Implements IClasse_Aviso.Atualizar_Aviso
        Return Task.Run(Sub() If Ambiente.Seguranca.Habilita_Corporate Then Pesquisar_Saldo_Caixas())
    End Function

    Public ReadOnly Property Quantidade_Aviso As Integer Implements IClasse_Aviso.Quantidade_Aviso
        Get
            Return Linhas.Count
        End Get
    End Property

    Public Function Modelo() As Modelo_Relatorio
        Dim Layout As New Modelo_Relatorio("Saldos dos Caixas")
        Layout.Coluna("Codigo", "Código").Coluna("Nome", "Caixa").Coluna("Dinheiro", "Dinheiro", "N2", True).Coluna("Cartoes", "Cartões", "N2", True).
            Coluna("Cheques", "Cheques", "N2", True).Coluna("Vales", "Vales", "N2", True).Coluna("Total", "Total", "N2", True)
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Cabecalho.Add(New Campo_Relatorio("Data") With {.Text = Date.Now.ToString("dd/MM/yyyy HH:mm")})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Return Layout
    End Function

    ''' <summary>Opens the report of the registers read by Pesquisar_Saldo_Caixas.</summary>
    Public Sub Abrir_Relatorio_Saldos_Caixas()
        Relatorio.Abrir(Linhas, Modelo())
    End Sub

End Class
