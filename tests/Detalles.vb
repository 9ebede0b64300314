' Las ventanas de detalle y la lista de trabajadores.
<Collection("Formularios")>
Public Class Detalles

    ''' <summary>
    ''' xUnit builds a new instance for every test, so each test starts from a freshly reloaded
    ''' schema and sample data and from the API address that ReiniciarBD writes into the settings.
    ''' </summary>
    Public Sub New()
        ReiniciarBD()
    End Sub

    ' Actualiza OVIEDO, elige la fila del trabajador en la rejilla de la pestaña y pulsa su Ver Detalle;
    ' devuelve las filas de las rejillas de la ventana que se abre.
    Private Shared Function Detalle(Rejilla As String, Codigo As String, Manejador As String, ParamArray RejillasDetalle() As String) As List(Of List(Of String))
        Dim Resultado As List(Of List(Of String)) = Nothing
        Using Dlg As New Dialogos
            ' Dialogos calls AlAbrir from its timer while the detail form is shown modally and
            ' closes it right after, so the rows must be copied here; the list keeps the order of
            ' RejillasDetalle, so index 0 is the first grid named.
            Dlg.AlAbrir = Sub(F) Resultado = RejillasDetalle.Select(Function(g) Actualizar.Filas(F, g)).ToList()
            Dim Ventana = Actualizar.Abrir()
            Pulsar(Ventana, "cmd_Actualizar_Click")
            Dim Grid = CType(Campo(Ventana, Rejilla), DataGridView)
            ' Selects the first row whose first cell equals the code, and First throws if the
            ' worker is missing. The Ver Detalle handlers need a current cell, because with none
            ' they open nothing, as VerDetalleSinFilaElegidaNoAbreNada checks.
            Grid.CurrentCell = Grid.Rows.Cast(Of DataGridViewRow)().First(Function(f) CStr(f.Cells(0).Value) = Codigo).Cells(0)
            Pulsar(Ventana, Manejador)
            Ventana.Close()
        End Using
        Return Resultado
    End Function

    ''' <summary>
    ''' Each row is its cells joined by '|'; this splits every row, converts the cell at the
    ''' zero-based Columna with CDec and adds them, e.g. "AADD|6|60" with Columna 2 gives 60.
    ''' </summary>
    Private Shared Function Suma(Filas As List(Of String), Columna As Integer) As Decimal
        Return Filas.Sum(Function(f) CDec(f.Split("|"c)(Columna)))
    End Function

    <Fact>
    Public Sub DetallePreciosPactados()
        Dim Rejillas = Detalle("grid_PreciosPactados", "1001", "cmd_DetallePrecioPactado_Click", "grid_PreciosPactados", "grid_PactadosPorActividad", "Grid_PactadosDia")
        Assert.Equal(4, Rejillas(0).Count)
        Assert.Equal(74D, Suma(Rejillas(0), 3))                          ' 60 de AADD y 14 de regularización, como la pestaña
        Assert.Equal({"AADD|6|60", "PROMEDIO VACACIONES|1|14"}, Rejillas(1))   ' la regularización no tiene actividad
        Assert.Equal(74D, Suma(Rejillas(2), 2))
        Assert.Equal(4, Rejillas(2).Count)
    End Sub

    <Fact>
    Public Sub DetalleDiasTrabajados()
        Dim Dias = Detalle("grid_DiasTrabajados", "1001", "cmd_VerDetalleDiasTrabajados_Click", "grid_DiasTrabajados")(0)
        Assert.Equal(CInt(Valor("SELECT count(*) FROM trabajadores_dias_efectivos WHERE codigo_productor = '1001'")), Dias.Count)
        Dim Primero As New Date(Now.Year, Now.Month, 1)
        ' First Monday of the month: DayOfWeek counts Sunday as 0, so (8 - day) Mod 7 adds 0 when
        ' the 1st is a Monday, 1 when it is a Sunday and 6 when it is a Tuesday.
        Dim Lunes = Primero.AddDays((8 - Primero.DayOfWeek) Mod 7)
        Assert.Contains(Lunes.ToString("dd/MM/yyyy") & "|1", Dias)
    End Sub

    <Fact>
    Public Sub DetalleHorasExtra()
        Dim Horas = Detalle("Grid_Extra", "1002", "Cmd_DetalleHorasExtra_Click", "grid_HorasExtra")(0)
        Assert.Equal(2, Horas.Count)
        Assert.Equal(4D, Suma(Horas, 1))
    End Sub

    <Fact>
    Public Sub DetalleHorasNocturnidad()
        Dim Horas = Detalle("Grid_Nocturnidad", "1001", "cmd_VerDetalleHNocturnidad_Click", "Grid_Datos")(0)
        Assert.Equal(3, Horas.Count)
        Assert.All(Horas, Sub(f) Assert.StartsWith("OVIEDO|", f))
        Assert.Equal(4.5D, Suma(Horas, 2))
    End Sub

    <Fact>
    Public Sub LaListaDeTrabajadoresDevuelveElElegidoOCero()
        ' Deactivating worker 103 leaves only 1001 and 1002 in the OVIEDO list, so inactive
        ' workers must be left out.
        Sql("UPDATE trabajador SET activo = 0 WHERE trabajador_id = 103")
        Dim Lista As New frmListas
        Lista.EstablecerCentro("OVIEDO")
        Lista.Show()
        Assert.Equal({"1001|GARCIA LOPEZ, MARIA|0", "1002|FERNANDEZ DIAZ, JUAN|1"}, Actualizar.Filas(Lista, "DataGrid").OrderBy(Function(f) f).ToArray())
        Dim Grid = CType(Campo(Lista, "DataGrid"), DataGridView)
        ' Picks the second grid row, and the expected code and name are then read from that same
        ' row, because the test does not fix the grid order.
        Grid.CurrentCell = Grid.Rows(1).Cells(0)
        Pulsar(Lista, "cmd_Seleccionar_Click")
        Assert.False(Lista.Visible)
        Assert.Equal({CStr(Grid.Rows(1).Cells(0).Value), CStr(Grid.Rows(1).Cells(1).Value)}, {Lista.DevolverCodigo(), Lista.DevolverTextoSeleccionado()})
        Lista.Close()

        Dim Cerrada As New frmListas
        Cerrada.EstablecerCentro("OVIEDO")
        Cerrada.Show()
        Cerrada.Close()
        ' Closing the list without choosing must make it return the code "0".
        Assert.Equal("0", Cerrada.DevolverCodigo())

        Dim Filtrada As New frmListas
        Filtrada.EstablecerCentro("OVIEDO")
        Filtrada.EstablecerFiltro("fernandez")
        Filtrada.Show()
        Assert.Equal({"1002|FERNANDEZ DIAZ, JUAN|1"}, Actualizar.Filas(Filtrada, "DataGrid"))
        ' Typing in txt_Filtro refilters at once, and a match inside the name counts: LOPEZ keeps
        ' GARCIA LOPEZ, MARIA.
        CType(Campo(Filtrada, "txt_Filtro"), TextBox).Text = "LOPEZ"
        Assert.Equal({"1001|GARCIA LOPEZ, MARIA|0"}, Actualizar.Filas(Filtrada, "DataGrid"))
        Filtrada.Close()
    End Sub

    <Fact>
    Public Sub VerDetalleSinFilaElegidaNoAbreNada()
        ' Counts only forms passed to AlAbrir, because message boxes go to Dlg.Mensajes, so a
        ' warning box would not fail this test.
        Dim Abiertas As Integer = 0
        Using Dlg As New Dialogos
            Dlg.AlAbrir = Sub(F) Abiertas += 1
            Dim Ventana = Actualizar.Abrir()
            Pulsar(Ventana, "cmd_Actualizar_Click")
            For Each Rejilla In {"grid_PreciosPactados", "grid_DiasTrabajados", "Grid_Datos", "Grid_Extra", "Grid_Nocturnidad"}
                CType(Campo(Ventana, Rejilla), DataGridView).CurrentCell = Nothing
            Next
            For Each Manejador In {"cmd_DetallePrecioPactado_Click", "cmd_VerDetalleDiasTrabajados_Click", "cmd_VerDetalleEnvioUnico_Click", "Cmd_DetalleHorasExtra_Click", "cmd_VerDetalleHNocturnidad_Click"}
                Pulsar(Ventana, Manejador)
            Next
            ' Processes pending messages so that a timer tick already due runs before the window
            ' closes and the count is read.
            Application.DoEvents()
            Ventana.Close()
        End Using
        Assert.Equal(0, Abiertas)
    End Sub

    <Fact>
    Public Sub ElBotonVerDetalleDeLasHorasExtraSeVe()
        Dim Ventana = Actualizar.Abrir()
        Dim Pestaña = CType(Campo(Ventana, "TabHExtraNocturnidad"), TabPage)
        Dim Boton = CType(Campo(Ventana, "cmd_DetalleHorasExtra"), Button)
        ' Button.Bounds is in its parent's coordinates, so comparing it with a rectangle of the
        ' tab's size at the origin checks that the whole button lies within the tab page.
        Assert.True(New Rectangle(Point.Empty, Pestaña.Size).Contains(Boton.Bounds))
        Assert.False(CType(Campo(Ventana, "Grid_Extra"), DataGridView).Bounds.IntersectsWith(Boton.Bounds))
        Ventana.Close()
    End Sub
End Class
