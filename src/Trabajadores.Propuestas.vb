Imports System.ComponentModel
Imports System.ServiceModel

Partial Public Class Trabajadores
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' For every ticked row that has no proposal number yet, registers a single send for the month
    ''' chosen in the combos and writes proposal number 1 back into the row, so a second click skips
    ''' rows already sent. Only the rows that pass both checks are counted.
    ''' </summary>
    Private Sub cmd_Enviar_Click(sender As Object, e As EventArgs) Handles cmd_Enviar.Click
        Dim NumPropuesta As Long
        Dim TotalEnviados As Long = 0
        Dim FechaInicio, FechaFin As Date

        For f As Integer = 0 To Grid_Datos.Rows.Count - 1
            If Grid_Datos.Rows(f).Cells.Item("ENVIAR").Value Then
                ' A row with a non-zero proposal number was already sent and is left untouched.
                If Val(Grid_Datos.Rows(f).Cells.Item("NUMPROPUESTA").Value) = 0 Then
                    ' The start is the first day of the selected month, built as the text
                    ' 01/MM/YYYY and turned into a Date by implicit conversion, so how it is read
                    ' depends on the current culture's date order.
                    FechaInicio = "01/" & ObtenerMesCombo() & "/" & ObtenerAnhoCombo()
                    NumPropuesta = 1
                    ' The end of the period comes from the row's own FECHA_INICIO cell, not from
                    ' the combos.
                    FechaFin = CDate(Grid_Datos.Rows(f).Cells.Item("FECHA_INICIO").Value)
                    ' The period key passed is month followed by year (MMYYYY), the same format
                    ' FiltroFecha uses elsewhere in the form.
                    ActualizaDatosPropuestaEnvioUnico(Grid_Datos.Rows(f).Cells.Item("CODIGO_PRODUCTOR").Value, NumPropuesta, ObtenerMesCombo() & ObtenerAnhoCombo(), Grid_Datos.Rows(f).Cells.Item("COMPARATIVA").Value, Grid_Datos.Rows(f).Cells.Item("FECHA_BAJA").Value, FechaInicio, FechaFin)
                    Grid_Datos.Rows(f).Cells.Item("NUMPROPUESTA").Value = NumPropuesta
                    TotalEnviados = TotalEnviados + 1
                End If
            End If
        Next

        ' The OkCancel buttons are only shown; which one the user presses is not read.
        MsgBox(TotalEnviados & " Horarios Validados", MsgBoxStyle.OkCancel)
    End Sub

    ''' <summary>
    ''' Validates the Libra user and the delegation, finds the worker in the selected centre, fills
    ''' the header and hours records, then stores them through guardarDatosContratoVariacion.
    ''' Returns the process code it obtained, or 0 after any failed step, each of which shows its
    ''' own message except the storing step.
    ''' </summary>
    Private Function EnviarPropuesta(ByVal CodProductor As String, ByVal Horas As Double, ByVal DNI As String, ByVal FechaPropuesta As Date) As Long

        Dim idDocumento As Long
        Dim CodigoProcesoExito As Long

        Dim cabecera = New Rh_cnt_cab
        Dim contrato_horas = New Rh_cnt_traba_contrat_horas

        ' An empty Libra user name for CodUsuario stops the send before anything is built.
        If obtenerUsuarioLibra(CodUsuario) = "" Then
            MsgBox("Usuario de libra no reconocido, consulte con el administrador del sistemas", MsgBoxStyle.Information, "Usuario libra")
            Return 0
        End If
        ' The delegation is looked up from the centre chosen in cbo_Instalacion;
        ' GuardarDatos_Rh_Cnt_Cab sets it again from the same centre.
        cabecera.Delegacion = obtenerDelegacion(ObtenerCodigoCentro(cbo_Instalacion.Text))

        If cabecera.Delegacion = "" Then
            MsgBox("Delegación no reconocida, consulte con el administrador del sistemas", MsgBoxStyle.Information, "Usuario libra")
            Return 0
        End If
        ' ObtenerIdTrabajador signals a worker not found in that centre with -1.
        Dim idTrabajador As String = ObtenerIdTrabajador(CodProductor, ObtenerCodigoCentro(cbo_Instalacion.Text))
        If idTrabajador <> -1 Then
            ' Codigo_fecha must be set before GuardarDatos_Rh_Cnt_Cab, which reads it as the date
            ' for validity and proposal.
            cabecera.Codigo_fecha = FechaPropuesta
            GuardarDatos_Rh_Cnt_Cab(cabecera, contrato_horas, idTrabajador, CodProductor, Horas, DNI)
            ' The proposal date serves as both the start and the end of the variation;
            ' CodigoProcesoExito is filled through ByRef.
            If Not guardarDatosContratoVariacion(idDocumento, cabecera, contrato_horas, cabecera.Codigo_fecha, cabecera.Codigo_fecha, CodigoProcesoExito, True) Then Return 0
        Else
            MsgBox("Error al buscar el Codigo productor:" & CodProductor & " en el centro:" & cbo_Instalacion.Text, MsgBoxStyle.Critical, "Enviar Variacion")
            Return 0
        End If

        Return CodigoProcesoExito
    End Function

    ''' <summary>
    ''' Fills both records in place for a type 04 operation with status 20, using the date already
    ''' in cabecera.Codigo_fecha for validity and proposal. It copies the DNI, user and subcompany
    ''' onto both records and derives the part-time data from the worker's agreement hours.
    ''' </summary>
    Private Sub GuardarDatos_Rh_Cnt_Cab(ByRef cabecera As Rh_cnt_cab, ByRef contrato_horas As Rh_cnt_traba_contrat_horas, ByVal idTrabajador As String, ByVal CodProductor As String, ByVal Horas As Double, ByVal Dni As String)
        Dim DatosCentro = ObtenerDatos_CentroTrabajo(ObtenerCodigoCentro(cbo_Instalacion.Text))
        Dim DatosTrabajador = ObtenerDatosTrabajador(CodProductor, cbo_Instalacion.Text)

        Dim TipoOperacion = "04"
        Dim Fecha_Actual = cabecera.Codigo_fecha
        cabecera.Status = "20"
        contrato_horas.Status = "20"
        cabecera.Delegacion = obtenerDelegacion(ObtenerCodigoCentro(cbo_Instalacion.Text))

        cabecera.Dni = Dni
        contrato_horas.Dni = cabecera.Dni
        cabecera.Proceso_cnt = TipoOperacion
        cabecera.Fecha_Validez = Fecha_Actual

        contrato_horas.Fecha_Validez = Fecha_Actual
        cabecera.Usuario_propuesta = obtenerUsuarioLibra(gnCODUSUARIO)
        contrato_horas.Usuario_propuesta = obtenerUsuarioLibra(gnCODUSUARIO)
        cabecera.Usuario_fecha_propuesta = Fecha_Actual
        contrato_horas.Usuario_fecha_propuesta = cabecera.Usuario_fecha_propuesta
        cabecera.Codigo_trabajador = CodProductor
        cabecera.Subempresa = obtenerSubEmpresa(ObtenerCodigoCentro(cbo_Instalacion.Text))
        contrato_horas.Codigo_subempresa = obtenerSubEmpresa(ObtenerCodigoCentro(cbo_Instalacion.Text))
        Dim HorasConvenio As Double
        ' The full-time weekly hours from the worker's agreement on that date are the base for the
        ' percentage and the part-time flag.
        HorasConvenio = ObtenerHorasConvenio(CodProductor, Fecha_Actual)
        contrato_horas.Horas_jornada_completa = HorasConvenio
        Try
            contrato_horas.Horas_contrato = Horas
        Catch
            contrato_horas.Horas_contrato = 0
        End Try
        ' Contract hours as a percentage of agreement hours, for example 20 of 40 gives 50; with 0
        ' agreement hours the percentage is set to 0 instead of dividing by zero.
        If HorasConvenio <> 0 Then contrato_horas.Porc_horas = contrato_horas.Horas_contrato / HorasConvenio * 100 Else contrato_horas.Porc_horas = 0

        ' Fewer contract hours than agreement hours means part time; when the agreement hours are
        ' 0, any non-negative contract hours give full time.
        If contrato_horas.Horas_contrato < HorasConvenio Then
            contrato_horas.Tiempo_parcial = True
        Else
            contrato_horas.Tiempo_parcial = False
        End If

    End Sub

    ''' <summary>
    ''' Takes a new process number from the web service, stamps it on both records and on
    ''' CodigoProceso, then inserts header, hours and document link in that order. If a later step
    ''' fails, the rows already written are deleted by process code and date, so a failure leaves no
    ''' partial proposal behind.
    ''' </summary>
    Private Function guardarDatosContratoVariacion(ByVal idDocumento As Long, ByRef cabecera As Rh_cnt_cab, ByRef contrato_horas As Rh_cnt_traba_contrat_horas, ByVal fecInicioVariacion As Date, ByVal fecFinVariacion As Date, ByRef CodigoProceso As Long, Optional ByVal ismanual As Boolean = False) As Boolean
        Dim resultadofinal As Boolean
        Dim Codigo_proceso As Long
        Dim result As Boolean = False
        'Se va a generar un numero de proceso para asociar todo lo que se genere aqui
        Try
            ' The process number groups every row written for this proposal and, together with
            ' Codigo_fecha, is the key used to delete them again.
            Codigo_proceso = WebService.ObtenerIdPropuesta(My.Settings.Password)
        Catch ex As Exception
            ' Err.Description holds the message of the exception just caught; without a process
            ' number nothing is inserted.
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Secuencia")

            Return result
        End Try


        cabecera.Codigo_proceso = Codigo_proceso
        ' The caller receives the process number even when a later insert fails.
        CodigoProceso = Codigo_proceso
        contrato_horas.Codigo_proceso = Codigo_proceso
        ' Both records take the proposal timestamp as Codigo_fecha, so the delete calls below find
        ' exactly what was inserted.
        cabecera.Codigo_fecha = cabecera.Usuario_fecha_propuesta
        contrato_horas.Codigo_fecha = cabecera.Usuario_fecha_propuesta
        If InsertarTabla_RH_CNT_CAB(cabecera) Then
            If InsertarTabla_RH_CNT_TRAB_CONTRAT_HORAS_LIBRA(contrato_horas) Then
                If insertarIdDocumento(cabecera.Codigo_proceso, cabecera.Usuario_fecha_propuesta, idDocumento, ObtenerCodigoCentro(cbo_Instalacion.Text), cabecera.Dni, fecInicioVariacion, fecFinVariacion, ismanual) Then
                    resultadofinal = True
                Else
                    resultadofinal = False
                    ' The document link failed, so the header and hours rows of this process are
                    ' both removed.
                    eliminiarRegistroTabla_RH_CNT_CAB(cabecera.Codigo_proceso, cabecera.Codigo_fecha)
                    eliminiarRegistroTabla__RH_CNT_TRAB_CONTRAT_HORAS_LIBRA(cabecera.Codigo_proceso, cabecera.Codigo_fecha)
                End If
            Else
                resultadofinal = False
                ' The hours insert removes its own rows when it fails, so only the header is left
                ' to delete here.
                eliminiarRegistroTabla_RH_CNT_CAB(cabecera.Codigo_proceso, cabecera.Codigo_fecha)
            End If
        Else
            ' The header was not written, so there is nothing to undo.
            resultadofinal = False
        End If
        Return resultadofinal
    End Function

    ''' <summary>
    ''' Inserta los datos de la cabecera de la propuesta de Contrato de una variacion 
    ''' </summary>
    ''' <param name="cabecera">Propuesta de Contrato a insertar</param>
    Function InsertarTabla_RH_CNT_CAB(ByVal cabecera As Rh_cnt_cab) As Boolean
        Dim resultado As Boolean = False

        Dim instruccion As String = ""
        Dim pFecha_propuesta As String = ""
        Dim pFecha_Validez As String = ""
        Dim pUsuario_fecha_propuesta As String = ""


        Try
            resultado = True
            ' A header with process code 0 or no company code is rejected before any SQL is built.
            If cabecera.Codigo_proceso = 0 Or IsNothing(cabecera.Codigo_fecha) Or cabecera.Codigo_empresa = "" Or IsNothing(cabecera.Fecha_Validez) Then
                resultado = False
                Return resultado
            End If

            ' Proposal and validity dates are sent as days; the user proposal timestamp keeps the
            ' time, with a 24-hour mask that matches the HH pattern.
            pFecha_propuesta = "TO_DATE('" & cabecera.Codigo_fecha.ToString("dd/MM/yyyy") & "', 'DD/MM/YYYY')"
            pFecha_Validez = "TO_DATE('" & cabecera.Fecha_Validez.ToString("dd/MM/yyyy") & "', 'DD/MM/YYYY')"
            pUsuario_fecha_propuesta = "TO_DATE('" & cabecera.Usuario_fecha_propuesta.ToString("dd/MM/yyyy HH:mm:ss") & "', 'DD/MM/YYYY HH24:MI:SS')"
            ' Every text value goes through TextoSql so that quotes are doubled inside the
            ' literals; the numeric process code is concatenated as is.
            instruccion = "INSERT INTO LIBRA.RH_CNT_CAB (CODIGO_PROCESO, CODIGO_FECHA, PROCESO_CNT,CODIGO_EMPRESA, STATUS, DELEGACION, DNI, FECHA_VALIDEZ, USUARIO_PROPUESTA, FECHA_PROPUESTA, SUBEMPRESA, CODIGO_TRABAJADOR) VALUES (" & cabecera.Codigo_proceso & "," & pFecha_propuesta & ",'" & TextoSql(cabecera.Proceso_cnt) & "','" & TextoSql(cabecera.Codigo_empresa) & "','" & TextoSql(cabecera.Status) & "','" & TextoSql(cabecera.Delegacion) & "','" & TextoSql(cabecera.Dni) & "'," & pFecha_Validez & ",'" & TextoSql(cabecera.Usuario_propuesta) & "'," & pUsuario_fecha_propuesta & ",'" & TextoSql(cabecera.Subempresa) & "','" & TextoSql(cabecera.Codigo_trabajador) & "')"

            ' Any error from the service lands in the Catch and the insert reports False.
            WebService.InsercionUpdate(instruccion, My.Settings.Password)
        Catch ex As Exception
            resultado = False
        End Try
        Return resultado
    End Function

    ''' <summary>
    ''' Inserta los datos de la propuesta de Contrato de una variacion 
    ''' </summary>
    ''' <param name="propuesta">Propuesta de Contrato a insertar</param>
    Function InsertarTabla_RH_CNT_TRAB_CONTRAT_HORAS_LIBRA(ByVal propuesta As Rh_cnt_traba_contrat_horas) As Boolean
        Dim resultado As Boolean = False
        ' The result is True only when both the hours row and the contract copy were sent without
        ' error.
        Dim resultadoEstados As Boolean = False
        Dim instruccion As String = ""
        Dim instruccion_actuzliza As String = ""

        Dim pFecha_propuesta As String = ""
        Dim pFecha_Validez As String = ""
        Dim pUsuario_fecha_propuesta As String = ""
        Dim tiempoParcial As String = ""

        Try
            resultado = True
            If propuesta.Codigo_proceso = 0 Or IsNothing(propuesta.Codigo_fecha) Or propuesta.Codigo_empresa = "" Or IsNothing(propuesta.Fecha_Validez) Then
                resultado = False
                Return resultado
            End If

            pFecha_propuesta = "TO_DATE('" & propuesta.Codigo_fecha.ToString("dd/MM/yyyy") & "', 'DD/MM/YYYY')"
            pFecha_Validez = "TO_DATE('" & propuesta.Fecha_Validez.ToString("dd/MM/yyyy") & "', 'DD/MM/YYYY')"
            pUsuario_fecha_propuesta = "TO_DATE('" & propuesta.Usuario_fecha_propuesta.ToString("dd/MM/yyyy HH:mm:ss") & "', 'DD/MM/YYYY HH24:MI:SS')"

            If propuesta.Tiempo_parcial Then
                tiempoParcial = "S"
            Else
                tiempoParcial = "N"
            End If
            Dim HorasPorDia As Double
            ' Spreads the weekly hours over five days rounded to two decimals, and puts any
            ' rounding difference on Friday through the value named HorasSabado. For example,
            ' 10.01 hours gives 2.0 a day and about 2.01 on Friday; when rounding went up, Friday
            ' gets less than the other days.
            HorasPorDia = Math.Round(propuesta.Horas_contrato / 5, 2)
            Dim HorasSabado As Double
            If HorasPorDia * 5 <> propuesta.Horas_contrato Then
                HorasSabado = propuesta.Horas_contrato - (HorasPorDia * 5)
                HorasSabado += HorasPorDia
            Else
                HorasSabado = HorasPorDia
            End If

            ' Numbers are turned into text and any decimal comma is swapped for a point, so they
            ' form valid SQL numbers. All seven day flags are S, Saturday and Sunday hours are 0,
            ' and DEVENGO_HORAS is N.
            instruccion = "INSERT INTO LIBRA.RH_CNT_TRAB_CONTRAT_HORAS  (CODIGO_PROCESO, CODIGO_FECHA, " &
                          "CODIGO_EMPRESA, DNI, FECHA_VALIDEZ, " &
                          "HORAS_JORNADA_COMPLE, HORAS_CONTRATO, PORC_HORAS,DEVENGO_HORAS," &
                          "LUNES, MARTES, MIERCOLES, JUEVES, VIERNES, SABADO, DOMINGO, " &
                          "HORAS_LUNES, HORAS_MARTES, HORAS_MIERCOLES, " &
                          "HORAS_JUEVES, HORAS_VIERNES, HORAS_SABADO, HORAS_DOMINGO, " &
                          "TIEMPO_PARCIAL, " &
                          "OBSERVACIONES, USU_PROPUESTA, FECHA_PROPUESTA, STATUS) " &
                          "  VALUES (" & propuesta.Codigo_proceso & "," & pFecha_propuesta & ",'" & TextoSql(propuesta.Codigo_empresa) & "','" & TextoSql(propuesta.Dni) & "'," & pFecha_Validez & "," &
                          propuesta.Horas_jornada_completa.ToString.Replace(",", ".") & "," & propuesta.Horas_contrato.ToString.Replace(",", ".") & "," & propuesta.Porc_horas.ToString.Replace(",", ".") & ", 'N', " &
                          "'S','S','S','S','S','S','S'," &
                          HorasPorDia.ToString.Replace(",", ".") & "," & HorasPorDia.ToString.Replace(",", ".") & "," & HorasPorDia.ToString.Replace(",", ".") & "," & HorasPorDia.ToString.Replace(",", ".") & "," & HorasSabado.ToString.Replace(",", ".") & ",0,0," &
                          "'" & tiempoParcial & "'," &
                          "'" & TextoSql(propuesta.Observaciones) & "','" & TextoSql(propuesta.Usuario_propuesta) & "'," & pUsuario_fecha_propuesta & ",'" & TextoSql(propuesta.Status) & "')"
            WebService.InsercionUpdate(instruccion, My.Settings.Password)

            ' resultado can only be True here, because the early Return is the only other path, so
            ' the contract copy always follows a successful hours insert.
            If resultado Then
                ' Copies the worker's current contract and centre into the proposal under the same
                ' process code and date. For each, it takes the row whose FECHA_VALIDEZ is the
                ' latest on or before the proposal's validity date. The centre name comes through
                ' a LEFT JOIN and may be null, and if no row matches, nothing is inserted and no
                ' error is raised.
                instruccion_actuzliza = "INSERT INTO LIBRA.RH_CNT_TRABAJADOR_CONTRATOS(CODIGO_PROCESO, CODIGO_FECHA, STATUS, CODIGO_EMPRESA, DNI, FECHA_VALIDEZ,CLAVE_CONTRATO,CLAVE_SUBCONTRATO,D_CONTRATO,FECHA_FIN_CONTRATO,ACEPTA_BONIF_REDU,CENTRO_TRABAJO,D_CENTRO_TRABAJO,USU_PROPUESTA, FECHA_PROPUESTA) SELECT " & propuesta.Codigo_proceso & ", " & pFecha_propuesta & ", '" & TextoSql(propuesta.Status) & "','" & TextoSql(propuesta.Codigo_empresa) & "', T.DNI," & pFecha_Validez & ", C.CLAVE_CONTRATO, C.CLAVE_SUBCONTRATO, C.DESCRIPCION D_CONTRATO, TC.FECHA_FIN_CONTRATO, TC.ACEPTA_BONIF_REDU, CE.CODIGO_CENTRO CENTRO_TRABAJO, CE.NOMBRE D_CENTRO_TRABAJO, '" & TextoSql(propuesta.Usuario_propuesta) & "'," & pUsuario_fecha_propuesta & " " &
                    "FROM LIBRA.RH_TRABAJADORES T INNER JOIN LIBRA.RH_TRABAJADOR_CONTRATOS TC ON T.EMPRESA = TC.EMPRESA AND T.SUBEMPRESA = TC.SUBEMPRESA AND T.CODIGO_TRABAJADOR = TC.CODIGO_TRABAJADOR INNER JOIN LIBRA.RH_CONTRATOS_CAB C ON C.CLAVE_CONTRATO = TC.CLAVE_CONTRATO AND C.CLAVE_SUBCONTRATO = TC.CLAVE_SUBCONTRATO INNER JOIN LIBRA.RH_TRABAJADOR_CENTROS TCE ON T.EMPRESA = TCE.EMPRESA AND T.SUBEMPRESA = TCE.SUBEMPRESA AND T.CODIGO_TRABAJADOR = TCE.CODIGO_TRABAJADOR   " &
                    "LEFT JOIN LIBRA.RH_CENTROS CE ON CE.CODIGO_EMPRESA = TCE.EMPRESA AND CE.CODIGO_SUBEMPRESA = TCE.SUBEMPRESA AND CE.CODIGO_CENTRO = TCE.CENTRO_TRABAJO   " &
                    "WHERE T.DNI like '%" & TextoSql(propuesta.Dni) & "%' AND T.EMPRESA = '" & TextoSql(propuesta.Codigo_empresa) & "' AND T.SUBEMPRESA ='" & TextoSql(propuesta.Codigo_subempresa) & "' AND TC.FECHA_VALIDEZ = (SELECT MAX (FECHA_VALIDEZ) FROM LIBRA.RH_TRABAJADOR_CONTRATOS WHERE EMPRESA = TC.EMPRESA AND SUBEMPRESA = TC.SUBEMPRESA AND CODIGO_TRABAJADOR = TC.CODIGO_TRABAJADOR AND FECHA_VALIDEZ <= " & ObtenerFechaOracle(propuesta.Fecha_Validez) & ") " &
                    "AND TCE.FECHA_VALIDEZ = (SELECT MAX (FECHA_VALIDEZ) FROM LIBRA.RH_TRABAJADOR_CENTROS WHERE EMPRESA = TCE.EMPRESA AND TCE.SUBEMPRESA = SUBEMPRESA AND CODIGO_TRABAJADOR = TCE.CODIGO_TRABAJADOR AND FECHA_VALIDEZ <= " & ObtenerFechaOracle(propuesta.Fecha_Validez) & ")"
                WebService.InsercionUpdate(instruccion_actuzliza, My.Settings.Password)
                resultadoEstados = True
            End If
        Catch ex As Exception
            resultado = False
            ' Whichever statement failed, the hours rows for this process and date are deleted.
            eliminiarRegistroTabla__RH_CNT_TRAB_CONTRAT_HORAS_LIBRA(propuesta.Codigo_proceso, propuesta.Codigo_fecha)
        End Try

        Return resultado And resultadoEstados

    End Function

    Private Function TextoSql(ByVal valor As String) As String
        ' Nothing becomes an empty string and each single quote is doubled, so ab'c becomes ab''c
        ' inside an SQL literal.
        Return If(valor, "").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Asks the web service to refresh the schedule-manager data for each installation, first for
    ''' the month before the selected one and then for the selected month. The first error shows a
    ''' message box and stops the remaining installations.
    ''' </summary>
    Private Sub ActualizarDelGestorHorarios(ByVal Instalaciones As List(Of Integer))
        Try

            Dim MesActual As String = ObtenerMesCombo()
            Dim AnoActual As String = ObtenerAnhoCombo()
            Dim MesAnterior As String = MesActual
            Dim AnoAnterior As String = AnoActual

            ' Overwrites MesAnterior and AnoAnterior, whose starting values are only placeholders.
            ObtenerMesAnterior(MesActual, AnoActual, MesAnterior, AnoAnterior)
            ' The check uses the ListaInstalaciones field, which is the list the button passes in
            ' as Instalaciones.
            If ListaInstalaciones.Count >= 1 Then
                For i = 0 To Instalaciones.Count - 1
                    WebService.ActualizarDelGestorHorarios(MesAnterior, AnoAnterior, Instalaciones(i), CodUsuario, My.Settings.Password)
                    WebService.ActualizarDelGestorHorarios(MesActual, AnoActual, Instalaciones(i), CodUsuario, My.Settings.Password)
                Next
            End If

        Catch ex As Exception
            ' Let the user know what went wrong.
            MessageBox.Show("There was an unexpected error in the application." + vbCrLf + "Error Desc: " & ex.Message, "Application Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Steps back one month with a wrap into the previous year, so month 01 of 2024 gives 12 and
    ''' 2023. The month is padded to two digits and the year is not. Non-numeric input makes
    ''' Convert.ToInt32 throw, which the caller's Try catches.
    ''' </summary>
    Private Sub ObtenerMesAnterior(ByRef mes As String, ByRef ano As String, ByRef Mes_Ant As String, ByRef Ano_Ant As String)
        Dim NumMes As Integer
        Dim NumAno As Integer
        NumMes = Convert.ToInt32(mes)
        NumAno = Convert.ToInt32(ano)
        NumMes = NumMes - 1

        If NumMes < 1 Then
            NumMes = 12
            NumAno = NumAno - 1
        End If
        Mes_Ant = NumMes.ToString("00")
        Ano_Ant = NumAno.ToString
    End Sub
    Private Sub cmd_ActualizardeGestor_Click(sender As Object, e As EventArgs) Handles cmd_ActualizardeGestor.Click
        ActualizarDelGestorHorarios(ListaInstalaciones)

    End Sub

