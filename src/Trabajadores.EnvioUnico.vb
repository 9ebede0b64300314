' Builds a month's per-worker hours proposal for a chosen installation and shows it in grids. Load
' fills the month, year, installation and group combos and sets button visibility from the user's
' permissions. The refresh button then recomputes data on the server for the selected month and
' installation group: ObtenerInstalaciones turns the installation into a SQL fragment and fills
' the shared ListaInstalaciones, CrearTablaEnvioUnico writes one row per worker, and the Cargar
' routines read the results back into the grids. The month and year combos drive every step
' through ObtenerMesCombo and ObtenerAnhoCombo, so CargarCboMeses must run before either is used.
Imports System.Data
Imports System.Data.SqlClient
Imports EnvioUnico.WebServiceEnvioUnico
Imports EnvioUnico.Funciones
Imports System.Math

Partial Public Class Trabajadores
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Must be called before the form loads, because Load reads CodUsuario to fetch installations
    ''' and permissions; the value is also copied to the global gnCODUSUARIO.
    ''' </summary>
    Public Sub EstablecerUsuario(Usuario As Integer)
        CodUsuario = Usuario
        gnCODUSUARIO = Usuario
    End Sub

    Public Sub EstablecerInstalacion(Instalacion As Integer)
        CodInstalacion = Instalacion
    End Sub

    Private Sub Trabajadores_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        CargarCboMeses()
        CargarCboInstalaciones()
        CargarCboAnho()
        CargarcboGrupos()
        version.Text = version.Text & " " & Application.ProductVersion
        Laboral = False
        ' Laboral is kept after Load: besides showing the delete button, it lets
        ' ObtenerInstalaciones group several installation codes into one query.
        Laboral = PermisoParaEliminarPropuesta(CodUsuario)
        If Laboral = True Then cmd_EliminarPropuesta.Visible = True
        If PermisoDatos(CodUsuario) Then cmd_GastosDesplazamiento.Visible = True
        ' The payroll button is shown for every user, whatever the permissions.
        cmd_Nominas.Visible = True
    End Sub

    Private Sub CargarcboGrupos()
        ' The array starts with one element and is handed to ObtenerDepartamentosBD; whatever
        ' elements it holds afterwards all become combo items.
        Dim arrDepartamentos() As String = New String(0) {}
        Dim iLen As Integer
        ObtenerDepartamentosBD(arrDepartamentos)
        cbo_Grupo.Items.Clear()
        Dim nDatos As Integer

        nDatos = arrDepartamentos.Count - 1
        For iLen = 0 To nDatos
            cbo_Grupo.Items.Add(arrDepartamentos(iLen))
        Next
    End Sub

    Private Sub CargarCboMeses()
        ' Fourteen slots, indexes 0 to 13, so each month name sits at its month number;
        ' ObtenerMesCombo relies on that index to build the two-digit month.
        Meses = New String(13) {}
        Meses(0) = ""
        Meses(1) = "ENERO"
        Meses(2) = "FEBRERO"
        Meses(3) = "MARZO"
        Meses(4) = "ABRIL"
        Meses(5) = "MAYO"
        Meses(6) = "JUNIO"
        Meses(7) = "JULIO"
        Meses(8) = "AGOSTO"
        Meses(9) = "SEPTIEMBRE"
        Meses(10) = "OCTUBRE"
        Meses(11) = "NOVIEMBRE"
        Meses(12) = "DICIEMBRE"

        Dim NumDatos As Integer
        ' Count is 14, so NumDatos is 12 and only indexes 1 to 12 are added, leaving out the empty
        ' first and last slots.
        NumDatos = Meses.Count - 2
        For iLen = 1 To NumDatos
            cbo_Mes.Items.Add(Meses(iLen))
        Next
        ' Preselects the current month, e.g. Month(Now) = 3 gives "MARZO".
        cbo_Mes.Text = Meses(Month(Now))
    End Sub

    Private Sub CargarCboAnho()
        ' Only the text is set; the year is read back as typed, with no list of choices.
        cbo_Anho.Text = Year(Now)
    End Sub

    Private Sub CargarCboInstalaciones()
        Dim Instalaciones() As String
        Dim iLen As Integer

        Instalaciones = WebService.CargarInstalaciones(CodUsuario, My.Settings.Password)
        ' When the list has entries the first one is preselected, so a refresh can run without the
        ' user picking an installation.
        If Instalaciones.Count > 0 Then
            Dim NumDatos As Integer

            NumDatos = Instalaciones.Count - 1
            For iLen = 0 To NumDatos
                cbo_Instalacion.Items.Add(Instalaciones(iLen))
            Next
            cbo_Instalacion.Text = Instalaciones(0)
        Else
            MsgBox("No existen instalaciones para el usuario")
        End If
    End Sub

    Private Sub cmd_Actualizar_Click(sender As Object, e As EventArgs) Handles cmd_Actualizar.Click
        Dim FechaMes As String
        Dim IdCentro As Integer
        Dim Instalaciones As String
        Dim CodigoIdioma As String

        IdCentro = ObtenerCodigoCentro(cbo_Instalacion.Text)
        ' Installations whose language code is "PT" skip the whole refresh and the grids stay as
        ' they were.
        CodigoIdioma = WebService.DevolverString("SELECT IDIOMA FROM INSTALACIONES WHERE CODINSTALACION =" & IdCentro, My.Settings.Password)
        If CodigoIdioma <> "PT" Then

            ' FechaMes is the two-digit month followed by the year text, e.g. March 2024 gives
            ' "032024".
            FechaMes = ObtenerMesCombo() & ObtenerAnhoCombo()

            ' Besides returning the SQL fragment, this fills ListaInstalaciones, which the next
            ' two calls after CalculoVacaciones depend on, so it must run first.
            Instalaciones = ObtenerInstalaciones(IdCentro)

            CalculoVacaciones(Instalaciones, IdCentro)

            ActualizarDelGestorHorarios(ListaInstalaciones)

            CrearTablaAltaBajaContratos(Instalaciones)

            ' Runs for the same month and installation fragment just before CrearTablaEnvioUnico
            ' inserts that month's rows.
            EliminarDatosTablaEnvioUnico(FechaMes, Instalaciones)

            CrearTablaEnvioUnico(Instalaciones)

            CargarGridEnvioUnico(Instalaciones)

            ' Colouring reads the cells just loaded, so it must follow CargarGridEnvioUnico; the
            ' same holds for the agreed-hours grid below.
            ColoreaGrid()

            CargarGridPactados(Instalaciones)

            ColoreaGridPactados()

            CargarGridDiasTrabajados(Instalaciones)

            CargarGridHorasExtras(Instalaciones)

            CargarGridNocturnidad(Instalaciones)

            CargarGridFestivos(Instalaciones, FechaMes)
        Else
        End If
    End Sub

    ''' <summary>
    ''' Returns the part of a WHERE clause that follows the installation column, either "IN (...)"
    ''' or "= n", and rebuilds ListaInstalaciones with the same codes. Example: 10 gives "IN (5,10)"
    ''' and the list {5, 10}; 7 gives "= 7" and {7}.
    ''' </summary>
    Private Function ObtenerInstalaciones(CodInstalacion As Integer) As String
        ListaInstalaciones.Clear()
        If Laboral = True Or CodInstalacion = 11 Or CodInstalacion = 13 Or CodInstalacion = 5 Or CodInstalacion = 10 Then
            Select Case CodInstalacion
                Case 5, 10
                    ObtenerInstalaciones = "IN (5,10)"
                    ListaInstalaciones.Add(5)
                    ListaInstalaciones.Add(10)
                Case 11, 13
                    ObtenerInstalaciones = "IN (11,13)"
                    ListaInstalaciones.Add(11)
                    ListaInstalaciones.Add(13)
                ' Only reachable when Laboral is True, since the outer test lets through no code
                ' above 100 otherwise; without that permission, 104 yields "= 104".
                Case Is > 100
                    ObtenerInstalaciones = "IN (101, 102, 104, 105, 107, 108, 110, 111, 112, 113, 114, 115, 116, 118)"
                    ListaInstalaciones.Add(101)
                    ListaInstalaciones.Add(102)
                    ListaInstalaciones.Add(104)
                    ListaInstalaciones.Add(105)
                    ListaInstalaciones.Add(107)
                    ListaInstalaciones.Add(108)
                    ListaInstalaciones.Add(110)
                    ListaInstalaciones.Add(111)
                    ListaInstalaciones.Add(112)
                    ListaInstalaciones.Add(113)
                    ListaInstalaciones.Add(114)
                    ListaInstalaciones.Add(115)
                    ListaInstalaciones.Add(116)
                    ListaInstalaciones.Add(118)
                Case Else
                    ObtenerInstalaciones = "= " & CodInstalacion
                    ListaInstalaciones.Add(CodInstalacion)
            End Select
        Else
            ObtenerInstalaciones = "= " & CodInstalacion
            ListaInstalaciones.Add(CodInstalacion)
        End If

    End Function

    Private Sub CargarGridEnvioUnico(Instalaciones As String)

        Dim DtDatos As DataTable
        Dim Fila() As String
        Dim FechaMes As String
        Dim FiltroDepartamento As String

        Dim PrimerDiaMes As Date

        If String.IsNullOrEmpty(cbo_Grupo.Text) Then
            FiltroDepartamento = ""
        ElseIf cbo_Grupo.Text = "Todos" Then
            FiltroDepartamento = ""
        Else
            FiltroDepartamento = " AND CODIGO_TRABAJADOR IN (SELECT CODIGO_PRODUCTOR FROM HORARIOS.TRABAJADOR WHERE DEPARTAMENTO_ID IN (SELECT DEPARTAMENTO_ID FROM HORARIOS.DEPARTAMENTO WHERE NOMBRE LIKE '%" & Replace(cbo_Grupo.Text, "'", "''") & "%'))"
        End If

        FechaMes = ObtenerMesCombo() & ObtenerAnhoCombo()
        ' Builds a day-first date string such as "01/03/2024", which CDate parses by the current
        ' culture.
        PrimerDiaMes = CDate("01/" & ObtenerMesCombo() & "/" & ObtenerAnhoCombo())

        DtDatos = WebService.ObtenerDatosEnvioUnico(FechaMes, Instalaciones, FiltroDepartamento, My.Settings.Password)
        Grid_Datos.Rows.Clear()
        Dim NumDatos As Integer
        Dim Baja As Boolean
        Dim FechaBaja As Date
        NumDatos = DtDatos.Rows.Count - 1
        For iLen = 0 To NumDatos
            Baja = False
            ' A leave date of 01/01/1900 or any date in the year 2100 is treated as no leave date
            ' at all.
            If DtDatos.Rows(iLen).Item("FECHA_BAJA") = "01/01/1900" Or Year(CDate(DtDatos.Rows(iLen).Item("FECHA_BAJA"))) = 2100 Then
                FechaBaja = Nothing
            Else
                FechaBaja = CDate(DtDatos.Rows(iLen).Item("FECHA_BAJA"))
                ' Workers whose leave date falls before the first day of the selected month are
                ' left out of the grid.
                If FechaBaja < PrimerDiaMes And IsNothing(FechaBaja) = False Then Baja = True
            End If
            If Not Baja Then
                ' Thirteen cells, in the grid's column order; ColoreaGrid later reads these cells
                ' by column name.
                ReDim Fila(12)
                Fila(0) = DtDatos.Rows(iLen).Item("CODIGO_TRABAJADOR")
                Fila(1) = DtDatos.Rows(iLen).Item("FECHA_INICIO")
                Fila(2) = FechaBaja
                Fila(3) = DtDatos.Rows(iLen).Item("NOMBRE").ToString
                Fila(4) = DtDatos.Rows(iLen).Item("PORC_CONTRATO").ToString
                Fila(5) = DtDatos.Rows(iLen).Item("HORAS_PROPUESTA").ToString
                Fila(6) = DtDatos.Rows(iLen).Item("Porcentaje").ToString
                Fila(7) = DtDatos.Rows(iLen).Item("PORC_REDUCC_ACT").ToString
                Fila(8) = DtDatos.Rows(iLen).Item("PORC_REDUCC_NUEVO").ToString
                Fila(9) = False
                Fila(10) = DtDatos.Rows(iLen).Item("DNI").ToString
                Fila(11) = DtDatos.Rows(iLen).Item("NUMPROPUESTA").ToString
                Fila(12) = DtDatos.Rows(iLen).Item("CAMBIOS_MES_ANTERIOR").ToString

                Grid_Datos.Rows.Add(Fila)
            End If
        Next

    End Sub

    Private Sub CrearTablaEnvioUnico(Instalaciones As String)
        Dim PorcentajeJC As Double
        Dim HorasContrato As Double
        Dim HorasJC As Double
        Dim PorcentajeReduccion As Double
        Dim PorcentajeHorasJC As Double
        Dim DtDatos As DataTable
        Dim PrimerDiaMes As Date
        Dim FechaBaja As Date
        Dim FechaInicio As Date
        Dim HorasPorcentaje As Double
        Dim Instruccion As String
        Dim FechaInicioOriginal As Date

        ' FiltroFecha is a form-level field, so the month filter set here stays available after
        ' this call.
        FiltroFecha = ObtenerMesCombo() & ObtenerAnhoCombo()
        DtDatos = WebService.CrearTablaEnvioUnico(FiltroFecha, Instalaciones, My.Settings.Password)

        PrimerDiaMes = CDate("01/" & ObtenerMesCombo() & "/" & ObtenerAnhoCombo())
        FechaInicio = PrimerDiaMes

        Dim Dias As Integer
        Dim DiasContrato As Integer
        Dim HorasPropuesta As Double
        Dim NumDatos As Integer
        NumDatos = DtDatos.Rows.Count - 1
        For iLen = 0 To NumDatos
            FechaInicioOriginal = DtDatos.Rows(iLen).Item("FECHA_ALTA")
            FechaBaja = DtDatos.Rows(iLen).Item("FECHA_BAJA")

            HorasContrato = ObtenerHorasContrato(DtDatos.Rows(iLen).Item("CODIGO_PRODUCTOR").ToString, HorasJC, FechaBaja)

            PorcentajeJC = 0
            ' Workers starting after the end of the selected month get no row.
            If FechaInicioOriginal > ObtenerFinDeMes(ObtenerMesCombo, ObtenerAnhoCombo) Then
            Else


                ' An empty MEDIA1 or a DIAS of zero or less gives a proposal of 0 hours.
                If String.IsNullOrEmpty(DtDatos.Rows(iLen).Item("MEDIA1").ToString) Then
                    HorasPropuesta = 0
                Else
                    If DtDatos.Rows(iLen).Item("DIAS") <= 0 Then
                        HorasPropuesta = 0
                    Else
                        Dias = DtDatos.Rows(iLen).Item("DIAS").ToString
                        ' Inclusive day count of the contract, e.g. start 1 March and leave 5
                        ' March gives 5.
                        DiasContrato = DateDiff(DateInterval.Day, FechaInicioOriginal, FechaBaja) + 1
                        ' With seven days or fewer of data, a contract that also lasts seven days
                        ' or fewer takes the contract hours directly; a longer contract uses the
                        ' average over those days.
                        If Dias <= 7 Then
                            If DiasContrato <= 7 Then
                                HorasPropuesta = HorasContrato
                            Else
                                HorasPropuesta = Round(DtDatos.Rows(iLen).Item("MEDIA1") / Dias, 2)
                            End If
                        Else
                            HorasPropuesta = Round(DtDatos.Rows(iLen).Item("MEDIA1") / DtDatos.Rows(iLen).Item("DIAS"), 2)

                            ' Snaps the average to the contract hours when it lies within 0.24 of
                            ' HorasJC and is also within 0.24 of the contract or above HorasJC.
                            ' Example: MEDIA1 316, DIAS 40 gives 7.9; with HorasJC 8 and contract
                            ' 8 both gaps are 0.1, so the proposal becomes 8.
                            If Abs(HorasPropuesta - HorasJC) < 0.24 Then
                                If Abs(HorasContrato - HorasPropuesta) < 0.24 Or HorasPropuesta > HorasJC Then
                                    HorasPropuesta = HorasContrato
                                End If
                            End If
                        End If


                    End If
                End If

                If HorasJC = 0 Then
                    PorcentajeJC = 0
                Else
                    ' Proposal as a percentage of HorasJC, e.g. 7.9 of 8 gives 98.75; a zero
                    ' HorasJC gives 0 and avoids dividing by zero.
                    PorcentajeJC = Round((HorasPropuesta / HorasJC) * 100, 2)
                End If

                FechaInicio = PrimerDiaMes
                ' The start used is the later of the month's first day and the real start date;
                ' FECHA stores this clipped date while FECHA_INICIO keeps the original.
                If FechaInicioOriginal < PrimerDiaMes Then
                    FechaInicio = PrimerDiaMes
                Else
                    FechaInicio = FechaInicioOriginal
                End If

                HorasPorcentaje = ObtenerPorcentajeHorasContrato(FechaInicio, DtDatos.Rows(iLen).Item("CODIGO_PRODUCTOR").ToString)

                PorcentajeReduccion = 0
                If PorcentajeReduccion <> 0 And HorasPorcentaje <> 0 Then
                    PorcentajeHorasJC = 100 - Round((PorcentajeJC / HorasPorcentaje) * 100, 2)
                Else
                    PorcentajeHorasJC = 0
                End If

                ' A worker with no producer code gets a warning naming them by DNI lookup, and no
                ' row is inserted for them.
                If String.IsNullOrEmpty(DtDatos.Rows(iLen).Item("CODIGO_PRODUCTOR").ToString) Then
                    MsgBox("El trabajador: " & ObtenerNombreTrabajadorBD(DtDatos.Rows(iLen).Item("DNI").ToString) & " no tiene asignado código de productor", MsgBoxStyle.Exclamation)
                Else
                    Instruccion = "INSERT INTO TRABAJADORES_ENVIO_UNICO (FECHA, CODIGO_TRABAJADOR, FECHA_INICIO,HORAS_CONTRATO, HORAS_EXTRA, HORAS_PROPUESTA,PORCENTAJE, DNI, CODINSTALACION, HORAS_JC,FECHA_BAJA,
                              PORC_CONTRATO,PORC_REDUCC_ACT,PORC_REDUCC_NUEVO,CAMBIOS_MES_ANTERIOR) VALUES"

                    ' Numbers are turned into text by the current culture, so any decimal comma is
                    ' replaced with a point for SQL; text values have their single quotes doubled.
                    Instruccion += "(" & ObtenerFechaOracle(FechaInicio) & ",'" & Replace(DtDatos.Rows(iLen).Item("CODIGO_PRODUCTOR").ToString, "'", "''") & "'," & ObtenerFechaOracle(FechaInicioOriginal) & "," & Replace(HorasContrato, ",", ".") & ""
                    Instruccion += "," & Replace(DtDatos.Rows(iLen).Item("HORAS_EXTRA").ToString, ",", ".") & "," & Replace(HorasPropuesta, ",", ".") & "," & Replace(PorcentajeJC, ",", ".") & ""
                    ' The TIPO column from the source data is stored as CAMBIOS_MES_ANTERIOR,
                    ' which the grid later shows and ColoreaGrid tests for "Anterior".
                    Instruccion += ",'" & Replace(DtDatos.Rows(iLen).Item("DNI").ToString, "'", "''") & "'," & DtDatos.Rows(iLen).Item("CENTRO_ID") & "," & Replace(HorasJC, ",", ".") & "," & ObtenerFechaOracle(FechaBaja) & "," & Replace(HorasPorcentaje, ",", ".") & "
                              ," & Replace(PorcentajeReduccion, ",", ".") & "," & Replace(PorcentajeHorasJC, ",", ".") & ",'" & Replace(DtDatos.Rows(iLen).Item("TIPO").ToString, "'", "''") & "')"
                    WebService.InsercionUpdate(Instruccion, My.Settings.Password)
                End If
            End If
        Next

    End Sub

    Private Function ObtenerMesCombo() As String
        Dim Iteraccion As Integer
        Dim NumDatos As Integer
        NumDatos = Meses.Count - 1
        ' Finds the index of the selected month name in Meses and returns it as two digits, e.g.
        ' "MARZO" gives "03". Empty text matches slot 0 and gives "00"; text matching nothing
        ' leaves the counter at 14 after the loop and gives "14".
        For Iteraccion = 0 To NumDatos
            If Meses(Iteraccion) = cbo_Mes.Text Then
                Exit For
            End If
        Next
        Return Format(Iteraccion, "00")
    End Function

    Private Function ObtenerAnhoCombo() As String
        ' The year chosen in the combo. FechaMes is the month followed by the four-digit year.
        Return cbo_Anho.Text
    End Function

    Private Sub ColoreaGrid()

        Dim NumDatos As Integer
        NumDatos = Grid_Datos.Rows.Count - 1
        For Iteraccion = 0 To NumDatos
            ' Every row starts with its send box cleared, whatever colour it gets.
            Grid_Datos.Rows(Iteraccion).Cells("ENVIAR").Value = False
            ' Rows with a proposal number are green and skip the other checks; Val turns
            ' non-numeric text into 0, so such rows fall through.
            If Val(Grid_Datos.Rows(Iteraccion).Cells("NUMPROPUESTA").Value) <> 0 Then
                Grid_Datos.Rows(Iteraccion).DefaultCellStyle.BackColor = Color.Green
            Else
                ' Hours that differ from the percentage turn the row red when PORC_ERTE is zero,
                ' or when it is nonzero but differs from REDUC.
                If CDbl(Grid_Datos.Rows(Iteraccion).Cells("HORAS").Value) <> CDbl(Grid_Datos.Rows(Iteraccion).Cells("PORCENTAJE").Value) Then
                    If CDbl(Grid_Datos.Rows(Iteraccion).Cells("PORC_ERTE").Value) = 0 Then
                        Grid_Datos.Rows(Iteraccion).DefaultCellStyle.BackColor = Color.Red
                    Else
                        If CDbl(Grid_Datos.Rows(Iteraccion).Cells("PORC_ERTE").Value) <> CDbl(Grid_Datos.Rows(Iteraccion).Cells("REDUC").Value) Then
                            Grid_Datos.Rows(Iteraccion).DefaultCellStyle.BackColor = Color.Red
                        End If
                    End If
                End If
                ' Checked after the red test, so yellow overrides red for rows marked "Anterior".
                If Grid_Datos.Rows(Iteraccion).Cells("CAMBIO_MES_ANTERIOR").Value = "Anterior" Then
                    Grid_Datos.Rows(Iteraccion).DefaultCellStyle.BackColor = Color.Yellow
                End If
            End If

        Next
    End Sub

End Class
