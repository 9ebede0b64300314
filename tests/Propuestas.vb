' Validar, Eliminar Propuesta y la ventana de detalle del Envío Único.
<Collection("Formularios")>
Public Class Propuestas

    ''' <summary>
    ''' xUnit builds a new instance for each Fact, so ReiniciarBD resets the database before every
    ''' test, and each test starts from the same seeded workers 1001, 1002 and 1003.
    ''' </summary>
    Public Sub New()
        ReiniciarBD()
    End Sub

    ''' <summary>
    ''' Ticks ENVIAR on the rows whose CODIGO_PRODUCTOR is listed and leaves every other row as it
    ''' is. It skips the new-row placeholder, whose empty cell would make ToString fail. Listed
    ''' codes with no row are ignored.
    ''' </summary>
    Private Shared Sub Marcar(Ventana As Trabajadores, ParamArray Codigos() As String)
        For Each Fila As DataGridViewRow In CType(Campo(Ventana, "Grid_Datos"), DataGridView).Rows
            If Not Fila.IsNewRow AndAlso Codigos.Contains(Fila.Cells("CODIGO_PRODUCTOR").Value.ToString()) Then Fila.Cells("ENVIAR").Value = True
        Next
    End Sub

    ''' <summary>
    ''' Reads the proposal number of one worker from the first day of the current month on. The
    ''' tests expect DBNull when the worker has no proposal.
    ''' </summary>
    Private Shared Function Propuesta(Codigo As String) As Object
        Return Valor("SELECT numpropuesta FROM trabajadores_envio_unico WHERE codigo_trabajador = '" & Codigo & "' AND fecha >= date_trunc('month', now())")
    End Function

    <Fact>
    Public Sub ValidarEnviaSoloLasFilasMarcadasSinPropuesta()
        ' Dlg.Mensajes keeps the shown messages in order, and the asserts compare that sequence.
        Using Dlg As New Dialogos
            Dim Ventana = Actualizar.Abrir()
            Pulsar(Ventana, "cmd_Actualizar_Click")
            ' Sending before any row is ticked must report "0 Horarios Validados", the first
            ' message asserted below.
            Pulsar(Ventana, "cmd_Enviar_Click")
            Marcar(Ventana, "1001", "1003")
            Pulsar(Ventana, "cmd_Enviar_Click")
            Assert.Equal({"0 Horarios Validados", "2 Horarios Validados"}, Dlg.Mensajes)
            ' Only the ticked rows get a proposal. 1001 gets number 1 with 35 hours and a send
            ' date, while 1002 was not ticked and stays null.
            Assert.Equal(1D, CDec(Propuesta("1001")))
            Assert.Equal(35D, CDec(Valor("SELECT horas_propuesta FROM trabajadores_envio_unico WHERE codigo_trabajador = '1001' AND numpropuesta = 1 AND fechaenvio IS NOT NULL")))
            Assert.IsType(Of DBNull)(Propuesta("1002"))
            ' Ya tienen propuesta: marcarlas otra vez no envía nada.
            Pulsar(Ventana, "cmd_Actualizar_Click")
            ' The grid is refreshed first so that it shows the new proposals. Rows that already
            ' have one are then skipped by Enviar.
            Marcar(Ventana, "1001", "1003")
            Pulsar(Ventana, "cmd_Enviar_Click")
            Assert.Equal("0 Horarios Validados", Dlg.Mensajes.Last())
            ' Colores maps each worker code to its row's colour name, and rows with a proposal
            ' show green.
            Dim Colores = Actualizar.Colores(Ventana, "Grid_Datos")
            Assert.Equal({"Green", "Green"}, {Colores("1001"), Colores("1003")})
            Ventana.Close()
        End Using
    End Sub

    <Fact>
    Public Sub EliminarPropuestaQuitaSoloLasPropuestasMarcadas()
        Using Dlg As New Dialogos
            Dim Ventana = Actualizar.Abrir()
            Pulsar(Ventana, "cmd_Actualizar_Click")
            Marcar(Ventana, "1001", "1003")
            Pulsar(Ventana, "cmd_Enviar_Click")
            ' The refresh loads the proposals just created. Without it the grid would still show
            ' the rows as having none.
            Pulsar(Ventana, "cmd_Actualizar_Click")
            ' 1002 is ticked but has no proposal, so only two are reported deleted.
            Marcar(Ventana, "1001", "1002", "1003")
            Pulsar(Ventana, "cmd_EliminarPropuesta_Click")
            Assert.Equal("2 propuestas eliminadas correctamente", Dlg.Mensajes.Last())
            Assert.IsType(Of DBNull)(Propuesta("1001"))
            Assert.IsType(Of DBNull)(Propuesta("1003"))
            Pulsar(Ventana, "cmd_Actualizar_Click")
            Assert.NotEqual("Green", Actualizar.Colores(Ventana, "Grid_Datos")("1001"))
            Ventana.Close()
        End Using
    End Sub

    <Fact>
    Public Sub VerDetalleListaLasSemanasDelMes()
        Dim Semanas As New Dictionary(Of String, List(Of String))
        Using Dlg As New Dialogos
            ' AlAbrir runs for each form that opens and stores the rows of its grid under the
            ' form's CodProductor. This is how the detail windows are read while they are open.
            Dlg.AlAbrir = Sub(F) Semanas(CType(Campo(F, "CodProductor"), String)) = Actualizar.Filas(F, "Grid_Datos")
            Dim Ventana = Actualizar.Abrir()
            Pulsar(Ventana, "cmd_Actualizar_Click")
            Dim Grid = CType(Campo(Ventana, "Grid_Datos"), DataGridView)
            ' Rows 1 and 2 of the refreshed grid are the workers read below, 1001 and 1003.
            For Each Fila As Integer In {1, 2}
                Grid.CurrentCell = Grid.Rows(Fila).Cells(0)
                Pulsar(Ventana, "cmd_VerDetalleEnvioUnico_Click")
            Next
            Ventana.Close()
        End Using
        Dim Primero As New Date(Now.Year, Now.Month, 1)
        Dim Ultimo = Primero.AddMonths(1).AddDays(-1)
        ' This goes back to the Monday on or before the 1st. Sunday is DayOfWeek 0, so it goes
        ' back (0+6) Mod 7 = 6 days, and a Wednesday goes back 2.
        Dim Inicio = Primero.AddDays(-((Primero.DayOfWeek + 6) Mod 7))
        ' This goes forward to the Sunday on or after the last day, then counts whole weeks. For a
        ' 31-day month starting on a Wednesday, the span from Monday (day −1) to Sunday (day 33)
        ' is 34 days, and 34 \ 7 + 1 = 5.
        Dim NumSemanas = (Ultimo.AddDays((7 - Ultimo.DayOfWeek) Mod 7) - Inicio).Days \ 7 + 1
        Assert.Equal(NumSemanas, Semanas("1001").Count)
        ' The first week of 1001 must start on that Monday and end six days later, at installation
        ' 5 in OVIEDO with 35 hours.
        Assert.Equal("5|1001|OVIEDO|" & Inicio.ToString("dd/MM/yyyy") & "|" & Inicio.AddDays(6).ToString("dd/MM/yyyy") & "|35|0|False|||False", Semanas("1001")(0))
        ' 1003 es «Anterior»: sus semanas empiezan en el lunes anterior al 24 del mes pasado.
        Assert.Equal(NumSemanas + 1, Semanas("1003").Count)
        ' 1003 lists one extra week, which starts seven days before that Monday.
        Assert.StartsWith("5|1003|OVIEDO|" & Inicio.AddDays(-7).ToString("dd/MM/yyyy") & "|", Semanas("1003")(0))
    End Sub

    <Fact>
    Public Sub GrabarValidaYUnaValidacionConOtrasHorasSeAnula()
        Dim Ventana = Actualizar.Abrir()
        Pulsar(Ventana, "cmd_Actualizar_Click")
        ' Each call opens a new detail window for 1001 at installation 5 for the current month in
        ' MMyyyy form. Reopening it shows what was stored.
        Dim Abrir = Function()
                        Dim D As New DetalleTrabajador
                        D.EstablecerInstalacion(5)
                        D.EstablecerTrabajador("1001", "", Format(Now, "MMyyyy"), "")
                        D.Show()
                        Return D
                    End Function
        Using Dlg As New Dialogos
            Dim Detalle = Abrir()
            ' Row 1 is the second week listed in the detail grid.
            CType(Campo(Detalle, "Grid_Datos"), DataGridView).Rows(1).Cells("VALIDADO").Value = True
            Pulsar(Detalle, "cmd_Grabar_Click")
            Assert.Equal({"Validaciones grabadas correctamente"}, Dlg.Mensajes)
            Detalle.Close()
        End Using
        ' Grabar stores one active validation for that week with user 1 and 35 hours.
        Assert.Equal(1L, Valor("SELECT count(*) FROM horarios_validados WHERE codigo_productor = '1001' AND codusuario = 1 AND horas = 35 AND anulacion_validacion IS NULL"))
        Dim Otra = Abrir()
        Dim Fila = CType(Campo(Otra, "Grid_Datos"), DataGridView).Rows(1)
        ' The reopened window rebuilds the VALIDADO and USUARIO_VALIDACION cells from the stored
        ' validation.
        Assert.Equal({"True", "nominas"}, {Fila.Cells("VALIDADO").Value.ToString(), Fila.Cells("USUARIO_VALIDACION").Value.ToString()})
        Otra.Close()

        ' Las horas de esa semana cambian: la validación se anula y la fila sale en rojo.
        Sql("UPDATE planificacion_sala SET duracion = 480 WHERE trabajador1_id = 101")
        ' The gestor refresh recomputes the hours from the changed duration. The stored validation
        ' no longer matches them.
        Pulsar(Ventana, "cmd_ActualizardeGestor_Click")
        Otra = Abrir()
        Fila = CType(Campo(Otra, "Grid_Datos"), DataGridView).Rows(1)
        Assert.Equal("Red", Fila.DefaultCellStyle.BackColor.Name)
        Assert.Equal("False", Fila.Cells("VALIDADO").Value.ToString())
        ' The annulled validation stays as a row with anulacion_validacion set rather than being
        ' deleted.
        Assert.Equal(1L, Valor("SELECT count(*) FROM horarios_validados WHERE codigo_productor = '1001' AND anulacion_validacion IS NOT NULL"))
        Otra.Close()
        Ventana.Close()
    End Sub

    <Fact>
    Public Sub GrabarValidaYAnulaCadaSemanaEnSuCentro()
        ' 1001 trabaja también una semana en GIJON (20): el detalle de OVIEDO la lista con su centro.
        Dim Ventana = Actualizar.Abrir()
        ' The refresh loads this month's data. The window is closed before the extra week is
        ' added.
        Pulsar(Ventana, "cmd_Actualizar_Click")
        Ventana.Close()
        ' In PostgreSQL, date_trunc('week', …) gives the Monday of the month's first week. Adding
        ' 7 and 13 days gives the second week, Monday through Sunday, in centre 20 with 10
        ' contract hours.
        Sql("INSERT INTO trabajador_horas_semanales (codigo_productor, centro_id, fecha_inicio, fecha_fin, dias, horas_contrato)
             SELECT 1001, 20, l + interval '7 days', l + interval '13 days', 5, 10 FROM (SELECT date_trunc('week', date_trunc('month', now())) l) x")
        ' Single fails unless exactly one row of the grid is in GIJON.
        Dim Gijon = Function(D As DetalleTrabajador) CType(Campo(D, "Grid_Datos"), DataGridView).Rows.Cast(Of DataGridViewRow)().Single(Function(f) CStr(f.Cells("CENTRO").Value) = "GIJON")
        Dim Detalle As New DetalleTrabajador
        Using Dlg As New Dialogos
            Detalle.EstablecerInstalacion(5)
            Detalle.EstablecerTrabajador("1001", "", Format(Now, "MMyyyy"), "")
            Detalle.Show()
            Assert.Equal("20", CStr(Gijon(Detalle).Cells("CENTRO_ID").Value))
            Gijon(Detalle).Cells("VALIDADO").Value = True
            Pulsar(Detalle, "cmd_Grabar_Click")
            Detalle.Close()
        End Using
        ' The validation is stored under centre 20, not installation 5, with that week's 10 hours.
        Assert.Equal(1L, Valor("SELECT count(*) FROM horarios_validados WHERE codinstalacion = 20 AND codigo_productor = '1001' AND horas = 10 AND anulacion_validacion IS NULL"))

        ' Las horas de la semana de GIJON cambian: se anula la validación de GIJON.
        Sql("UPDATE trabajador_horas_semanales SET horas_contrato = 12 WHERE centro_id = 20")
        ' Only a new window is opened, with no Grabar or gestor refresh. Loading the detail alone
        ' is enough to annul the GIJON validation and show its row in red.
        Detalle = New DetalleTrabajador
        Detalle.EstablecerInstalacion(5)
        Detalle.EstablecerTrabajador("1001", "", Format(Now, "MMyyyy"), "")
        Detalle.Show()
        Assert.Equal("Red", Gijon(Detalle).DefaultCellStyle.BackColor.Name)
        Detalle.Close()
        Assert.Equal(1L, Valor("SELECT count(*) FROM horarios_validados WHERE codinstalacion = 20 AND anulacion_validacion IS NOT NULL"))
    End Sub

    <Fact>
    Public Sub OtroAñoSeActualizaValidaYEliminaEnEseAño()
        ' Reads the proposal for the same month one year earlier, so it cannot match the
        ' current-month rows.
        Dim DeEseAño = Function(Codigo As String) Valor("SELECT numpropuesta FROM trabajadores_envio_unico WHERE codigo_trabajador = '" & Codigo & "' AND fecha = date_trunc('month', now()) - interval '1 year'")
        Using Dlg As New Dialogos
            Dim Ventana = Actualizar.Abrir()
            ' The year must be set before the refresh, which loads that year's rows.
            CType(Campo(Ventana, "cbo_Anho"), ComboBox).Text = CStr(Now.Year - 1)
            Pulsar(Ventana, "cmd_Actualizar_Click")
            ' 1003 entró este año.
            Assert.Equal({"1002", "1001"}, Actualizar.Filas(Ventana, "Grid_Datos").Select(Function(f) f.Substring(0, 4)).ToArray())
            Marcar(Ventana, "1001")
            Pulsar(Ventana, "cmd_Enviar_Click")
            Assert.Equal(1D, CDec(DeEseAño("1001")))
            Pulsar(Ventana, "cmd_Actualizar_Click")
            Marcar(Ventana, "1001")
            Pulsar(Ventana, "cmd_EliminarPropuesta_Click")
            Assert.Equal("1 propuestas eliminadas correctamente", Dlg.Mensajes.Last())
            Assert.IsType(Of DBNull)(DeEseAño("1001"))
            Ventana.Close()
        End Using
        ' No row exists for the current month, so sending and deleting acted only on the chosen
        ' year.
        Assert.Equal(0L, Valor("SELECT count(*) FROM trabajadores_envio_unico WHERE fecha >= date_trunc('month', now())"))
    End Sub

    <Fact>
    Public Sub UnaFilaSinNumeroDePropuestaSeColoreaYSeValida()
        Using Dlg As New Dialogos
            Dim Ventana = Actualizar.Abrir()
            Pulsar(Ventana, "cmd_Actualizar_Click")
            For Each Fila As DataGridViewRow In CType(Campo(Ventana, "Grid_Datos"), DataGridView).Rows
                ' Each proposal cell is left as an empty string, not a number.
                If Not Fila.IsNewRow Then Fila.Cells("NUMPROPUESTA").Value = ""
            Next
            ' Recolouring with the blank cells shows 1001 in red.
            Llamar(Ventana, "ColoreaGrid")
            Assert.Equal("Red", Actualizar.Colores(Ventana, "Grid_Datos")("1001"))
            Marcar(Ventana, "1001")
            Pulsar(Ventana, "cmd_EliminarPropuesta_Click")
            ' Nothing is deleted for the blank row, since the message reports 0 proposals. The
            ' send then treats it as unsent and gives it proposal 1.
            Pulsar(Ventana, "cmd_Enviar_Click")
            Assert.Equal({"0 propuestas eliminadas correctamente", "1 Horarios Validados"}, Dlg.Mensajes)
            Assert.Equal(1D, CDec(Propuesta("1001")))
            Ventana.Close()
        End Using
    End Sub
End Class