#Region "Procedimientos para los gridPactados y gridDiasTrabajados"
    Private Sub CargarGridPactados(ByVal Instalaciones As String)
        Dim dtpactados As DataTable
        Dim row As String()
        ' FiltroFecha is a form-level field, and each grid load overwrites it with the current
        ' MMYYYY selection.
        FiltroFecha = ObtenerMesCombo() & ObtenerAnhoCombo()

        dtpactados = WebService.CargarGridPactados(FiltroFecha, Instalaciones, My.Settings.Password)
        grid_PreciosPactados.Rows.Clear()

        For i = 0 To dtpactados.Rows.Count - 1
            ' Only the first eight columns of the result are copied, as text; a result with fewer
            ' columns throws here.
            row = {dtpactados.Rows(i).Item(0).ToString, dtpactados.Rows(i).Item(1).ToString, dtpactados.Rows(i).Item(2).ToString, dtpactados.Rows(i).Item(3).ToString, dtpactados.Rows(i).Item(4).ToString, dtpactados.Rows(i).Item(5).ToString, dtpactados.Rows(i).Item(6).ToString, dtpactados.Rows(i).Item(7).ToString}
            grid_PreciosPactados.Rows.Add(row)
        Next
    End Sub

    Private Sub ColoreaGridPactados()
        Dim dtpactados As DataTable
        Dim c As Integer
        FiltroFecha = ObtenerMesCombo() & ObtenerAnhoCombo()
        ' The installations come from the centre selected in the combo at this moment, not from a
        ' parameter as in CargarGridPactados.
        Dim Instalaciones As String = ObtenerInstalaciones(ObtenerCodigoCentro(cbo_Instalacion.Text))
        dtpactados = WebService.ColoreaGridPactados(FiltroFecha, Instalaciones, My.Settings.Password)
        ' With no rows returned, the method exits before the column widths below are applied.
        If dtpactados.Rows.Count = 0 Then
            Exit Sub
        End If

        For f = 0 To grid_PreciosPactados.Rows.Count - 1
            For c = 0 To dtpactados.Rows.Count - 1
                ' A grid row is painted red when its CODIGO equals the CODIGO_PRODUCTOR of any
                ' returned row; the first match ends the search for that row.
                If grid_PreciosPactados.Rows(f).Cells.Item("CODIGO").Value = dtpactados.Rows(c).Item("CODIGO_PRODUCTOR").ToString Then
                    grid_PreciosPactados.Rows(f).DefaultCellStyle.BackColor = Color.Red
                    Exit For
                ElseIf c = dtpactados.Rows.Count Then
                    Exit For
                End If
            Next
        Next
        grid_PreciosPactados.Columns.Item(1).Width = 300
        grid_PreciosPactados.Columns.Item(0).Width = 100
    End Sub

    Private Function ComprobarPerfilUsuario(ByVal CodUsuario As Integer, ByVal Perfil As Byte) As Boolean
        ' CByte throws if the service returns something that is not a number from 0 to 255; the
        ' exception is not caught here.
        If CByte(WebService.ObtenerPerfilUsuario(CStr(CodUsuario), My.Settings.Password)) = Perfil Then
            Return True
        Else
            Return False
        End If
    End Function
    Private Sub ActualizaImportePactadosBD(ByVal CodigoTrabajador As String, ByVal FiltroFecha As String, ByVal PrecioHora As Double)
        Dim Consulta As String

        ' In one UPDATE, IMPORTE_CALCULADO keeps the previous IMPORTE, because SQL reads old
        ' values on the right-hand side. IMPORTE and IMPORTE_NUEVO become price times HORAS for
        ' each of the worker's rows in the MMYYYY month. For example, a price of 12,5 is sent as
        ' 12.5, and 40 hours gives 500.
        Consulta = "UPDATE TRABAJADORES_PRECIOS_PACTADOS SET IMPORTE_CALCULADO=IMPORTE, IMPORTE = " & Replace(PrecioHora, ",", ".") & " * HORAS, IMPORTE_NUEVO= " & Replace(PrecioHora, ",", ".") & " * HORAS
                  WHERE
                    CODIGO_TRABAJADOR = '" & TextoSql(CodigoTrabajador) & "' AND TO_CHAR(FECHA,'MMYYYY')='" & TextoSql(FiltroFecha) & "'"
        WebService.InsercionUpdate(Consulta, My.Settings.Password)
    End Sub

    Private Sub CargarGridDiasTrabajados(ByVal Instalaciones As String)
        Dim dtpactados As DataTable
        Dim row As String()
        FiltroFecha = ObtenerMesCombo() & ObtenerAnhoCombo()
        dtpactados = WebService.CargarDiasTrabajados(FiltroFecha, Instalaciones, My.Settings.Password)

        grid_DiasTrabajados.Rows.Clear()

        For i = 0 To dtpactados.Rows.Count - 1
            ' Columns are read by name, and a null value becomes an empty string through ToString.
            row = {dtpactados.Rows(i)("CODIGO_PRODUCTOR").ToString(), dtpactados.Rows(i)("NOMBRE").ToString(), dtpactados.Rows(i)("DIAS").ToString()}
            grid_DiasTrabajados.Rows.Add(row)
        Next
    End Sub

#End Region

End Class
