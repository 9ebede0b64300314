Imports System.Net.Http
Imports System.Net.Http.Headers
Imports Newtonsoft.Json

Partial Public Class Trabajadores
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds the selected month's overtime rows in TRABAJADOR_HORAS_EXTRA for the given centres
    ''' and then reads them back into Grid_Extra. Instalaciones is pasted straight after
    ''' "CENTRO_ID", so it must carry its own operator, for example "= 5" or "IN (1,2)". The method
    ''' also sets the shared FiltroFecha field, which the detail buttons of this form later pass to
    ''' their dialogs.
    ''' </summary>
    Private Sub CargarGridHorasExtras(Instalaciones As String)
        Dim QueryInsercionHrsExtraExtra As String
        Dim DtHorasExtras As DataTable
        Dim Query As String
        Dim QueryObtenerHoras As String
        Dim Fila() As String
        Dim DNITrabajador As String
        Dim PorcentajeJC As Double
        Dim DescripcionConcepto As String


        ' The value is compared with TO_CHAR(FECHA,'MMYYYY'), which pads the month to two digits.
        ' The combo month must therefore be zero-padded to match, for example "03" & "2024" gives
        ' "032024".
        FiltroFecha = ObtenerMesCombo() & ObtenerAnhoCombo()

        ''-----------------
        ''------ BORRADO DE LA TABLA DE HORAS EXTRAS
        Query = "DELETE TRABAJADOR_HORAS_EXTRA 
                    WHERE 
                       CODIGO_TRABAJADOR IN 
                       (SELECT CODIGO_PRODUCTOR_A3 FROM HORARIOS.TRABAJADOR WHERE CENTRO_ID " & Instalaciones & ") 
                       AND TO_CHAR(FECHA,'MMYYYY')='" & FiltroFecha & "' 
                       AND (CONCEPTO_LIBRA IS NULL OR CONCEPTO_LIBRA IN (188,187))"


        ' The delete has to run before the insert below. Without it, every load of the grid would
        ' add another copy of each worker's daily rows.
        WebService.InsercionUpdate(Query, My.Settings.Password)

        ''-- Actualizamos la tabla de horas extras
        QueryInsercionHrsExtraExtra = "SELECT CODIGO_PRODUCTOR_A3,TRUNC(FECHA) FECHA, SUM(HORAS_EXTRA) HORAS_EXTRA,SUM(PRECIO_EXTRA) PRECIO_EXTRA, CONCEPTO_LIBRA  ,  CENTRO_ID
                         FROM 
                         (   
                            SELECT T.CODIGO_PRODUCTOR_A3,FECHA,ROUND(DURACION/60,2) HORAS_EXTRA, ROUND((DURACION/60) * NVL(A.PRECIO_HORA,0),2) PRECIO_EXTRA,T.CENTRO_ID, 188 CONCEPTO_LIBRA   
                            FROM HORARIOS.PLANIFICACION_SALA P   
                            INNER JOIN HORARIOS.TRABAJADOR T ON (T.TRABAJADOR_ID = P.TRABAJADOR3_ID)   
                            INNER JOIN HORARIOS.TRABAJADOR_ACTIVIDAD A ON (A.TRABAJADOR_ID=P.TRABAJADOR3_ID AND A.ACTIVIDAD_ID=P.ACTIVIDAD_ID)  
                            LEFT JOIN HORARIOS.ACTIVIDAD B ON (B.ACTIVIDAD_ID=A.ACTIVIDAD_ID)
                            WHERE     
                                NOT TRABAJADOR3_ID IS NULL AND TRABAJADOR3_ID <> 0 AND T.CODIGO_PRODUCTOR_A3 <> '0' 
                                AND NOT CLAVE_INTERNA LIKE '39091750'
                                AND NOT T.CODIGO_PRODUCTOR_A3 IS NULL 
                                AND CODIGO_PRODUCTOR_A3 IN ( SELECT CODIGO_PRODUCTOR_A3 
                                                             FROM HORARIOS.TRABAJADOR 
                                                             WHERE CENTRO_ID " & Instalaciones & ") 
                                                                   AND TO_CHAR(FECHA,'MMYYYY')='" & FiltroFecha & "'
                        ) 
                        GROUP BY CODIGO_PRODUCTOR_A3,TRUNC(FECHA), CONCEPTO_LIBRA  ,  CENTRO_ID
                        UNION
                        SELECT CODIGO_PRODUCTOR_A3,TRUNC(FECHA) FECHA, SUM(HORAS_EXTRA) HORAS_EXTRA,SUM(PRECIO_EXTRA) PRECIO_EXTRA, CONCEPTO_LIBRA ,  CENTRO_ID
                        FROM 
                        (   
                            SELECT T.CODIGO_PRODUCTOR_A3,FECHA,ROUND(DURACION/60,2) HORAS_EXTRA, ROUND((DURACION/60) * NVL(A.PRECIO_HORA,0),2) PRECIO_EXTRA,T.CENTRO_ID , 187 CONCEPTO_LIBRA  
                            FROM HORARIOS.PLANIFICACION_SALA P   
                            INNER JOIN HORARIOS.TRABAJADOR T ON (T.TRABAJADOR_ID = P.TRABAJADOR3_ID)   
                            INNER JOIN HORARIOS.TRABAJADOR_ACTIVIDAD A ON (A.TRABAJADOR_ID=P.TRABAJADOR3_ID AND A.ACTIVIDAD_ID=P.ACTIVIDAD_ID)  
                            LEFT JOIN HORARIOS.ACTIVIDAD B ON (B.ACTIVIDAD_ID=A.ACTIVIDAD_ID)
                            WHERE     
                                NOT TRABAJADOR3_ID IS NULL AND TRABAJADOR3_ID <> 0 AND T.CODIGO_PRODUCTOR_A3 <> '0' 
                                AND   CLAVE_INTERNA LIKE '39091750'
                                AND NOT T.CODIGO_PRODUCTOR_A3 IS NULL AND   
                                CODIGO_PRODUCTOR_A3 IN ( SELECT CODIGO_PRODUCTOR_A3 
                                                         FROM HORARIOS.TRABAJADOR 
                                                         WHERE CENTRO_ID " & Instalaciones & ")
                                                               AND TO_CHAR(FECHA,'MMYYYY')='" & FiltroFecha & "'
                        ) 
                        GROUP BY CODIGO_PRODUCTOR_A3,TRUNC(FECHA), CONCEPTO_LIBRA,  CENTRO_ID "



        ' The INSERT column list must keep the same order as the SELECT columns: worker code, day,
        ' hours, amount, concept, centre.
        QueryObtenerHoras = "INSERT INTO TRABAJADOR_HORAS_EXTRA (CODIGO_TRABAJADOR,FECHA,HORAS,IMPORTE,CONCEPTO_LIBRA,  CENTRO_ID) 
                        ( " & QueryInsercionHrsExtraExtra & " )"
        WebService.InsercionUpdate(QueryObtenerHoras, My.Settings.Password)



        ' Reads the rows just written, aliased to CODIGO_PRODUCTOR, HORAS_EXTRA and PRECIO_EXTRA
        ' so the loop below can use those names. They are sorted by worker, so a worker's several
        ' days and concepts sit together in the grid.
        QueryInsercionHrsExtraExtra = "SELECT CODIGO_TRABAJADOR CODIGO_PRODUCTOR,FECHA,HORAS HORAS_EXTRA,IMPORTE PRECIO_EXTRA, CONCEPTO_LIBRA, CENTRO_ID 
                        FROM TRABAJADOR_HORAS_EXTRA 
                        WHERE CODIGO_TRABAJADOR IN 
                       (SELECT CODIGO_PRODUCTOR_A3 FROM HORARIOS.TRABAJADOR WHERE CENTRO_ID " & Instalaciones & ") AND TO_CHAR(FECHA,'MMYYYY')='" & FiltroFecha & "' 
                       AND (CONCEPTO_LIBRA IN (188,187 ))
                        ORDER BY CODIGO_PRODUCTOR "

        DtHorasExtras = WebService.ObtenerTabla(QueryInsercionHrsExtraExtra, My.Settings.Password)

        ' The grid is emptied first so that a reload replaces rows instead of appending to them.
        Grid_Extra.Rows.Clear()


        ' There is one grid row per worker, day and concept. Each row costs several AccesoBD
        ' lookups: the DNI from the worker code, the name from that DNI, and the JC percentage for
        ' the worker and FiltroFecha.
        For I As Integer = 0 To DtHorasExtras.Rows.Count - 1 Step 1
            DNITrabajador = AccesoBD.ObtenerDNITrabajadorBD(DtHorasExtras.Rows(I).Item("CODIGO_PRODUCTOR").ToString)
            PorcentajeJC = AccesoBD.ObtenerPorcetajeJC(DtHorasExtras.Rows(I).Item("CODIGO_PRODUCTOR").ToString, FiltroFecha)

            'Pasamos el concepto libra(código del producto extra-> en vez de mostrarlo con el código lo mostramos por nombre)
            Select Case DtHorasExtras.Rows(I).Item("CONCEPTO_LIBRA").ToString
                Case "188"
                    DescripcionConcepto = "188 - HORA EXTRA ADD"
                Case "187"
                    DescripcionConcepto = "187 - HORA EXTRA FORMADOR"
                ' The read query only returns concepts 187 and 188. This branch therefore only
                ' shows the raw code if that filter is widened.
                Case Else
                    DescripcionConcepto = DtHorasExtras.Rows(I).Item("CONCEPTO_LIBRA").ToString
            End Select


            ' The array order has to match the column order of Grid_Extra: code, name, centre,
            ' hours, amount, JC percentage, concept description.
            Fila = {DtHorasExtras.Rows(I).Item("CODIGO_PRODUCTOR").ToString,
                AccesoBD.ObtenerNombreTrabajadorBD(DNITrabajador),
                DtHorasExtras.Rows(I).Item("CENTRO_ID").ToString,
                DtHorasExtras.Rows(I).Item("HORAS_EXTRA").ToString,
                DtHorasExtras.Rows(I).Item("PRECIO_EXTRA").ToString,
                                PorcentajeJC.ToString, DescripcionConcepto}

            Grid_Extra.Rows.Add(Fila)
        Next

    End Sub

    ''' <summary>
    ''' Fills Grid_Nocturnidad with the night hours that the web service returns for the combo month
    ''' and year, the given centres and "ES". Each row holds the worker code, the name resolved
    ''' through the DNI, and the hours. Unlike CargarGridHorasExtras, this method leaves FiltroFecha
    ''' unchanged.
    ''' </summary>
    Private Sub CargarGridNocturnidad(Instalaciones As String)
        Dim Mes As String
        Dim DtTodos As DataTable
        Dim Año As String
        Dim DNITrabajador As String
        Dim Fila() As String
        Mes = ObtenerMesCombo()
        Año = ObtenerAnhoCombo()

        DtTodos = WebService.CargarHorasNocturnidad(Mes, Año, Instalaciones, My.Settings.Password, "ES")


        Grid_Nocturnidad.Rows.Clear()

        For I As Integer = 0 To DtTodos.Rows.Count - 1 Step 1

            DNITrabajador = AccesoBD.ObtenerDNITrabajadorBD(DtTodos.Rows(I).Item("CODIGO_PRODUCTOR").ToString)

            Fila = {DtTodos.Rows(I).Item("CODIGO_PRODUCTOR").ToString,
                    AccesoBD.ObtenerNombreTrabajadorBD(DNITrabajador),
               Math.Round(DtTodos.Rows(I).Item("HORAS"), 2).ToString
            }

            Grid_Nocturnidad.Rows.Add(Fila)
        Next
    End Sub

    ''' <summary>
    ''' Opens the agreed-price detail for the code in the first cell of the selected row. The month
    ''' passed is FiltroFecha from the last grid load, not whatever the combos show now.
    ''' </summary>
    Private Sub cmd_DetallePrecioPactado_Click(sender As Object, e As EventArgs) Handles cmd_DetallePrecioPactado.Click
        If grid_PreciosPactados.CurrentRow Is Nothing Then Exit Sub
        Dim FrmDetallePactos As New frmDetallePactados

        FrmDetallePactos.EstablecerCodProductor(grid_PreciosPactados.CurrentRow.Cells(0).Value)
        FrmDetallePactos.EstablecerMes(FiltroFecha)
        FrmDetallePactos.ShowDialog()
        ' The modal dialog is disposed as soon as it closes, because a form shown with ShowDialog
        ' is not disposed automatically.
        FrmDetallePactos.Dispose()

        FrmDetallePactos = Nothing

    End Sub

    ''' <summary>
    ''' Works the same way as the agreed-price detail: the code comes from cell 0 of the selected
    ''' row and the month is FiltroFecha.
    ''' </summary>
    Private Sub cmd_VerDetalleDiasTrabajados_Click(sender As Object, e As EventArgs) Handles cmd_VerDetalleDiasTrabajados.Click
        If grid_DiasTrabajados.CurrentRow Is Nothing Then Exit Sub
        Dim FrmDiasTrabajados As New DetalleDiasTrabajados

        FrmDiasTrabajados.EstablecerCodProductor(grid_DiasTrabajados.CurrentRow.Cells(0).Value)
        FrmDiasTrabajados.EstablecerMes(FiltroFecha)
        FrmDiasTrabajados.ShowDialog()
        FrmDiasTrabajados.Dispose()

        FrmDiasTrabajados = Nothing

    End Sub

    ''' <summary>
    ''' Passes the centre code taken from the centre combo, the first two cells of the selected
    ''' Grid_Datos row, FiltroFecha and that row's CAMBIO_MES_ANTERIOR cell to the worker detail
    ''' dialog.
    ''' </summary>
    Private Sub cmd_VerDetalleEnvioUnico_Click(sender As Object, e As EventArgs) Handles cmd_VerDetalleEnvioUnico.Click
        If Grid_Datos.CurrentRow Is Nothing Then Exit Sub
        Dim FrmDetalle As New DetalleTrabajador

        FrmDetalle.EstablecerInstalacion(Funciones.ObtenerCodigoCentro(cbo_Instalacion.Text))

        FrmDetalle.EstablecerTrabajador(Grid_Datos.CurrentRow.Cells(0).Value, Grid_Datos.CurrentRow.Cells(1).Value, FiltroFecha, Grid_Datos.CurrentRow.Cells("CAMBIO_MES_ANTERIOR").Value)
        FrmDetalle.ShowDialog()
        FrmDetalle.Dispose()


    End Sub

    ''' <summary>
    ''' Recomputes the stored vacation records for the combo month and the given centres. All stored
    ''' records for the month are removed first. Then each vacation period is widened to whole
    ''' weeks, given a weekly average of hours taken from the worker's earlier history, and inserted
    ''' again.
    ''' </summary>
    Private Sub CalculoVacaciones(Instalaciones As String, CodInstalacion As Integer)
        Dim FechaInicioCalculo As Date
        Dim PromedioVacaciones As Double
        Dim DtVacaciones As DataTable
        Dim Mes As String


        Mes = ObtenerMesCombo() & ObtenerAnhoCombo()

        DtVacaciones = WebService.ObtenerVacaciones(Mes, Instalaciones, My.Settings.Password)

        ' The month's records are cleared once before the loop so that running the calculation
        ' again does not stack duplicate rows.
        AccesoBD.EliminarVacacionesMes(Instalaciones, Mes)

        For I As Integer = 0 To DtVacaciones.Rows.Count - 1 Step 1
            Dim FechaInicioVacaciones As Date
            Dim FechaFinVacaciones As Date
            ' The start is moved back to the first day of its week and the end forward to the last
            ' day of its week. As a result, the stored range can reach into the neighbouring
            ' months.
            FechaInicioVacaciones = FuncionesAux.ObtenerPrimerDiaSemana(DtVacaciones.Rows(I).Item("FECHA_INICIO"))
            FechaFinVacaciones = FuncionesAux.ObtenerUltimoDiaSemana(DtVacaciones.Rows(I).Item("FECHA_FIN"))

            ''Obtenemos la fecha apartir de la cual se consideran los últimos 365 días
            FechaInicioCalculo = AccesoBD.ObtenerFechaInicioCalculoVacaciones(DtVacaciones.Rows(I).Item("CODIGO_PRODUCTOR"), Instalaciones, FechaInicioVacaciones)

            ''Obtenemos el promedio de horas por cada semana de vacaciones
            PromedioVacaciones = AccesoBD.obtenerPromedioVacaciones(DtVacaciones.Rows(I).Item("CODIGO_PRODUCTOR"), FechaInicioCalculo, DtVacaciones.Rows(I).Item("FECHA_INICIO"), Funciones.ObtenerPorcentajeReduccionAct(FechaInicioVacaciones, DtVacaciones.Rows(I).Item("CODIGO_PRODUCTOR")))

            ' Removes this worker's stored rows for the widened week range right before inserting,
            ' so the insert that follows leaves a single record for that range.
            AccesoBD.EliminarVacaciones(Instalaciones, FechaInicioVacaciones, FechaFinVacaciones, DtVacaciones.Rows(I).Item("CODIGO_PRODUCTOR"))

            ''Insertamos el registro calculado
            AccesoBD.InsercionVacaciones(Instalaciones, DtVacaciones.Rows(I).Item("CODIGO_PRODUCTOR"), FechaInicioVacaciones, FechaFinVacaciones, PromedioVacaciones * 60)

        Next
    End Sub


    Private Sub cmd_Vacaciones_Click(sender As Object, e As EventArgs) Handles cmd_Vacaciones.Click
    End Sub


    ''' <summary>
    ''' Rebuilds HORARIOS.TRABAJADOR_CONTRATO_LIBRA for the centre chosen in the combo. After all of
    ''' the centre's workers' rows are deleted, a set-based insert adds each worker's latest hire
    ''' (alta) before the month and first termination (baja) inside it. A loop then inserts one row
    ''' per alta returned by the web service and pairs it with that worker's baja through a shared
    ''' cursor over the bajas table.
    ''' </summary>
    Private Sub CrearTablaAltaBajaContratosLibra()
        Dim strQueryLibra As String
        Dim FechaInicioBaja As String
        Dim QueryInsercion As String
        Dim Query As String
        Dim CodTrabajador As String
        Dim DtAltas As DataTable
        Dim DtBajas As DataTable
        Dim FechaAlta As DateTime
        Dim FechaInicio, FechaFin As DateTime
        Dim ContBajas As Integer

        ' The string is converted to a date by VB's culture-dependent rules, so "01/MM/yyyy" is
        ' read as day first only under a day-first culture. The next two calls turn it into the
        ' first and last day of that month.
        FechaInicio = "01/" & ObtenerMesCombo() & "/" & ObtenerAnhoCombo()
        FechaInicio = FuncionesAux.ObtenerPrimerDiaMes(FechaInicio)
        FechaFin = FuncionesAux.ObtenerUltimoDiaMes(FechaInicio)

        ' This statement uses "=" with the single centre code from the combo, not an Instalaciones
        ' fragment.
        Query = "DELETE HORARIOS.TRABAJADOR_CONTRATO_LIBRA WHERE CODIGO_TRABAJADOR IN (SELECT CODIGO_PRODUCTOR FROM HORARIOS.TRABAJADOR WHERE CENTRO_ID=" & Funciones.ObtenerCodigoCentro(cbo_Instalacion.Text) & ")"
        WebService.InsercionUpdate(Query, My.Settings.Password)


        ' For each centre worker, ALTA takes the latest hire date before the month starts and BAJA
        ' takes the earliest termination inside the month. The LEFT JOIN leaves FECHA_BAJA null
        ' when there is no termination that month. For example, a hire on 15/02 and a termination
        ' on 10/03, with March selected, gives the row (15/02, 10/03).
        strQueryLibra = "SELECT ALTA.CODIGO_TRABAJADOR, FECHA_ALTA, (CASE WHEN FECHA_BAJA<FECHA_ALTA THEN NULL ELSE FECHA_BAJA END) FECHA_BAJA  FROM " &
                        "(SELECT CODIGO_TRABAJADOR,MAX(FECHA_VALIDEZ) FECHA_ALTA FROM LIBRA.RH_TRABAJADOR_ALTA_BAJA WHERE  TIPO_FECHA ='A' AND FECHA_VALIDEZ < " & Funciones.ObtenerFechaOracle(FechaInicio) & " GROUP BY CODIGO_TRABAJADOR) ALTA " &
                        "Left Join(SELECT CODIGO_TRABAJADOR, MIN(FECHA_VALIDEZ) FECHA_BAJA FROM LIBRA.RH_TRABAJADOR_ALTA_BAJA WHERE TIPO_FECHA ='B' AND FECHA_VALIDEZ >= " & Funciones.ObtenerFechaOracle(FechaInicio) & " AND FECHA_VALIDEZ <=" & Funciones.ObtenerFechaOracle(FechaFin) & " GROUP BY CODIGO_TRABAJADOR ) BAJA On (ALTA.CODIGO_TRABAJADOR=BAJA.CODIGO_TRABAJADOR) " &
                        "WHERE ALTA.CODIGO_TRABAJADOR IN (SELECT CODIGO_PRODUCTOR FROM HORARIOS.TRABAJADOR WHERE CENTRO_ID=" & Funciones.ObtenerCodigoCentro(cbo_Instalacion.Text) & ")"

        QueryInsercion = "INSERT INTO HORARIOS.TRABAJADOR_CONTRATO_LIBRA(CODIGO_TRABAJADOR,FECHA_ALTA,FECHA_BAJA) " & strQueryLibra

        WebService.InsercionUpdate(QueryInsercion, My.Settings.Password)

        strQueryLibra = "SELECT BAJA.CODIGO_TRABAJADOR, FECHA_BAJA FROM  " &
                        "(SELECT CODIGO_TRABAJADOR,MAX(FECHA_VALIDEZ) FECHA_BAJA FROM LIBRA.RH_TRABAJADOR_ALTA_BAJA WHERE TIPO_FECHA='B' AND FECHA_VALIDEZ >= " & Funciones.ObtenerFechaOracle(FechaInicio) & "  AND FECHA_VALIDEZ <= " & Funciones.ObtenerFechaOracle(FechaFin) & " GROUP BY CODIGO_TRABAJADOR) BAJA " &
                        "WHERE BAJA.CODIGO_TRABAJADOR IN (SELECT CODIGO_PRODUCTOR FROM HORARIOS.TRABAJADOR WHERE CENTRO_ID=" & Funciones.ObtenerCodigoCentro(cbo_Instalacion.Text) & ") " &
                        "And (BAJA.CODIGO_TRABAJADOR,FECHA_BAJA) Not IN (SELECT CODIGO_TRABAJADOR,FECHA_BAJA FROM HORARIOS.TRABAJADOR_CONTRATO_LIBRA) " &
                        "ORDER BY BAJA.CODIGO_TRABAJADOR, FECHA_BAJA"


        ' Both tables come from the web service for the same month and centre. The loop below
        ' walks them in step, so it relies on both being ordered by worker, with each worker's
        ' bajas in date order.
        DtAltas = WebService.ObtenerAltas(FechaInicio, FechaFin, Funciones.ObtenerCodigoCentro(cbo_Instalacion.Text), My.Settings.Password)
        DtBajas = WebService.ObtenerBajas(FechaInicio, FechaFin, Funciones.ObtenerCodigoCentro(cbo_Instalacion.Text), My.Settings.Password)

        ' ContBajas is the read position in DtBajas. It only moves forward, and only when a baja
        ' has been paired with a worker's alta.
        ContBajas = 0

        For I As Integer = 0 To DtAltas.Rows.Count - 1 Step 1
            CodTrabajador = DtAltas.Rows(I).Item("CODIGO_TRABAJADOR")
            FechaAlta = DtAltas.Rows(I).Item("FECHA_ALTA")

            ' A baja is only considered while the cursor is still inside DtBajas and the baja
            ' belongs to the same worker as the current alta. Otherwise the alta is stored with no
            ' end date.
            If DtBajas.Rows.Count > ContBajas Then

                If CodTrabajador = DtBajas.Rows(ContBajas).Item("CODIGO_TRABAJADOR") Then
                    FechaInicioBaja = Funciones.ObtenerFechaOracle(DtBajas.Rows(ContBajas).Item("FECHA_BAJA"))

                    ' If the worker was hired after this baja, that baja closes an earlier
                    ' contract. In that case the next baja is used if it belongs to the same
                    ' worker; otherwise the alta gets NULL.
                    If FechaAlta > DtBajas.Rows(ContBajas).Item("FECHA_BAJA") Then

                        If DtBajas.Rows.Count > ContBajas + 1 Then
                            If CodTrabajador = DtBajas.Rows(ContBajas + 1).Item("CODIGO_TRABAJADOR") Then
                                ContBajas = ContBajas + 1
                                FechaInicioBaja = Funciones.ObtenerFechaOracle(DtBajas.Rows(ContBajas).Item("FECHA_BAJA"))
                            Else
                                FechaInicioBaja = "NULL"
                            End If
                        Else
                            FechaInicioBaja = "NULL"
                        End If
                    End If

                    ' The cursor advances past the baja that was just used. For example, an alta
                    ' on 12/03 with bajas on 05/03 and 20/03 skips 05/03, takes 20/03, and leaves
                    ' the cursor after both.
                    ContBajas = ContBajas + 1
                Else
                    ' When the worker codes differ, the cursor stays where it is, so that baja is
                    ' checked again against the next alta.
                    FechaInicioBaja = "NULL"
                End If

            Else
                FechaInicioBaja = "NULL"
            End If

            QueryInsercion = "INSERT INTO HORARIOS.TRABAJADOR_CONTRATO_LIBRA(CODIGO_TRABAJADOR,FECHA_ALTA,FECHA_BAJA) "
            ' FechaInicioBaja already holds either an Oracle date expression or the literal NULL,
            ' so it is appended without quotes. Only the worker code is quoted.
            QueryInsercion = QueryInsercion & "VALUES ('" & CodTrabajador & "'," & Funciones.ObtenerFechaOracle(FechaAlta) & "," & FechaInicioBaja & ")"

            WebService.InsercionUpdate(QueryInsercion, My.Settings.Password)
        Next

    End Sub

    ''' <summary>
    ''' Rebuilds the contract table from HORARIOS.TRABAJADOR_LABORAL for the given centres. A
    ''' contract counts when it starts on or before the last day of the month and ends on or after
    ''' the first day. Each worker then gets one row, spanning the earliest start to the latest end
    ''' among those contracts. For example, contracts 01/02–10/03 and 20/03–30/04 give March the row
    ''' (01/02, 30/04).
    ''' </summary>
    Private Sub CrearTablaAltaBajaContratos(Instalaciones As String)
        Dim strQueryLibra As String
        Dim strQueryBorrado As String
        Dim QueryInsercion As String
        Dim FechaInicio, FechaFin As DateTime


        FechaInicio = "01/" & ObtenerMesCombo() & "/" & ObtenerAnhoCombo()
        FechaInicio = FuncionesAux.ObtenerPrimerDiaMes(FechaInicio)
        FechaFin = FuncionesAux.ObtenerUltimoDiaMes(FechaInicio)

        FiltroFecha = ObtenerMesCombo() & ObtenerAnhoCombo()

        ' Uses the same overlap test as the insert. This clears every stored row of exactly the
        ' workers that the insert will write again.
        strQueryBorrado = "DELETE HORARIOS.TRABAJADOR_CONTRATO_LIBRA WHERE CODIGO_TRABAJADOR IN (SELECT CODIGO_PRODUCTOR FROM HORARIOS.TRABAJADOR_LABORAL TL
                    WHERE TRUNC(TL.FECHA_INICIO) <= " & Funciones.ObtenerFechaOracle(FechaFin) & " AND TRUNC(TL.FECHA_FIN) >=  " & Funciones.ObtenerFechaOracle(FechaInicio) & "  AND
                      TL.CENTRO_ID " & Instalaciones & " AND NOT TL.CODIGO_PRODUCTOR IS NULL )"

        WebService.InsercionUpdate(strQueryBorrado, My.Settings.Password)

        strQueryLibra = "SELECT TL.CODIGO_PRODUCTOR  CODIGO_TRABAJADOR,MIN(TRUNC(TL.FECHA_INICIO)) FECHA_ALTA,MAX(TRUNC(TL.FECHA_FIN)) FECHA_BAJA 
                    FROM HORARIOS.TRABAJADOR_LABORAL TL
                    WHERE
                      TRUNC(TL.FECHA_INICIO) <= " & Funciones.ObtenerFechaOracle(FechaFin) & " AND TRUNC(TL.FECHA_FIN) >=  " & Funciones.ObtenerFechaOracle(FechaInicio) & "  AND
                      TL.CENTRO_ID " & Instalaciones & " AND NOT TL.CODIGO_PRODUCTOR  IS NULL 
                    GROUP BY  TL.CODIGO_PRODUCTOR "

        QueryInsercion = "INSERT INTO HORARIOS.TRABAJADOR_CONTRATO_LIBRA(CODIGO_TRABAJADOR,FECHA_ALTA,FECHA_BAJA) " & strQueryLibra

        WebService.InsercionUpdate(QueryInsercion, My.Settings.Password)

    End Sub

    ''' <summary>
    ''' Adjusts contract rows for workers with ERF/ERI incidences that overlap the given dates, in
    ''' three ordered steps. First those workers' rows are deleted, including workers whose
    ''' incidence has no end date. Next a new row starting the day after each ended incidence is
    ''' inserted. Finally, open or late end dates are capped at the centre's latest FECHA_CIERRE_EU.
    ''' </summary>
    Private Sub AnadirERTE(FechaInicio As Date, FechaFin As Date)
        Dim Query As String


        ''Borramos el registro de contrato de los trabajadores que tienen indicencia de ERT entre los fechas dadas
        Query = "DELETE HORARIOS.TRABAJADOR_CONTRATO_LIBRA WHERE CODIGO_TRABAJADOR IN 
                (SELECT I.TRABAJADOR FROM LIBRA.RH_INCIDENCIAS_LG I
                 WHERE
                  F_INICIO <= TO_DATE('" & FechaFin.ToString("dd/MM/yyyy") & "','DD/MM/YYYY') AND (F_FIN >= TO_DATE('" & FechaInicio.ToString("dd/MM/yyyy") & "','DD/MM/YYYY') 
                  OR F_FIN IS NULL ) 
                  AND SITUACION IN ('ERF','ERI')
               GROUP BY I.TRABAJADOR)"
        WebService.InsercionUpdate(Query, My.Settings.Password)

        ' The test F_FIN >= start is never true when F_FIN is null. Incidences without an end date
        ' are therefore deleted in the previous step but get no new row here.
        Query = "INSERT INTO HORARIOS.TRABAJADOR_CONTRATO_LIBRA (CODIGO_TRABAJADOR,FECHA_ALTA) 
                 SELECT I.TRABAJADOR, I.F_FIN + 1 FROM LIBRA.RH_INCIDENCIAS_LG I
                 WHERE           
                  F_INICIO <= TO_DATE('" & FechaFin.ToString("dd/MM/yyyy") & "','DD/MM/YYYY') AND F_FIN >= TO_DATE('" & FechaInicio.ToString("dd/MM/yyyy") & "','DD/MM/YYYY') 
                   AND SITUACION IN ('ERF','ERI')"
        WebService.InsercionUpdate(Query, My.Settings.Password)


        ' Sets FECHA_BAJA to the centre's latest closing date wherever it is empty or later than
        ' the day before that date. For example, a closing date of 31/03 turns both a null and
        ' 15/04 into 31/03, while 20/03 is kept.
        Query = "UPDATE HORARIOS.TRABAJADOR_CONTRATO_LIBRA TC SET FECHA_BAJA = (SELECT MAX(FECHA_CIERRE_EU) FROM INSTALACIONES WHERE CODINSTALACION=" & Funciones.ObtenerCodigoCentro(cbo_Instalacion.Text) & ")
               WHERE
                  (FECHA_BAJA IS NULL OR FECHA_BAJA > (SELECT MAX(FECHA_CIERRE_EU) -1 FROM INSTALACIONES WHERE CODINSTALACION=" & Funciones.ObtenerCodigoCentro(cbo_Instalacion.Text) & "))
                  AND TC.CODIGO_TRABAJADOR IN (SELECT CODIGO_TRABAJADOR FROM HORARIOS.TRABAJADOR WHERE CENTRO_ID=" & Funciones.ObtenerCodigoCentro(cbo_Instalacion.Text) & ")"

        WebService.InsercionUpdate(Query, My.Settings.Password)

    End Sub


    ''' <summary>
    ''' Finds termination records in the given range for the centre's workers whose (worker, date)
    ''' pair is not yet in the contract table. Each one is written as FECHA_BAJA on all of that
    ''' worker's contract rows. Because the results are ordered by date ascending, when a worker has
    ''' several such terminations, the latest one is written last and is the one that remains.
    ''' </summary>
    Private Sub CubrirBajasNoProcesadas(FechaInicio As Date, FechaFin As Date)
        Dim Query As String
        Dim DtTmpLibra As DataTable

        Query = "SELECT CODIGO_TRABAJADOR,FECHA_BAJA FROM  (SELECT CODIGO_TRABAJADOR,FECHA_VALIDEZ FECHA_BAJA FROM LIBRA.RH_TRABAJADOR_ALTA_BAJA WHERE TIPO_FECHA='B' AND FECHA_VALIDEZ >= " & Funciones.ObtenerFechaOracle(FechaInicio) & "  AND FECHA_VALIDEZ <= " & Funciones.ObtenerFechaOracle(FechaFin) & ") BAJA " &
                "WHERE BAJA.CODIGO_TRABAJADOR IN (SELECT CODIGO_PRODUCTOR FROM HORARIOS.TRABAJADOR WHERE CENTRO_ID=" & Funciones.ObtenerCodigoCentro(cbo_Instalacion.Text) & ") " &
                "And (BAJA.CODIGO_TRABAJADOR,FECHA_BAJA) Not IN (SELECT CODIGO_TRABAJADOR,FECHA_BAJA FROM HORARIOS.TRABAJADOR_CONTRATO_LIBRA) " &
                "ORDER BY FECHA_BAJA"

        DtTmpLibra = WebService.ObtenerTabla(Query, My.Settings.Password)

        For I As Integer = 0 To DtTmpLibra.Rows.Count - 1 Step 1

            Query = "UPDATE HORARIOS.TRABAJADOR_CONTRATO_LIBRA SET FECHA_BAJA= " & Funciones.ObtenerFechaOracle(DtTmpLibra.Rows(I).Item("FECHA_BAJA")) & " WHERE CODIGO_TRABAJADOR='" & DtTmpLibra.Rows(I).Item("CODIGO_TRABAJADOR") & "'"

            WebService.InsercionUpdate(Query, My.Settings.Password)

        Next
    End Sub


    ''' <summary>
    ''' For each ticked row with a non-zero proposal number, the proposal is deleted from the later
    ''' of two dates: the first day of the combo month and the row's FECHA_INICIO. For example, with
    ''' March selected, FECHA_INICIO 15/03 uses 15/03 and FECHA_INICIO 20/02 uses 01/03. The count
    ''' shown at the end is the number of delete calls made.
    ''' </summary>
    Private Sub cmd_EliminarPropuesta_Click(sender As Object, e As EventArgs) Handles cmd_EliminarPropuesta.Click
        Dim ContPropuestas As Integer
        Dim FechaInicio As Date
        Dim FechaPropuesta As Date

        ContPropuestas = 0

        'Recorremos el grid buscando los registros seleccionados, nos interesan los que son inferiores a la fecha actual
        For I As Integer = 0 To Grid_Datos.Rows.Count - 1 Step 1

            If Grid_Datos.Rows(I).Cells("ENVIAR").Value Then

                ' Val returns 0 for a blank or non-numeric cell, so rows without a proposal number
                ' are skipped.
                If Val(Grid_Datos.Rows(I).Cells("NUMPROPUESTA").Value) <> 0 Then

                    ''Recalculamos la fecha del mes seleccionado
                    FechaPropuesta = "01/" & ObtenerMesCombo() & "/" & ObtenerAnhoCombo()

                    ''La fecha a partir de la que eliminamos corresponde a la menor de las dos fechas (La correcta)
                    FechaInicio = Grid_Datos.Rows(I).Cells("FECHA_INICIO").Value

                    If FechaInicio > FechaPropuesta Then
                        FechaPropuesta = Grid_Datos.Rows(I).Cells("FECHA_INICIO").Value
                    End If

                    AccesoBD.eliminarPropuesta(Grid_Datos.Rows(I).Cells("CODIGO_PRODUCTOR").Value, FechaPropuesta, FechaInicio)

                    ContPropuestas = ContPropuestas + 1
                End If
            End If
        Next

        MsgBox(ContPropuestas & " propuestas eliminadas correctamente", MsgBoxStyle.Information)

    End Sub

    ''' <summary>
    ''' Builds the month from the combos at click time instead of using FiltroFecha. The dialog
    ''' therefore matches the month currently shown, even though CargarGridNocturnidad never updates
    ''' FiltroFecha.
    ''' </summary>
    Private Sub cmd_VerDetalleHNocturnidad_Click(sender As Object, e As EventArgs) Handles cmd_VerDetalleHNocturnidad.Click
        If Grid_Nocturnidad.CurrentRow Is Nothing Then Exit Sub
        Dim FrmDetalleNocturnidad As New frmDetalleHorasNoct
        Dim Año As String
        Dim Mes As String
        Dim Filtro As String

        Mes = ObtenerMesCombo()
        Año = ObtenerAnhoCombo()

        Filtro = Mes & Año


        FrmDetalleNocturnidad.EstablecerCodProductor(Grid_Nocturnidad.CurrentRow.Cells(0).Value)
        FrmDetalleNocturnidad.EstablecerMes(Filtro)
        FrmDetalleNocturnidad.ShowDialog()
        FrmDetalleNocturnidad.Dispose()

        FrmDetalleNocturnidad = Nothing


    End Sub
End Class
