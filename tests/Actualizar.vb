' Actualizar: el recálculo del mes y sus seis pestañas.
<Collection("Formularios")>
Public Class Actualizar

    ''' <summary>
    ''' xUnit builds a new instance of this class for every Fact, so ReiniciarBD runs before each
    ''' test. Every test therefore starts from the same data, and the exact codes, names and amounts
    ''' the tests expect depend on that.
    ''' </summary>
    Public Sub New()
        ReiniciarBD()
    End Sub

    ''' <summary>
    ''' The form gets user 1 before it is shown. The installation is picked afterwards by setting
    ''' the combo's text, which is also how the LISBOA test switches installation later.
    ''' </summary>
    Friend Shared Function Abrir(Optional Instalacion As String = "OVIEDO") As Trabajadores
        Dim Ventana As New Trabajadores
        Ventana.EstablecerUsuario(1)
        Ventana.Show()
        CType(Campo(Ventana, "cbo_Instalacion"), ComboBox).Text = Instalacion
        Return Ventana
    End Function

    ''' <summary>
    ''' Each row that is not the new-row placeholder becomes its cell values joined by "|", with a
    ''' null cell written as an empty string. For example, cells 1001, null and 35 give "1001||35",
    ''' so a whole row can be checked with one string.
    ''' </summary>
    Friend Shared Function Filas(Ventana As Form, Rejilla As String) As List(Of String)
        Dim Grid = CType(Campo(Ventana, Rejilla), DataGridView)
        Return Grid.Rows.Cast(Of DataGridViewRow)().Where(Function(f) Not f.IsNewRow).
            Select(Function(f) String.Join("|", f.Cells.Cast(Of DataGridViewCell)().Select(Function(c) If(c.Value, "").ToString()))).ToList()
    End Function

    ''' <summary>
    ''' Rows are keyed by the value of their first cell. ToDictionary throws on a repeated code or a
    ''' null first cell, so only use this on grids with one row per worker; Grid_Extra repeats 1002
    ''' and is never passed here.
    ''' </summary>
    Friend Shared Function Colores(Ventana As Form, Rejilla As String) As Dictionary(Of String, String)
        Dim Grid = CType(Campo(Ventana, Rejilla), DataGridView)
        Return Grid.Rows.Cast(Of DataGridViewRow)().Where(Function(f) Not f.IsNewRow).
            ToDictionary(Function(f) f.Cells(0).Value.ToString(), Function(f) f.DefaultCellStyle.BackColor.Name)
    End Function

    <Fact>
    Public Sub ActualizarLlenaLasSeisPestañasYRepetirloNoDuplica()
        Dim Ventana = Abrir()
        Pulsar(Ventana, "cmd_Actualizar_Click")
        Dim Envio = Filas(Ventana, "Grid_Datos")
        ' Substring(0, 5) keeps only the code and its separator, so only the order is checked. The
        ' rows come sorted by name, so FERNANDEZ, GARCIA and MENENDEZ give 1002, 1001, 1003. Every
        ' row must be at least five characters long.
        Assert.Equal({"1002|", "1001|", "1003|"}, Envio.Select(Function(f) f.Substring(0, 5)).ToArray())
        ' 89,74 is 35 hours over a 39-hour week (35 / 39 = 0.8974), written with a decimal comma.
        Assert.Contains("|GARCIA LOPEZ, MARIA|76,92|35|89,74|", Envio(1))
        Assert.EndsWith("|Anterior", Envio(2))
        Assert.Equal({"Red", "Yellow"}, {Colores(Ventana, "Grid_Datos")("1001"), Colores(Ventana, "Grid_Datos")("1003")})
        ' The columns follow CargarGridPactados: code, name, AADD, PADEL, CURSOS, PT, FORMADOR,
        ' REGULARIZACION. The expected total for 1003 is read from the table instead of written
        ' out, so it only matches while all of 1003's rows in that table fall in this month and
        ' are PADEL.
        Assert.Equal({"1001|GARCIA LOPEZ, MARIA|60|0|0|0|0|14", "1003|MENENDEZ ALVAREZ, LUCIA|0|" & Valor("SELECT sum(total) FROM cuadro_promedios_detalle WHERE codigo_productor = '1003'").ToString() & "|0|0|0|0"},
                     Filas(Ventana, "grid_PreciosPactados").Select(Function(f) f.TrimEnd("|"c)).ToArray())
        Assert.Equal("Red", Colores(Ventana, "grid_PreciosPactados")("1003"))
        Assert.NotEqual("Red", Colores(Ventana, "grid_PreciosPactados")("1001"))
        Assert.Equal(2, Filas(Ventana, "grid_DiasTrabajados").Count)
        ' Grid_Extra is expected to list 1002 twice, which is why Colores is not used on it.
        Assert.Equal({"1001|GARCIA LOPEZ, MARIA|5|1,50|22,50|89,74|187 - HORA EXTRA FORMADOR", "1002|FERNANDEZ DIAZ, JUAN|5|2,00|20,00|100|188 - HORA EXTRA ADD", "1002|FERNANDEZ DIAZ, JUAN|5|2,00|20,00|100|188 - HORA EXTRA ADD"}, Filas(Ventana, "Grid_Extra"))
        Assert.Equal({"1001|GARCIA LOPEZ, MARIA|4,5", "1002|FERNANDEZ DIAZ, JUAN|4"}, Filas(Ventana, "Grid_Nocturnidad"))
        Assert.Equal({"1002|FERNANDEZ DIAZ, JUAN|4|15|0|60|100", "1001|GARCIA LOPEZ, MARIA|8|5|40|0|89,74"}, Filas(Ventana, "gridFestivos"))
        ' La semana de vacaciones de 1002 cuenta con su promedio (39 h) y la de las horas extra con 4 h.
        Assert.Equal(39D, CDec(Valor("SELECT horas_contrato FROM trabajador_horas_semanales WHERE codigo_productor = 1002 AND fecha_inicio = date_trunc('week', date_trunc('month', now())) + interval '7 days'")))
        ' horas_extra comes from the TRABAJADOR3 durations divided by 60, so 4 means 240 minutes
        ' of sessions as third worker across the month's weeks.
        Assert.Equal(4D, CDec(Valor("SELECT sum(horas_extra) FROM trabajador_horas_semanales WHERE codigo_productor = 1002")))

        ' The six grids are captured, Actualizar is pressed again and the grids are compared. The
        ' weekly rebuild deletes the month's weeks of the installation before inserting, so a
        ' second run must give the same rows.
        Dim Pestañas = {"Grid_Datos", "grid_PreciosPactados", "grid_DiasTrabajados", "Grid_Extra", "Grid_Nocturnidad", "gridFestivos"}
        Dim Antes = Pestañas.Select(Function(g) Filas(Ventana, g)).ToList()
        Pulsar(Ventana, "cmd_Actualizar_Click")
        Assert.Equal(Antes, Pestañas.Select(Function(g) Filas(Ventana, g)).ToList())
        ' count(*) comes back from PostgreSQL as bigint, so the expected value is a Long. A boxed
        ' Integer 3 would not equal it.
        Assert.Equal(3L, Valor("SELECT count(*) FROM trabajadores_envio_unico WHERE fecha >= date_trunc('month', now())"))
        Ventana.Close()
    End Sub

    <Fact>
    Public Sub UnaPropuestaSeQuedaVerdeYNoSeDuplica()
        Dim Ventana = Abrir()
        Pulsar(Ventana, "cmd_Actualizar_Click")
        ' Setting a proposal number on 1001 between two runs checks that the second Actualizar
        ' keeps three rows and shows that worker in green.
        Sql("UPDATE trabajadores_envio_unico SET numpropuesta = 1 WHERE codigo_trabajador = '1001' AND fecha >= date_trunc('month', now())")
        Pulsar(Ventana, "cmd_Actualizar_Click")
        Assert.Equal(3, Filas(Ventana, "Grid_Datos").Count)
        Assert.Equal("Green", Colores(Ventana, "Grid_Datos")("1001"))
        Ventana.Close()
    End Sub

    <Fact>
    Public Sub UnaInstalacionPortuguesaNoCambiaNada()
        Dim Ventana = Abrir()
        Pulsar(Ventana, "cmd_Actualizar_Click")
        Dim Antes = Filas(Ventana, "Grid_Datos")
        ' The combo is switched to a Portuguese installation on the same window, and the grid from
        ' the OVIEDO run must stay exactly as it was.
        CType(Campo(Ventana, "cbo_Instalacion"), ComboBox).Text = "LISBOA"
        Pulsar(Ventana, "cmd_Actualizar_Click")
        Assert.Equal(Antes, Filas(Ventana, "Grid_Datos"))
        Ventana.Close()
    End Sub

    <Fact>
    Public Sub LaMediaSemanalSeAjustaAlContrato()
        ' 1004 trabaja cinco días (un contrato de una semana): toma las horas de su contrato.
        Sql("INSERT INTO trabajador (trabajador_id, codigo_productor, codigo_productor_a3, nombre, nif, centro_id, activo) VALUES (104, '1004', '1004', 'PRUEBA, CORTO', '66666666Q', 5, 1);
             INSERT INTO trabajador_laboral SELECT 104, 104, '1004', 5, l, l + interval '4 days', 20, 1, 1, 1 FROM (SELECT date_trunc('week', date_trunc('month', now())) + interval '7 days' l) x;
             INSERT INTO planificacion_sala (fecha, actividad_id, duracion, trabajador1_id) SELECT l + d * interval '1 day', 1, 180, 104 FROM (SELECT date_trunc('week', date_trunc('month', now())) + interval '7 days' l) x, generate_series(0, 4) d;
             UPDATE planificacion_sala SET duracion = 465 WHERE trabajador1_id = 102")
        Dim Ventana = Abrir()
        Pulsar(Ventana, "cmd_Actualizar_Click")
        ' Column 0 holds the worker code and column 6 the percentage. For 1004, 20 contract hours
        ' over 39 gives 0.5128, shown as 51,28.
        Dim Porcentajes = Filas(Ventana, "Grid_Datos").ToDictionary(Function(f) f.Split("|"c)(0), Function(f) f.Split("|"c)(6))
        Assert.Equal("51,28", Porcentajes("1004"))   ' 20 h de contrato sobre 39
        Assert.Equal("100", Porcentajes("1002"))     ' 38,8 h de media (la semana de vacaciones, 39): a 0,24 de la jornada completa, toma las 39 del contrato
        Assert.Equal("89,74", Porcentajes("1001"))   ' 35 h: lejos de la jornada completa, se queda
        Ventana.Close()
    End Sub

    <Fact>
    Public Sub LaPestañaDePreciosPactadosSeColoreaDeNuevo()
        Dim Ventana = Abrir()
        Pulsar(Ventana, "cmd_Actualizar_Click")
        Dim Grid = CType(Campo(Ventana, "grid_PreciosPactados"), DataGridView)
        ' Every row is painted white first, so any red seen afterwards can only come from the tab
        ' handler.
        For Each Fila As DataGridViewRow In Grid.Rows
            Fila.DefaultCellStyle.BackColor = Color.White
        Next
        Dim Pestañas = CType(Campo(Ventana, "TabControl1"), TabControl)
        ' SelectedIndex is set before the handler is called, so the handler sees tab 1 as
        ' selected, matching the page and index passed in the event arguments.
        Pestañas.SelectedIndex = 1
        Llamar(Ventana, "TabControl1_Selected", Pestañas, New TabControlEventArgs(Pestañas.TabPages(1), 1, TabControlAction.Selected))
        Assert.Equal("Red", Colores(Ventana, "grid_PreciosPactados")("1003"))
        Ventana.Close()
    End Sub

    <Fact>
    Public Sub ElBotonDelGestorDeHorariosSoloRehaceLasSemanas()
        Dim Ventana = Abrir()
        Pulsar(Ventana, "cmd_Actualizar_Click")
        ' 480 minutes is 8 hours, so a week with five sessions as TRABAJADOR1 rebuilds to 40
        ' contract hours. The proposal stays at 35 and the grid is unchanged, which shows this
        ' button only touches the weekly table.
        Sql("UPDATE planificacion_sala SET duracion = 480 WHERE trabajador1_id = 101")
        Dim Envio = Filas(Ventana, "Grid_Datos")
        Pulsar(Ventana, "cmd_ActualizardeGestor_Click")
        Assert.Equal(40D, CDec(Valor("SELECT max(horas_contrato) FROM trabajador_horas_semanales WHERE codigo_productor = 1001")))
        Assert.Equal(35D, CDec(Valor("SELECT horas_propuesta FROM trabajadores_envio_unico WHERE codigo_trabajador = '1001' AND fecha >= date_trunc('month', now())")))
        Assert.Equal(Envio, Filas(Ventana, "Grid_Datos"))
        Ventana.Close()
    End Sub

    <Fact>
    Public Sub UnErteRehaceElContratoDelTrabajador()
        Dim Ventana = Abrir()
        Pulsar(Ventana, "cmd_Actualizar_Click")
        ' The ERF incidence covers the 3rd to the 10th of the month, so the new contract start is
        ' Primero.AddDays(10), the 11th. string_agg joins every row with ';', so CDate only
        ' succeeds if there is exactly one contract row for 1002.
        Sql("INSERT INTO libra.rh_incidencias_lg SELECT '1002', m + interval '2 days', m + interval '9 days', 'ERF' FROM (SELECT date_trunc('month', now()) m) x")
        Dim Primero As New Date(Now.Year, Now.Month, 1)
        Llamar(Ventana, "AnadirERTE", Primero, Primero.AddMonths(1).AddDays(-1))
        ' El contrato de 1002 empieza de nuevo el día siguiente al fin del ERTE.
        Assert.Equal(Primero.AddDays(10), CDate(Valor("SELECT string_agg(fecha_alta::text, ';') FROM horarios.trabajador_contrato_libra WHERE codigo_trabajador = '1002'")))
        Ventana.Close()
    End Sub

    <Fact>
    Public Sub LasBajasDelMesSeCasanConSuTrabajador()
        ' 1002 tiene dos bajas en el mes; 1001, que va antes, ninguna: la última de 1002 es la suya.
        Sql("INSERT INTO libra.rh_trabajador_alta_baja SELECT '1002', date_trunc('month', now()) + d, 'B' FROM (VALUES (interval '4 days'), (interval '19 days')) b(d)")
        Dim Ventana = Abrir()
        Llamar(Ventana, "CrearTablaAltaBajaContratosLibra")
        Assert.Equal(1L, Valor("SELECT count(*) FROM horarios.trabajador_contrato_libra WHERE codigo_trabajador = '1002' AND fecha_baja = date_trunc('month', now()) + interval '19 days'"))
        Ventana.Close()
    End Sub

    <Fact>
    Public Sub ElDesgloseDeVacacionesSoloRehaceSuMes()
        ' Three detail rows are placed in next month before the breakdown of the current month
        ' runs. The count of three afterwards shows those rows are left alone.
        Sql("INSERT INTO horarios.trabajador_vacacion_detalle SELECT 102, date_trunc('month', now()) + interval '1 month' + d * interval '1 day' FROM generate_series(0, 2) d")
        Modulo("AccesoBD", "DesGloseVacaciones", "= 5", Format(Now, "MMyyyy"))
        Assert.Equal(3L, Valor("SELECT count(*) FROM horarios.trabajador_vacacion_detalle WHERE fecha >= date_trunc('month', now()) + interval '1 month'"))
        ' La semana de vacaciones de 1002, día a día.
        Assert.Equal(5L, Valor("SELECT count(*) FROM horarios.trabajador_vacacion_detalle WHERE fecha < date_trunc('month', now()) + interval '1 month'"))
    End Sub

    <Fact>
    Public Sub LaReduccionDeJornadaSaleDelErteDelEmpleado()
        Dim Dia As New Date(Now.Year, Now.Month, 10)
        ' Without unemployment rows the reduction is 100. The inserted row starts on the 1st with
        ' no end date, so the 10th falls inside it and gives 50.
        Assert.Equal(100.0, Modulo("Funciones", "ObtenerPorcentajeReduccionAct", Dia, "1002"))
        Sql("INSERT INTO employees VALUES (1, '1002'); INSERT INTO unemployment VALUES (1, 50, date_trunc('month', now()), NULL)")
        Assert.Equal(50.0, Modulo("Funciones", "ObtenerPorcentajeReduccionAct", Dia, "1002"))
    End Sub

    <Fact>
    Public Sub ElFiniquitoSoloAjustaLosContratosCortos()
        ' El jueves 15/01/2026 acaba un contrato de dos semanas, que no se ajusta, y otro de cuatro días.
        Assert.Equal(0.0, Modulo("Funciones", "ObtenerHorasFiniquito", 20.0, #1/1/2026#, #1/15/2026#, CByte(0)))
        Assert.Equal(23.75, Modulo("Funciones", "ObtenerHorasFiniquito", 20.0, #1/12/2026#, #1/15/2026#, CByte(0)))
    End Sub

    <Fact>
    Public Sub SinContratoLaFechaDeAltaEsLaDeSiempre()
        ' A code with no contract gets 1 January 1900 back.
        Assert.Equal(#1/1/1900#, Modulo("AccesoBD", "ObtenerFechaDeAlta", "9999"))
    End Sub

    <Fact>
    Public Sub ElPromedioDeVacacionesPactadasEmpiezaEnElUltimoContrato()
        Dim Primero As New Date(Now.Year, Now.Month, 1)
        Dim Ultimo = Primero.AddMonths(1).AddDays(-1)
        Sql("UPDATE trabajador SET id_form_h_pactadas = 8462159 WHERE trabajador_id = 102; INSERT INTO horarios.centro VALUES (5); INSERT INTO trabajador_actividad VALUES (102, 1, 0)")
        ' Sin vacaciones ni contrato anteriores no hay fecha desde la que contar: el promedio es 0.
        Modulo("PreciosPactados", "cuadroPreciosPactados_anadirVacaciones", 5, Primero, Ultimo)
        Assert.Equal(0D, CDec(Valor("SELECT total FROM cuadro_promedios_detalle WHERE trabajador_id = 102 AND actividad = 'PROMEDIO VACACIONES'")))
        Sql("INSERT INTO libra.rh_trabajador_contratos_horas (codigo_trabajador, fecha_contrato) VALUES ('1002', date_trunc('month', now()) - interval '60 days')")
        ' Vacaciones is declared as Object, so fechaInicioCalculo is resolved late-bound at run
        ' time. The expected start is the contract date inserted 60 days before the first of the
        ' month.
        Dim Vacaciones As Object = Modulo("PreciosPactados", "obtenerDatosdeTrabajadoresDeVacaciones", 5, Primero, Ultimo)
        Assert.Equal(Primero.AddDays(-60), Vacaciones(0).fechaInicioCalculo)
    End Sub
End Class
