Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados
Imports JaltaRio_Classe_Dados

''' <summary>
''' Report of the internal messages: one message (printed from the messages screen), or the messages sent in a
''' period of which the employee chosen (else anyone) keeps a copy in the folder chosen (else any), the urgent ones
''' only when asked. Pesquisa_Mensagens reads them and raises Pesquisa_Concluida; Abrir_Relatorios prints them.
''' </summary>
Public Class Classe_Mensagens_Relatorio
    Inherits Classe_Relatorio_Periodo

    Public Const Todas As String = "Todas"

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    ''' <summary>The employee whose messages are printed (none: everyone's).</summary>
    Public ReadOnly Property Detalhe_Funcionario As New Detalhes_Sub_Tabela(Of Funcionarios)(S9DbContext.Conexao, "Codigo", "Apelido", "Ordem")

    ''' <summary>The folders offered (Todas and the basic folders, filled by Adiciona_Pasta_Mensagens) and the one chosen.</summary>
    Public ReadOnly Property Lista_Pastas As New List(Of String)
    Public Property Pasta As String = Todas

    ''' <summary>Only the urgent messages.</summary>
    Public Property Somente_Urgentes As Boolean

    ''' <summary>The messages read by the last search.</summary>
    Public Property Linhas As New List(Of Object)

    Private _Uma_Mensagem As Boolean

    ''' <summary>Offers Todas and the basic folders of the messages.</summary>
    Public Sub Adiciona_Pasta_Mensagens()
        Lista_Pastas.Clear()
        Lista_Pastas.Add(Todas)
        For Each Basica As Classe_Mensagens.Pastas_Basicas_Mensagem In [Enum].GetValues(GetType(Classe_Mensagens.Pastas_Basicas_Mensagem))
            Dim Nome = Classe_Mensagens.Nome_Pasta(Basica)
            If Not Lista_Pastas.Contains(Nome) Then Lista_Pastas.Add(Nome)
        Next
        Envia_Propriedade_Alterada("Lista_Pastas")
    End Sub

    ''' <summary>
    ''' Reads the message Ordem_Mensagem (Uma_Mensagem) or, after the period is checked, the messages chosen;
    ''' Pesquisa_Concluida tells the end (or the error of the reading).
    ''' </summary>
    Public Sub Pesquisa_Mensagens(Uma_Mensagem As Boolean, Ordem_Mensagem As Integer)
        _Uma_Mensagem = Uma_Mensagem
        If Not Uma_Mensagem Then
            If Not Data_Inicial.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Inicial", "O campo 'Data Inicial' deve ser preenchido.")
            If Not Data_Final.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Final", "O campo 'Data Final' deve ser preenchido.")
            If Data_Final.Value.Date < Data_Inicial.Value.Date Then Throw New Campo_Incorreto("Data Inicial", "A data inicial não pode ser posterior à data final.")
        End If
        Dim Erro As Exception = Nothing
        Try
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Consulta = Contexto.Set(Of View_Mensagens)().Include("View_Mensagens_Funcionarios").AsNoTracking()
                If Uma_Mensagem Then
                    Consulta = Consulta.Where(Function(M) M.Ordem = Ordem_Mensagem)
                Else
                    Dim Inicio = Data_Inicial.Value.Date, Ate = Data_Final.Value.Date.AddDays(1)
                    Dim Funcionario = CInt(Val(If(Detalhe_Funcionario.Valor_Salvar, 0)))
                    Dim Nome_Pasta = If(Pasta = Todas, "", If(Pasta, ""))
                    Consulta = Consulta.Where(Function(M) M.Data_Envio >= Inicio AndAlso M.Data_Envio < Ate)
                    If Funcionario <> 0 OrElse Nome_Pasta <> "" Then
                        Consulta = Consulta.Where(Function(M) M.View_Mensagens_Funcionarios.Any(Function(C) (Funcionario = 0 OrElse C.Ordem_Funcionario = Funcionario) AndAlso
                                                                                                        (Nome_Pasta = "" OrElse C.Pasta = Nome_Pasta)))
                    End If
                    If Somente_Urgentes Then Consulta = Consulta.Where(Function(M) M.Urgente)
                End If
                Dim Mensagens = Consulta.OrderBy(Function(M) M.Data_Envio).ToList()
                Dim Ordens = Mensagens.Select(Function(M) M.Ordem_Funcionario).Distinct().ToList()
                Dim Apelidos = Contexto.Set(Of Funcionarios)().Where(Function(F) Ordens.Contains(F.Ordem)).ToDictionary(Function(F) F.Ordem, Function(F) F.Apelido)
                Linhas = Mensagens.Select(Function(M) CObj(Linha_Relatorio(M, Apelidos))).ToList()
            End Using
        Catch ex As Exception
            Erro = ex
        End Try
        Dim Args As New Pesquisa_ConcluidaEventArgs(Linhas.Count, Linhas, Erro)
        RaiseEvent Pesquisa_Concluida(Me, Args)
        If Erro IsNot Nothing AndAlso Not Args.Handled Then Throw Erro
    End Sub

    ''' <summary>The printed line of a message: date, sender, recipients (the copies not kept by the sender), subject, urgency and text.</summary>
    Private Shared Function Linha_Relatorio(M As View_Mensagens, Apelidos As Dictionary(Of Integer, String)) As Object
        Dim Remetente As String = Nothing
        Apelidos.TryGetValue(M.Ordem_Funcionario, Remetente)
        Dim Destinatarios = String.Join(", ", M.View_Mensagens_Funcionarios.Where(Function(C) C.Ordem_Funcionario <> M.Ordem_Funcionario).
                                                Select(Function(C) If(C.Apelido_Funcionario, C.Apelido)).Where(Function(A) Not String.IsNullOrEmpty(A)).Distinct())
        Return New With {.Data_Envio = M.Data_Envio, .Remetente = If(Remetente, ""), .Destinatarios = Destinatarios, .Assunto = M.Assunto,
                         .Urgente = If(M.Urgente, "Sim", ""), .Texto = Texto_Simples(M.Texto_RTF)}
    End Function

    ''' <summary>The plain text of a message written in RTF (a text that is not RTF is kept as it is).</summary>
    Public Shared Function Texto_Simples(Texto_RTF As String) As String
        If String.IsNullOrEmpty(Texto_RTF) OrElse Not Texto_RTF.TrimStart().StartsWith("{\rtf") Then Return If(Texto_RTF, "")
        Using Leitor As New System.Windows.Forms.RichTextBox
            Leitor.Rtf = Texto_RTF
            Return Leitor.Text
        End Using
    End Function

    ''' <summary>Prints the messages read.</summary>
    Public Sub Abrir_Relatorios()
        Dim Layout As New Modelo_Relatorio(If(_Uma_Mensagem, "Mensagem", "Mensagens"))
        Layout.Coluna("Data_Envio", "Envio", "dd/MM/yyyy HH:mm").Coluna("Remetente", "De").Coluna("Destinatarios", "Para").Coluna("Assunto", "Assunto").Coluna("Urgente", "Urgente").Coluna("Texto", "Mensagem")
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        If Not _Uma_Mensagem Then
            Layout.Cabecalho.Add(New Campo_Relatorio("Período") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        End If
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class
