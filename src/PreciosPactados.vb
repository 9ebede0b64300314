''' <summary>
''' Rebuilds, for one center and one month, the rows of CUADRO_PROMEDIOS_DETALLE on the HORARIOS
''' database. It does this by sending SQL text to a SOAP web service, with My.Settings.Password
''' attached to every call. ActualizarPreciosPactados turns the month and year strings into the
''' first and last day of the month and runs five steps in a fixed order. First it writes hour rows
''' per worker, day and activity. Then it deletes workers above half their daily hours, adds
''' vacation averages, adds a top-up to guaranteed hours, and replaces the rows of one form group
''' with their guaranteed hours. Each step after the first reads or removes rows that the earlier
''' steps wrote, so the call order matters.
''' </summary>
Module PreciosPactados
    Private Function PrimerDiaDelMes(ByVal Mes As String, ByVal Ano As String) As Date
        ' CDate parses the text with the current culture, so the result is day 1 of the month only
        ' where the culture reads day before month.
        Return CDate("01/" & Mes & "/" & Ano)
    End Function
    Public Function UltimoDiaDelMes(ByVal Mes As String, ByVal Ano As String) As Date
        ' Goes forward one month and back one day, which handles month lengths and leap years. For
        ' example, Mes "12" rolls into January of the next year and comes back to the 31st.
        Dim Fecha As Date = CDate("01/" & Mes & "/" & Ano)
        Fecha = DateAdd(DateInterval.Month, 1, Fecha)
        Fecha = DateAdd(DateInterval.Day, -1, Fecha)
        Return Fecha
    End Function
    Public Sub ActualizarPreciosPactados(ByVal CodInstalacion As Integer, ByVal Mes As String, ByVal Ano As String)
        Dim primer_dia_semanal As Date
        Dim ultimo_dia_semanal As Date

        ' Both bounds are whole dates with no time part; every step compares them against TRUNC of
        ' the stored dates.
        ultimo_dia_semanal = UltimoDiaDelMes(Mes, Ano)
        primer_dia_semanal = PrimerDiaDelMes(Mes, Ano)

        ' Must run first. It empties the date range and refills it, and every later step works on
        ' the rows it leaves.
        cuadroPreciosPactados_crearCuadrosPromediosDetalle(CodInstalacion, primer_dia_semanal, ultimo_dia_semanal)
        ' Runs after the fill because it sums the HORAS just inserted. It runs before the vacation
        ' rows are added, so those rows are never deleted by it.
        cuadroPreciosPactados_eliminarTrabaConPrecioPactMenorMediaJornada(CodInstalacion, primer_dia_semanal, ultimo_dia_semanal)
        cuadroPreciosPactados_anadirVacaciones(CodInstalacion, primer_dia_semanal, ultimo_dia_semanal)
        ' The guaranteed-hours top-up sums every row present at this point, including the vacation
        ' rows, which each add HORAS 1.
        cuadroPreciosPactados_horasGarantizadas(CodInstalacion, primer_dia_semanal, ultimo_dia_semanal)
        ' Runs last, so its delete also removes any vacation or top-up rows written above for the
        ' workers it handles.
        cuadroPreciosPactados_maxHorasIgualAHorasGarantizadas(CodInstalacion, primer_dia_semanal, ultimo_dia_semanal)


    End Sub


    Public Sub cuadroPreciosPactados_crearCuadrosPromediosDetalle(ByVal CodInstalacion As Integer, ByVal primer_dia_semanal As Date, ByVal ultimo_dia_semanal As Date)
        Dim sqlEliminarCuadroDetalle As String

        Dim parteSqlNoExisteTrabaEnTurnoEspecial As String
        Dim parteSqlCentro As String
        Dim parteSQLCamposCuadroDetalleHeader As String
        Dim sqlParteSelect As String

        ' TRABAJADOR = 8462156
        ' EQUIPO = 8462157
        ' ENSAYO = 8462158
        ' VACACIONES = 8462159 ESTE NO SE TOCA
        ' PLANIFICADOR = 8462160
        ' COORDINADOR = 8462161

        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient


        ' Filters only by day, not by center, so rows of every center dated inside the range are
        ' removed before this center is refilled.
        sqlEliminarCuadroDetalle = " DELETE CUADRO_PROMEDIOS_DETALLE@HORARIOS WHERE TRUNC(FECHA) BETWEEN " & SQLValorDate(primer_dia_semanal) &
                                    " And " & SQLValorDate(ultimo_dia_semanal)


        ' Correlated subquery that uses the outer aliases T and P. Inside NOT IN it drops any
        ' planning row whose day falls within one of the worker's vacation ranges.
        parteSqlNoExisteTrabaEnTurnoEspecial = "Select T.TRABAJADOR_ID
                            FROM TRABAJADOR_VACACION@HORARIOS V1 
                            WHERE T.TRABAJADOR_ID = V1.TRABAJADOR_ID
                            And TRUNC(P.FECHA) BETWEEN  V1.FECHA_INICIO And V1.FECHA_FIN"


        ' A planning row has six worker slots, and an empty slot is NULL or 0. In the first block
        ' a worker gets the row only as the last filled slot among those tested, which are slots
        ' 1, 2, 5 and 6. For example, with slot 1 = 10, slot 2 = 20 and the rest 0, only 20
        ' counts. The second block also credits a worker in slot 1, 2, 5 or 6 whose
        ' TRABAJADOR_BAJA2 absence covers that day and whose reason contains either paid-leave
        ' text.
        parteSqlCentro = " FROM TRABAJADOR_ACTIVIDAD@HORARIOS TA, PLANIFICACION_SALA@HORARIOS P, CENTRO@HORARIOS C, TRABAJADOR@HORARIOS T, ACTIVIDAD@HORARIOS A
                 WHERE  C.CENTRO_ID = A.CENTRO_ID And
                 (
                   (
                        (
                             (TA.TRABAJADOR_ID = P.TRABAJADOR1_ID And (TRABAJADOR2_ID Is NULL Or TRABAJADOR2_ID = 0) And (TRABAJADOR3_ID Is NULL Or TRABAJADOR3_ID = 0) And (TRABAJADOR4_ID Is NULL Or TRABAJADOR4_ID = 0) And (TRABAJADOR5_ID Is NULL Or TRABAJADOR5_ID = 0) And (TRABAJADOR6_ID Is NULL Or TRABAJADOR6_ID = 0)) 
                             Or 
                             (TA.TRABAJADOR_ID = P.TRABAJADOR2_ID And (TRABAJADOR3_ID Is NULL Or TRABAJADOR3_ID = 0) And (TRABAJADOR4_ID Is NULL Or TRABAJADOR4_ID = 0) And (TRABAJADOR5_ID Is NULL Or TRABAJADOR5_ID = 0) And (TRABAJADOR6_ID Is NULL Or TRABAJADOR6_ID = 0))
                             Or
                             (TA.TRABAJADOR_ID = P.TRABAJADOR5_ID And  (TRABAJADOR6_ID Is NULL Or TRABAJADOR6_ID = 0))
                             Or
                             (TA.TRABAJADOR_ID = P.TRABAJADOR6_ID )
                         ) 
                   )                    
                   OR 
                   ( 
                       ((TA.TRABAJADOR_ID=P.TRABAJADOR1_ID) And (P.TRABAJADOR1_ID) IN (SELECT T.TRABAJADOR_ID FROM TRABAJADOR_BAJA2@HORARIOS B WHERE (B.MOTIVO Like '%PERMISOS RETRIBUIDOS%' OR B.MOTIVO Like '%AUSENCIAS RETRIBUIDAS%' ) AND B.TRABAJADOR_ID = T.TRABAJADOR_ID AND TRUNC(P.FECHA) BETWEEN trunc(B.FECHA_INICIO) AND trunc(B.FECHA_FIN)))
                       Or 
                       ((TA.TRABAJADOR_ID = P.TRABAJADOR2_ID) And (P.TRABAJADOR2_ID) IN (SELECT T.TRABAJADOR_ID FROM TRABAJADOR_BAJA2@HORARIOS B WHERE (B.MOTIVO Like '%PERMISOS RETRIBUIDOS%' OR B.MOTIVO Like '%AUSENCIAS RETRIBUIDAS%' ) AND B.TRABAJADOR_ID = T.TRABAJADOR_ID AND TRUNC(P.FECHA) BETWEEN trunc(B.FECHA_INICIO) AND trunc(B.FECHA_FIN)))                   
                       Or 
                       ((TA.TRABAJADOR_ID = P.TRABAJADOR5_ID) And (P.TRABAJADOR5_ID) IN (SELECT T.TRABAJADOR_ID FROM TRABAJADOR_BAJA2@HORARIOS B WHERE (B.MOTIVO Like '%PERMISOS RETRIBUIDOS%' OR B.MOTIVO Like '%AUSENCIAS RETRIBUIDAS%' ) AND B.TRABAJADOR_ID = T.TRABAJADOR_ID AND TRUNC(P.FECHA) BETWEEN trunc(B.FECHA_INICIO) AND trunc(B.FECHA_FIN)))                   
                       Or 
                       ((TA.TRABAJADOR_ID = P.TRABAJADOR6_ID) And (P.TRABAJADOR6_ID) IN (SELECT T.TRABAJADOR_ID FROM TRABAJADOR_BAJA2@HORARIOS B WHERE (B.MOTIVO Like '%PERMISOS RETRIBUIDOS%' OR B.MOTIVO Like '%AUSENCIAS RETRIBUIDAS%' ) AND B.TRABAJADOR_ID = T.TRABAJADOR_ID AND TRUNC(P.FECHA) BETWEEN trunc(B.FECHA_INICIO) AND trunc(B.FECHA_FIN)))                   )                    
                )
                And  T.TRABAJADOR_ID=TA.TRABAJADOR_ID And T.CENTRO_ID= " & CodInstalacion & "
                And P.ACTIVIDAD_ID = TA.ACTIVIDAD_ID And TRUNC(P.FECHA) BETWEEN " & SQLValorDate(primer_dia_semanal) & " And " & SQLValorDate(ultimo_dia_semanal) & "
                And TA.TRABAJADOR_ID  Not In (" & parteSqlNoExisteTrabaEnTurnoEspecial & ")
                And  TA.ACTIVIDAD_ID = A.ACTIVIDAD_ID And  T.ID_FORM_H_PACTADAS Not In (8462199) "


        ' The column order here must match the select list in sqlParteSelect, because the INSERT
        ' maps columns by position.
        parteSQLCamposCuadroDetalleHeader = " INSERT INTO CUADRO_PROMEDIOS_DETALLE@HORARIOS  (CENTRO_ID, FECHA,TRABAJADOR_ID, CODIGO_PRODUCTOR, ACTIVIDAD_ID, ACTIVIDAD, PRECIO_HORA, HORAS, TOTAL) "

        ' DURACION is summed and divided by 60, and the values become text with a comma as the
        ' decimal mark. For example, 150 minutes at 12.5 gives HORAS "2,5" and TOTAL "31,25".
        sqlParteSelect = " Select A.CENTRO_ID, trunc(P.FECHA) FECHA, T.TRABAJADOR_ID,T.CODIGO_PRODUCTOR, A.ACTIVIDAD_ID ACTIVIDAD_ID, A.NOMBRE ACTIVIDAD, REPLACE (to_char(TA.PRECIO_HORA), '.',',') PRECIO_HORA , REPLACE(TO_CHAR(SUM(P.DURACION)/60),'.' , ',') HORAS, REPLACE(TO_CHAR(TA.PRECIO_HORA*SUM(P.DURACION)/60), '.',',') TOTAL "

        ' Yields one row per center, day, worker, activity and hourly price.
        Dim Actividad As String = " GROUP BY A.CENTRO_ID,  trunc(P.FECHA), T.TRABAJADOR_ID, T.CODIGO_PRODUCTOR, A.ACTIVIDAD_ID,A.NOMBRE, TA.PRECIO_HORA"
        Dim sqlDatos As String
        ' Activities with no positive agreed price are left out, so they never reach the detail
        ' table.
        sqlDatos = sqlParteSelect & parteSqlCentro & " AND TA.PRECIO_HORA > 0 " & Actividad


        ' The delete and the insert are sent as two separate calls, and the delete goes first so
        ' the new rows are not removed with the old ones.
        ws.InsercionUpdate(sqlEliminarCuadroDetalle, My.Settings.Password)
        ws.InsercionUpdate(parteSQLCamposCuadroDetalleHeader & sqlDatos, My.Settings.Password)

    End Sub
    ''' <summary>
    ''' Deletes every row in the period for center workers whose form id is 8462198 or 8462158 and
    ''' whose summed HORAS exceed half of HORAS_JORNADA. The comparison uses the latest validity
    ''' date of their agreement and their most recent labor record. For example, a value of 8 gives
    ''' a half of 4, so 4.5 summed hours removes all of that worker's rows. The outer delete filters
    ''' by worker and day only, not by center.
    ''' </summary>
    Public Sub cuadroPreciosPactados_eliminarTrabaConPrecioPactMenorMediaJornada(ByVal CodInstalacion As Integer, ByVal primer_dia_semanal As Date, ByVal ultimo_dia_semanal As Date)

        Dim sql As String = ""
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient

        'SE ELIMINAN AQUELLOS TRABAJADORES CON PRECIOS PACTADOS QUE SE HA LUCIDO MÁS DE MEDIA JORNADA PARA QUE NO SE LES PAGAN HORAS EXTRA
        sql = "DELETE From CUADRO_PROMEDIOS_DETALLE@HORARIOS Where TRUNC(FECHA)  BETWEEN " & SQLValorDate(primer_dia_semanal) & " AND " & SQLValorDate(ultimo_dia_semanal) & " AND TRABAJADOR_ID IN (
        Select TRABAJADOR_ID
        FROM
        (
            Select C.TRABAJADOR_ID, LIBRA.HORAS_JORNADA/2 MEDIA_JORNADA, SUM(HORAS) HORAS_REALIZADAS
            From CUADRO_PROMEDIOS_DETALLE@HORARIOS C INNER Join TRABAJADOR_LABORAL@HORARIOS TL ON C.TRABAJADOR_ID = TL.TRABAJADOR_ID
            INNER Join TRABAJADOR@HORARIOS T ON T.TRABAJADOR_ID = C.TRABAJADOR_ID
            INNER Join CONVENIO_LIBRA_HORARIOS@HORARIOS HORARIOS ON  HORARIOS.CONVENIO_ID_HORARIOS = TL.CONVENIO_ID
            INNER Join LIBRA.RH_CONVENIOS_FECHAS LIBRA  ON LIBRA.CODIGO_CONVENIO = HORARIOS.CONVENIO_ID_LIBRA
            WHERE FECHA_VALIDEZ = (SELECT MAX(FECHA_VALIDEZ) FROM LIBRA.RH_CONVENIOS_FECHAS WHERE CODIGO_CONVENIO = HORARIOS.CONVENIO_ID_LIBRA)
            And TL.FECHA_INICIO = (SELECT MAX(FECHA_INICIO) FROM TRABAJADOR_LABORAL@HORARIOS WHERE TRABAJADOR_ID = TL.TRABAJADOR_ID)
            And TRUNC(FECHA) BETWEEN " & SQLValorDate(primer_dia_semanal) & " AND " & SQLValorDate(ultimo_dia_semanal) & "
            And  T.ID_FORM_H_PACTADAS IN (8462198,8462158)  AND C.CENTRO_ID = " & CodInstalacion & " 
            GROUP BY C.TRABAJADOR_ID, LIBRA.HORAS_JORNADA
            ORDER BY C.TRABAJADOR_ID
        )
        WHERE HORAS_REALIZADAS > MEDIA_JORNADA 
       ) "

        ' All of the worker's rows in the range go, not just the hours above the half day.
        ws.InsercionUpdate(sql, My.Settings.Password)

    End Sub
    ''' <summary>
    ''' Adds one PROMEDIO VACACIONES row for each vacation that starts inside the period. Its TOTAL
    ''' is the worker's weekly average of hours worked between the calculation start and the day
    ''' before the vacation.
    ''' </summary>
    Public Sub cuadroPreciosPactados_anadirVacaciones(ByVal CodInstalacion As Integer, ByVal primer_dia_semana As Date, ByVal ultimo_dia_semana As Date)
        Dim arrTrabajadorVacaciones() As trabajadorPromedioVacacion
        Dim sql As String
        Dim sql2 As String
        Dim NumDiasCalculo As Integer
        Dim numTotalHorasAño As Double
        Dim promedioTrabajoAñoCompleto As Double
        Dim fechaInicioCalculo As Date
        Dim fechaFinCalculo As Date

        Dim noExisteTrabajadorEnTurno As String

        'En esta consulta buscamos los trabajadores que han cogido vacaciones en el periodo semanal
        arrTrabajadorVacaciones = obtenerDatosdeTrabajadoresDeVacaciones(CodInstalacion, primer_dia_semana, ultimo_dia_semana)

        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient

        ' Nothing comes back only when the service returned no table. An empty table gives a
        ' zero-length array, so the loop below simply runs no times.
        If IsNothing(arrTrabajadorVacaciones) Then
            Exit Sub
        End If


        ' Same exclusion as in the monthly fill, also limited to this center: days the worker
        ' spent on vacation are not counted in the hour sum.
        noExisteTrabajadorEnTurno = "Select T.TRABAJADOR_ID FROM TRABAJADOR_VACACION@HORARIOS V1 WHERE T.TRABAJADOR_ID = V1.TRABAJADOR_ID And TRUNC(P.FECHA) BETWEEN  V1.FECHA_INICIO And V1.FECHA_FIN AND T.CENTRO_ID =" & CodInstalacion
        ' There is one iteration per vacation row, so a worker with two vacations starting in the
        ' period gets two rows.
        For p As Long = 0 To arrTrabajadorVacaciones.Count - 1

            fechaInicioCalculo = arrTrabajadorVacaciones(p).fechaInicioCalculo
            fechaFinCalculo = arrTrabajadorVacaciones(p).fechaFinCalculo
            ' Reset per row so that a worker skipped by the check below inserts 0 rather than the
            ' previous worker's average.
            promedioTrabajoAñoCompleto = 0


            'EN ESTA CONSULTA CALCULAMOS LAS HORAS Y EL PRECIO QUE NOS HA SALIDO EL TRABAJADOR EN EL AÑO
            sql = " Select nvl(REPLACE(TO_CHAR(SUM(P.DURACION)/60),'.' , ','), 0) HORAS 
                    FROM TRABAJADOR_ACTIVIDAD@HORARIOS TA, PLANIFICACION_SALA@HORARIOS P, CENTRO@HORARIOS C, TRABAJADOR@HORARIOS T, ACTIVIDAD@HORARIOS A
                    WHERE  C.CENTRO_ID=A.CENTRO_ID And T.TRABAJADOR_ID = " & arrTrabajadorVacaciones(p).trabajadorId & " And  ( 
                            (TA.TRABAJADOR_ID = P.TRABAJADOR1_ID And (TRABAJADOR2_ID Is NULL Or TRABAJADOR2_ID = 0) And (TRABAJADOR3_ID Is NULL Or TRABAJADOR3_ID = 0) And (TRABAJADOR4_ID Is NULL Or TRABAJADOR4_ID = 0) And (TRABAJADOR6_ID Is NULL Or TRABAJADOR6_ID = 0) And (TRABAJADOR5_ID Is NULL Or TRABAJADOR5_ID = 0)) 
                            Or (TA.TRABAJADOR_ID = P.TRABAJADOR2_ID And (TRABAJADOR3_ID Is NULL Or TRABAJADOR3_ID = 0) And (TRABAJADOR4_ID Is NULL Or TRABAJADOR4_ID = 0))
                            ) 
                    And  T.TRABAJADOR_ID=TA.TRABAJADOR_ID 
                    And P.ACTIVIDAD_ID = TA.ACTIVIDAD_ID And TRUNC(P.FECHA) BETWEEN " & SQLValorDate(fechaInicioCalculo) & " And " & SQLValorDate(fechaFinCalculo) & "
                    And TA.TRABAJADOR_ID  Not In (" & noExisteTrabajadorEnTurno & ")                    
                    And  TA.ACTIVIDAD_ID = A.ACTIVIDAD_ID "

            ' The query counts only slot 1 with all other slots empty, or slot 2 with slots 3 and
            ' 4 empty. NVL makes it return "0" when nothing matches. The text uses a comma decimal
            ' mark, and CDbl reads it with the current culture.
            numTotalHorasAño = CDbl(ws.DevolverString(sql, My.Settings.Password))


            'ESTO ES EL CALCULO DE LOS DIAS ENTRE LAS FECHAS PARA PODER CALCULAR LAS HORAS REALES QUE HA HECHO EL CHICO TRABAJANDO
            NumDiasCalculo = DateDiff("D", fechaInicioCalculo, arrTrabajadorVacaciones(p).fechaInicioVacacion)

            ' The divisor matches the summed span because fechaFinCalculo is the day before
            ' fechaInicioVacacion. A span from day 1 to day 60 gives 60 days for both.
            If NumDiasCalculo <> 0 And Not arrTrabajadorVacaciones(p).esFechaInicioCalculoNula Then
                ' The hours from the days before the vacation are averaged and scaled to a week.
                ' Example: 120 hours over 60 days gives 120 / 60 * 7 = 14. With zero days, or no
                ' calculation start date, the value stays 0.
                promedioTrabajoAñoCompleto = numTotalHorasAño / NumDiasCalculo * 7
            End If

            Try

                ' Dated on the first day of the period with ACTIVIDAD_ID 0 and PRECIO_HORA and
                ' HORAS both 1, so TOTAL carries the average. Single quotes in the producer code
                ' are doubled. The comma from ToString is swapped for a dot so the SQL reads a
                ' number, for example 14,5 becomes 14.5.
                sql2 = " INSERT INTO CUADRO_PROMEDIOS_DETALLE@HORARIOS  (CENTRO_ID, FECHA,TRABAJADOR_ID, CODIGO_PRODUCTOR, ACTIVIDAD_ID, ACTIVIDAD, PRECIO_HORA, HORAS, TOTAL) 
            VALUES (" & arrTrabajadorVacaciones(p).centroId & "," & SQLValorDate(primer_dia_semana) & "," & arrTrabajadorVacaciones(p).trabajadorId & ",'" & Replace(arrTrabajadorVacaciones(p).codigoProductor, "'", "''") & "', 0, 'PROMEDIO VACACIONES'
                    , 1, 1," & promedioTrabajoAñoCompleto.ToString().Replace(",", ".") & ")"
                ws.InsercionUpdate(sql2, My.Settings.Password)
            Catch ex As Exception
                ' A failed insert shows a box with the cause and the loop moves on, so the other
                ' workers still get their rows.
                MsgBox("error: " & ex.Message)
            End Try


        Next

    End Sub
    ''' <summary>
    ''' Sums HORAS and TOTAL per worker over all rows in the period and keeps only workers with a
    ''' positive TOTAL. For those under HORAS_PACTADAS_GARANTIZADAS it inserts the shortfall at 13.8
    ''' per hour. For example, 20 guaranteed and 14 worked gives HORAS 6 and TOTAL 82.8. Workers
    ''' with form id 8462158 or no guaranteed hours are skipped, and so are workers with no rows.
    ''' </summary>
    Public Sub cuadroPreciosPactados_horasGarantizadas(ByVal CodInstalacion As Integer, ByVal primer_dia_semana As Date, ByVal ultimo_dia_semana As Date)
        Dim sql As String
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient

        ' The inner sum is not limited by center. Only the outer join to TRABAJADOR restricts the
        ' result to workers of CodInstalacion.
        sql = "  insert INTO CUADRO_PROMEDIOS_DETALLE@HORARIOS (CENTRO_ID, FECHA, TRABAJADOR_ID, CODIGO_PRODUCTOR, ACTIVIDAD_ID, PRECIO_HORA, HORAS, TOTAL, ACTIVIDAD) 
                Select T.CENTRO_ID, " & SQLValorDate(primer_dia_semana) & " fecha, T.TRABAJADOR_ID, T.CODIGO_PRODUCTOR, 0 ACTIVIDAD_ID, 13.8 PRECIO_HORA, (HORAS_PACTADAS_GARANTIZADAS - HORAS ) HORAS, (HORAS_PACTADAS_GARANTIZADAS - HORAS ) *13.8 TOTAL, 'DIF HORAS GARANTIZADO' ACTIVIDAD
                FROM(
                Select DISTINCT T.NIF, T.TRABAJADOR_ID, T.NOMBRE, C.CODIGO_PRODUCTOR, NVL(SUM(HORAS), 0) HORAS, NVL(SUM(TOTAL), 0) TOTAL 
                From CUADRO_PROMEDIOS_DETALLE@HORARIOS C INNER Join TRABAJADOR@HORARIOS T On T.TRABAJADOR_ID = C.TRABAJADOR_ID
                Left Join SIDECU1.INSTALACIONES I On C.CENTRO_ID =  I.CODINSTALACION
                WHERE TRUNC(C.FECHA) BETWEEN " & SQLValorDate(primer_dia_semana) & "  And " & SQLValorDate(ultimo_dia_semana) & "
                            GroUP BY T.NIF, T.TRABAJADOR_ID, T.NOMBRE, C.CODIGO_PRODUCTOR, I.NOMBRE
                HAVING SUM(TOTAL) > 0 
                ORDER BY T.NOMBRE
                ) C INNER JOIN TRABAJADOR@HORARIOS T ON C.TRABAJADOR_ID = T.TRABAJADOR_ID 
                WHERE HORAS < HORAS_PACTADAS_GARANTIZADAS and HORAS_PACTADAS_GARANTIZADAS > 0 and T.ID_FORM_H_PACTADAS NOT IN (8462158) AND T.CENTRO_ID=" & CodInstalacion

        ws.InsercionUpdate(sql, My.Settings.Password)

    End Sub
    ''' <summary>
    ''' For active workers of this center with form id 8462218, replaces whatever rows they have in
    ''' the period with a single HORAS GARANTIZADAS row at 13.8 per hour. For example, 25 guaranteed
    ''' hours gives TOTAL 345.
    ''' </summary>
    Public Sub cuadroPreciosPactados_maxHorasIgualAHorasGarantizadas(ByVal CodInstalacion As Integer, ByVal primer_dia_semana As Date, ByVal ultimo_dia_semana As Date)
        Dim sql As String
        Dim sqlEliminar As String
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient
        ' Compares C.FECHA without TRUNC. The rows written by the earlier steps carry whole dates,
        ' so all of them fall inside the range. The delete does not check ACTIVO, while the insert
        ' does.
        sqlEliminar = " delete from ( SELECT * FROM  CUADRO_PROMEDIOS_DETALLE@HORARIOS C INNER JOIN TRABAJADOR@HORARIOS T ON T.TRABAJADOR_ID = C.TRABAJADOR_ID 
                WHERE C.FECHA BETWEEN " & SQLValorDate(primer_dia_semana) & "  And " & SQLValorDate(ultimo_dia_semana) & " AND T.ID_FORM_H_PACTADAS = 8462218 AND T.CENTRO_ID=" & CodInstalacion & ")"


        sql = "  insert INTO CUADRO_PROMEDIOS_DETALLE@HORARIOS (CENTRO_ID, FECHA, TRABAJADOR_ID, CODIGO_PRODUCTOR, ACTIVIDAD_ID, PRECIO_HORA, HORAS, TOTAL, ACTIVIDAD) 
                select t.CENTRO_ID, " & SQLValorDate(primer_dia_semana) & " fecha, t.TRABAJADOR_ID, t.CODIGO_PRODUCTOR, 0 ACTIVIDAD_ID,  13.8 PRECIO_HORA, t.HORAS_PACTADAS_GARANTIZADAS HORAS, T.HORAS_PACTADAS_GARANTIZADAS *13.8 TOTAL, 'HORAS GARANTIZADAS' ACTIVIDAD 
                from  TRABAJADOR@HORARIOS T
                where T.ID_FORM_H_PACTADAS = 8462218 AND T.ACTIVO = 1 AND T.CENTRO_ID=" & CodInstalacion


        ' The delete must come first, otherwise it would remove the row the insert adds.
        ws.InsercionUpdate(sqlEliminar, My.Settings.Password)
        ws.InsercionUpdate(sql, My.Settings.Password)

    End Sub

    ''' <summary>
    ''' Holds one vacation row read by obtenerDatosdeTrabajadoresDeVacaciones. The calculation uses
    ''' the vacation start, the calculation bounds and the null flag.
    ''' </summary>
    Public Structure trabajadorPromedioVacacion
        Public centroId As Long
        Public trabajadorId As Long
        Public codigoProductor As String
        Public fechaUltimaVacaciones As Date
        Public ultimoContrato As Date
        Public fechaInicioVacacion As Date
        Public fechaInicioCalculo As Date
        ''' <summary>
        ''' A Date cannot hold Nothing, because assigning Nothing stores its default value. This
        ''' flag is what tells the average calculation that no start date exists.
        ''' </summary>
        Public esFechaInicioCalculoNula As Boolean
        Public fechaFinCalculo As Date
        Public promedioVacaciones As Double
        Public calculosDePromedios() As calculosDePromedios
    End Structure
    Public Structure calculosDePromedios
        Public fechaInicio As Date
        Public fechaFin As Date
        Public numDias As Long
        Public numHoras As Double
    End Structure

    'Cuando se añade una vacaiones
    Public Function obtenerDatosdeTrabajadoresDeVacaciones(ByVal CodInstalacion As Integer, ByVal fechaInicio As Date, ByVal fechaFin As Date) As trabajadorPromedioVacacion()
        ' Each row of the query is one vacation starting in the period for a center worker with
        ' form id 8462159 or 8462158. ULTIMA_VACACION is the day after the latest end of an
        ' earlier-started vacation, and ULTIMO_CONTRATO is the latest contract date for the
        ' producer code. The calculation start is the later of the two. If there is no earlier
        ' vacation it is the contract date, and if both are missing it is null. The end is the day
        ' before the vacation. For example, a vacation ending on day 10 and a contract on day 5
        ' give a start on day 11.
        Dim cmdSql As String
        Dim resultadoConsultaVacaciones As DataTable
        Dim arrConsultasVacaciones() As trabajadorPromedioVacacion
        ' Left as Nothing so the caller can tell "no table" apart from an empty result.
        Dim arrConsultasVacacionesNull() As trabajadorPromedioVacacion = Nothing
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient

#Region "Consultas"
        'Se obtiene el ultimo periodo entre la fecha de un contrato o una vacación. 
        cmdSql = " Select CENTRO_ID, TRABAJADOR_ID, CODIGO_PRODUCTOR, ULTIMA_VACACION,ULTIMO_CONTRATO, FECHA_VACACION, (Case When ULTIMA_VACACION IS NULL OR ULTIMA_VACACION < ULTIMO_CONTRATO Then  ULTIMO_CONTRATO Else ULTIMA_VACACION   End) FECHA_INICIO_CALCULO, FECHA_FIN_CALCULO
        FROM(
            Select T.CENTRO_ID, T.TRABAJADOR_ID, T.CODIGO_PRODUCTOR, 
                   (Select MAX(trunc(V1.FECHA_FIN) + 1) FROM TRABAJADOR_VACACION@HORARIOS V1 WHERE V1.TRABAJADOR_ID = T.TRABAJADOR_ID And TRUNC(V1.FECHA_INICIO) < " & SQLValorDate(fechaInicio) & " AND TRUNC(V1.FECHA_INICIO) < " & SQLValorDate(fechaInicio) & ") ULTIMA_VACACION,
                   (Select MAX(trunc(FECHA_CONTRATO)) FROM  LIBRA.RH_TRABAJADOR_CONTRATOS_HORAS WHERE CODIGO_TRABAJADOR = T.CODIGO_PRODUCTOR) ULTIMO_CONTRATO, 
                   TRUNC(V.FECHA_INICIO - 1) FECHA_FIN_CALCULO, trunc(v.fecha_inicio) FECHA_VACACION
            From TRABAJADOR_VACACION@HORARIOS V INNER Join TRABAJADOR@HORARIOS T On V.TRABAJADOR_ID = T.TRABAJADOR_ID
            Where  V.FECHA_INICIO BETWEEN " & SQLValorDate(fechaInicio) & " And " & SQLValorDate(fechaFin) & "
            AND  T.ID_FORM_H_PACTADAS In (8462159, 8462158) AND T.CENTRO_ID = " & CodInstalacion & "
       ) ORDER BY CENTRO_ID, TRABAJADOR_ID "


#End Region

        resultadoConsultaVacaciones = ws.ObtenerTabla(cmdSql, My.Settings.Password)

        If IsNothing(resultadoConsultaVacaciones) Then
            Return arrConsultasVacacionesNull
        Else
            ' The upper bound is Count - 1, so zero rows produce an empty array, not Nothing.
            ReDim arrConsultasVacaciones(resultadoConsultaVacaciones.Rows.Count - 1)

            For i As Long = 0 To resultadoConsultaVacaciones.Rows.Count - 1
                arrConsultasVacaciones(i).centroId = CLng(resultadoConsultaVacaciones.Rows(i)("CENTRO_ID"))
                arrConsultasVacaciones(i).trabajadorId = CLng(resultadoConsultaVacaciones.Rows(i)("TRABAJADOR_ID"))
                ' A null producer code leaves the field Nothing.
                If Not IsDBNull(resultadoConsultaVacaciones.Rows(i)("CODIGO_PRODUCTOR")) Then
                    arrConsultasVacaciones(i).codigoProductor = CStr(resultadoConsultaVacaciones.Rows(i)("CODIGO_PRODUCTOR"))
                End If
                'Aqui comprueba el los rabajadores que han cogido vacaciones si tiene alguna vacacion o contrato anterior a la actual. 

                If Not IsDBNull(resultadoConsultaVacaciones.Rows(i)("ULTIMA_VACACION")) Then
                    arrConsultasVacaciones(i).fechaUltimaVacaciones = CDate(resultadoConsultaVacaciones.Rows(i)("ULTIMA_VACACION"))
                Else
                    ' Assigning Nothing to a Date stores its default value, not a null.
                    arrConsultasVacaciones(i).fechaUltimaVacaciones = Nothing
                End If

                If Not IsDBNull(resultadoConsultaVacaciones.Rows(i)("ULTIMO_CONTRATO")) Then
                    arrConsultasVacaciones(i).ultimoContrato = CDate(resultadoConsultaVacaciones.Rows(i)("ULTIMO_CONTRATO"))
                Else
                    arrConsultasVacaciones(i).ultimoContrato = Nothing
                End If


                ' Sets the flag together with the date, because the average calculation depends on
                ' the flag and not on the date value.
                If Not IsDBNull(resultadoConsultaVacaciones.Rows(i)("FECHA_INICIO_CALCULO")) Then
                    arrConsultasVacaciones(i).fechaInicioCalculo = CDate(resultadoConsultaVacaciones.Rows(i)("FECHA_INICIO_CALCULO"))
                    arrConsultasVacaciones(i).esFechaInicioCalculoNula = False
                Else
                    arrConsultasVacaciones(i).fechaInicioCalculo = Nothing
                    arrConsultasVacaciones(i).esFechaInicioCalculoNula = True
                End If
                If Not IsDBNull(resultadoConsultaVacaciones.Rows(i)("FECHA_FIN_CALCULO")) Then
                    arrConsultasVacaciones(i).fechaFinCalculo = CDate(resultadoConsultaVacaciones.Rows(i)("FECHA_FIN_CALCULO"))
                Else
                    arrConsultasVacaciones(i).fechaInicioCalculo = Nothing
                End If
                ' If the vacation date is null, the field keeps its default value.
                If Not IsDBNull(resultadoConsultaVacaciones.Rows(i)("FECHA_VACACION")) Then
                    arrConsultasVacaciones(i).fechaInicioVacacion = CDate(resultadoConsultaVacaciones.Rows(i)("FECHA_VACACION"))
                End If
            Next
            ' Rows keep the query's order, by center and then by worker.
            Return arrConsultasVacaciones
        End If


    End Function


End Module
