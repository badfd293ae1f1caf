Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Compromissos_Testes

    <Fact>
    Public Sub Compromisso_Exige_Assunto_E_Fim_Depois_Do_Inicio()
        Dim Inicio = New Date(2026, 3, 10, 9, 0, 0)
        Dim Sem_Assunto As New View_Compromissos With {.Hora_Inicial = Inicio, .Hora_Final = Inicio.AddHours(1)}
        Assert.Equal("Assunto", Assert.Throws(Of S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco)(Sub() Classe_Compromissos.Validar(Sem_Assunto)).Nome_Campo)

        Dim Invertido As New View_Compromissos With {.Assunto = "Visita", .Hora_Inicial = Inicio, .Hora_Final = Inicio}
        Assert.Equal("Data", Assert.Throws(Of S9_Excecao.Excecoes.Validacao.Campo_Incorreto)(Sub() Classe_Compromissos.Validar(Invertido)).Nome_Campo)
        Dim Sem_Fim As New View_Compromissos With {.Assunto = "Visita", .Hora_Inicial = Inicio}
        Assert.Equal("Data Final", Assert.Throws(Of S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco)(Sub() Classe_Compromissos.Validar(Sem_Fim)).Nome_Campo)

        Classe_Compromissos.Validar(New View_Compromissos With {.Assunto = "Visita", .Hora_Inicial = Inicio, .Hora_Final = Inicio.AddMinutes(30)})
    End Sub

    <Fact>
    Public Sub Calendario_Move_A_Hora_Sem_Mudar_O_Dia_E_Conta_Compromissos_Por_Dia()
        Dim Compromisso As New View_Compromissos With {.Hora_Inicial = New Date(2026, 3, 10, 9, 0, 0), .Hora_Final = New Date(2026, 3, 10, 10, 0, 0)}
        Compromisso.Hora_Inicial_TimeSpan = New TimeSpan(14, 30, 0)
        Assert.Equal(New Date(2026, 3, 10, 14, 30, 0), Compromisso.Hora_Inicial.Value)

        Dim Dias = Classe_Compromissos.Contar_Por_Dia({New Date(2026, 3, 10, 9, 0, 0), New Date(2026, 3, 10, 15, 0, 0), New Date(2026, 3, 12, 8, 0, 0), Nothing})
        Assert.Equal(2, Dias.Count)
        Assert.Equal(New Date(2026, 3, 10), CDate(CObj(Dias(0)).Data))
        Assert.Equal(2, CInt(CObj(Dias(0)).Soma))
        Assert.Equal(1, CInt(CObj(Dias(1)).Soma))
    End Sub

    <Fact>
    Public Sub Lembra_Os_Compromissos_Comecados_E_Nao_Terminados()
        Dim Agora = New Date(2026, 3, 10, 9, 15, 0)
        Dim Comecado As New View_Compromissos With {.Ordem = 1, .Hora_Inicial = Agora.AddMinutes(-15), .Hora_Final = Agora.AddMinutes(15)}
        Dim Na_Hora As New View_Compromissos With {.Ordem = 2, .Hora_Inicial = Agora, .Hora_Final = Agora.AddMinutes(30)}
        Dim Terminado As New View_Compromissos With {.Ordem = 3, .Hora_Inicial = Agora.AddHours(-1), .Hora_Final = Agora}
        Dim Depois As New View_Compromissos With {.Ordem = 4, .Hora_Inicial = Agora.AddMinutes(1), .Hora_Final = Agora.AddHours(1)}

        Dim Lembrar = Classe_Compromissos.A_Lembrar({Depois, Na_Hora, Terminado, Comecado}, Agora)

        Assert.Equal({1, 2}, Lembrar.Select(Function(C) C.Ordem))
    End Sub

    <Fact>
    Public Sub Compromisso_Repetido_Vem_Em_Cada_Data_Ate_A_Final_Para_Cada_Funcionario()
        Dim Inicio = New Date(2026, 1, 31, 9, 0, 0)
        Dim Compromisso As New View_Compromissos With {.Ordem = 40, .Ordem_Repeticao = 40, .Assunto = "Visita", .Ordem_Funcionario = 2, .Hora_Inicial = Inicio, .Hora_Final = Inicio.AddMinutes(90)}

        Assert.Equal({New Date(2026, 2, 28, 9, 0, 0), New Date(2026, 3, 31, 9, 0, 0)}, Classe_Compromissos.Datas_Repeticao(Inicio, "Mensalmente", #4/29/2026#))
        Assert.Equal(3, Classe_Compromissos.Datas_Repeticao(Inicio, "Semanalmente", #2/21/2026#).Count)
        Dim Datas = Classe_Compromissos.Datas_Repeticao(Inicio, "Diariamente", #2/2/2026#)
        Dim Copias = Classe_Compromissos.Copias(Compromisso, {5}, Datas)

        ' The employee's on the two later days, the other employee's on all three; all of the repetition, 90 minutes long.
        Assert.Equal({2, 2, 5, 5, 5}, Copias.Select(Function(C) C.Ordem_Funcionario))
        Assert.Equal({#1/31/2026#, #2/1/2026#, #2/2/2026#}, Copias.Where(Function(C) C.Ordem_Funcionario = 5).Select(Function(C) C.Hora_Inicial.Value.Date))
        Assert.All(Copias, Sub(C)
                               Assert.Equal(40, C.Ordem_Repeticao)
                               Assert.Equal("Visita", C.Assunto)
                               Assert.Equal(90.0, (C.Hora_Final.Value - C.Hora_Inicial.Value).TotalMinutes)
                           End Sub)

        Assert.Equal("Intervalo da Repetição", Assert.Throws(Of S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco)(Sub() Classe_Compromissos.Validar_Repeticao(Compromisso, Nothing, #3/1/2026#)).Nome_Campo)
        Assert.Equal("Data Final da Repetição", Assert.Throws(Of S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco)(Sub() Classe_Compromissos.Validar_Repeticao(Compromisso, "Diariamente", Nothing)).Nome_Campo)
        Assert.Equal("Data Final da Repetição", Assert.Throws(Of S9_Excecao.Excecoes.Validacao.Campo_Incorreto)(Sub() Classe_Compromissos.Validar_Repeticao(Compromisso, "Diariamente", Inicio)).Nome_Campo)
    End Sub

    <Fact>
    Public Sub Compromisso_Novo_Vem_Na_Meia_Hora_Do_Relogio_No_Dia_Mostrado()
        Dim Compromissos As Classe_Compromissos = Nothing
        Dim Antes = Date.Now
        Consultas_Traduzidas_Testes.Servidor(Sub()
                                                 Compromissos = New Classe_Compromissos With {.Data_Selecionada = #3/10/2026#}
                                                 Compromissos.Nova_Linha()
                                             End Sub)
        Dim Depois = Date.Now
        ' The half hour the clock showed when the appointment was made (before or after midnight) on the day shown.
        Dim Meia_Hora = Function(Relogio As Date) New Date(2026, 3, 10, Relogio.Hour, (Relogio.Minute \ 30) * 30, 0)

        Assert.Contains(Compromissos.Linha.Hora_Inicial.Value, {Meia_Hora(Antes), Meia_Hora(Depois)})
    End Sub

    ''' <summary>The editor's date boxes show the appointment's days; a day typed in "Data Inicial" moves it (its end too), one in "Data Final" its end, the hours kept.</summary>
    <Fact>
    Public Sub Dia_Digitado_Nas_Datas_Do_Editor_Move_O_Compromisso_Com_As_Horas()
        Dim Inicial = Campos_Ligados_Testes.Caminho("UC_Compromissos_Edicao", "Data_Inicial", "SelectedDate")
        Dim Final = Campos_Ligados_Testes.Caminho("UC_Compromissos_Edicao", "Data_Final", "SelectedDate")
        Consultas_Traduzidas_Testes.Servidor(Sub()
                                                 Dim Compromissos As New Classe_Compromissos With {.Data_Selecionada = #12/24/2026#}
                                                 Compromissos.Nova_Linha()
                                                 Compromissos.Linha.Hora_Inicial = #12/24/2026 9:00:00 AM#
                                                 Compromissos.Linha.Hora_Final = #12/24/2026 10:30:00 AM#
                                                 Assert.Equal(#12/24/2026#, Campos_Ligados_Testes.Ler(Compromissos, Inicial))
                                                 Campos_Ligados_Testes.Escrever(Compromissos, Inicial, #12/25/2026#)
                                                 Assert.Equal({#12/25/2026 9:00:00 AM#, #12/25/2026 10:30:00 AM#}, {Compromissos.Linha.Hora_Inicial.Value, Compromissos.Linha.Hora_Final.Value})
                                                 Campos_Ligados_Testes.Escrever(Compromissos, Final, #12/26/2026#)
                                                 Assert.Equal(#12/26/2026 10:30:00 AM#, Compromissos.Linha.Hora_Final.Value)
                                             End Sub)
    End Sub

    <Fact>
    Public Sub Calendario_Divide_A_Meia_Hora_Antes_O_Compromisso_E_A_Sobra_Depois()
        Dim Item As New View_Compromissos With {.Hora_Inicial = New Date(2026, 3, 10, 9, 10, 0), .Hora_Final = New Date(2026, 3, 10, 10, 40, 0)}
        Assert.Equal({"10*", "90*", "20*"}, S9_Telas.Compromissos.Converters.Calculo_Tamanho_Calendario.Calcular_Tamanhos(Item))
    End Sub

End Class
