' STAND-IN (sustituto) del cliente del servicio web SOAP remoto WebService1 (Oracle detrás).
' El servicio no se puede tener aquí: esta clase, compilada con el programa, hace su trabajo sobre
' un PostgreSQL local (ver BaseDatos.vb). Cada operación dice qué tablas lee y qué regla aplica.

Namespace WebServiceEnvioUnico

    Public Class WebService1SoapClient


#Region "SQL del programa"
        ' Ejecuta una consulta del programa y devuelve sus filas.
        Public Function ObtenerTabla(ByVal Sql As String, ByVal Pass As String) As DataTable
            Return BaseDatos.Tabla(BaseDatos.Traducir(Sql))
        End Function

        ' Primera columna de la primera fila; "0" si no hay fila o es NULL.
        Public Function DevolverString(ByVal Sql As String, ByVal Pass As String) As String
            Dim Dt As DataTable = ObtenerTabla(Sql, Pass)
            If Dt.Rows.Count = 0 OrElse Dt.Columns.Count = 0 OrElse IsDBNull(Dt.Rows(0)(0)) Then Return "0"
            Return Dt.Rows(0)(0).ToString()
        End Function

        ' Ejecuta una instrucción del programa; devuelve el número de filas afectadas o, si la base de datos
        ' la rechaza (una clave repetida, por ejemplo), el texto del error: el programa lo recoge como
        ' incidencia y sigue.
        Public Function InsercionUpdate(ByVal Sql As String, ByVal Pass As String) As String
            Try
                Return BaseDatos.Ejecutar(BaseDatos.Traducir(Sql)).ToString()
            Catch ex As Npgsql.PostgresException
                Return ex.Message
            End Try
        End Function
#End Region

#Region "Usuarios e instalaciones"
        ' Como un cliente generado: la petición y la respuesta van en consultarUsuarioRequest y
        ' consultarUsuarioResponse; Usuario vuelve por referencia.
        Public Function consultarUsuario(ByVal CodInstalacion As Integer, ByVal nombre As String, ByVal contraseña As String, ByRef Usuario As Integer, ByVal Pass As String) As Boolean
            Dim Peticion As New consultarUsuarioRequest(CodInstalacion, nombre, contraseña, Usuario, Pass)
            Dim Respuesta As consultarUsuarioResponse = consultarUsuarioServicio(Peticion)
            Usuario = Respuesta.Usuario
            Return Respuesta.consultarUsuarioResult
        End Function

        ' USUARIOS: el nombre y la contraseña dan el CODUSUARIO del usuario.
        Private Function consultarUsuarioServicio(ByVal Peticion As consultarUsuarioRequest) As consultarUsuarioResponse
            Dim Dt As DataTable = BaseDatos.Tabla("SELECT CODUSUARIO FROM USUARIOS WHERE USUARIO = @p0 AND PASSWORD = @p1", If(Peticion.nombre, ""), If(Peticion.contraseña, ""))
            If Dt.Rows.Count = 0 Then Return New consultarUsuarioResponse(False, Peticion.nombre, Peticion.contraseña, 0)
            Return New consultarUsuarioResponse(True, Peticion.nombre, Peticion.contraseña, CInt(Dt.Rows(0)(0)))
        End Function

        ' USUARIOS_INSTALACIONES e INSTALACIONES: el ALIAS de cada instalación del usuario.
        Public Function CargarInstalaciones(ByVal CodUsuario As Integer, ByVal Pass As String) As String()
            Dim Dt As DataTable = BaseDatos.Tabla("SELECT I.ALIAS FROM USUARIOS_INSTALACIONES U INNER JOIN INSTALACIONES I ON (I.CODINSTALACION = U.CODINSTALACION) WHERE U.CODUSUARIO = @p0 ORDER BY I.CODINSTALACION", CodUsuario)
            Return Dt.Rows.Cast(Of DataRow)().Select(Function(f) f(0).ToString()).ToArray()
        End Function

        ' USUARIOS: el perfil (PERFIL) del usuario; "0" si no tiene.
        Public Function ObtenerPerfilUsuario(ByVal CodUsuario As String, ByVal Pass As String) As String
            Dim Dt As DataTable = BaseDatos.Tabla("SELECT perfil FROM usuarios WHERE codusuario = @p0", CInt(CodUsuario))
            If Dt.Rows.Count = 0 OrElse IsDBNull(Dt.Rows(0)(0)) Then Return "0"
            Return Dt.Rows(0)(0).ToString()
        End Function
#End Region

#Region "Actualizar"
        ' Primer día del mes de un texto MMYYYY.
        Private Shared Function PrimerDia(ByVal FiltroFecha As String) As Date
            Return New Date(CInt(FiltroFecha.Substring(2, 4)), CInt(FiltroFecha.Substring(0, 2)), 1)
        End Function

        ' Lee HORARIOS.PLANIFICACION_SALA (DURACION en minutos), TRABAJADOR, TRABAJADOR_LABORAL y
        ' PROMEDIO_VACACIONES; rehace HORARIOS.TRABAJADOR_HORAS_SEMANALES de la instalación: una fila por
        ' trabajador y semana de lunes a domingo del mes. Como AccesoBD.HorasSemanaParcial: TRABAJADOR1 da
        ' las horas de contrato (más el promedio de vacaciones de la semana, 39 como máximo, y sin los días
        ' de vacaciones), 2, 5 y 6 las tres interinidades, 3 las horas extra. DIAS: días de la semana con
        ' contrato.
        Public Sub ActualizarDelGestorHorarios(ByVal Mes As String, ByVal Año As String, ByVal Instalacion As Integer, ByVal CodUsuario As Integer, ByVal Pass As String)
            ' Las semanas del mes, como las toma el programa: del lunes de la primera al domingo de la última.
            Dim Inicio, Fin As Date
            Funciones.ObtenerRangoSemanal(Mes & Año, Inicio, Fin)
            Const Semanas As String = "(SELECT s::timestamp(0) lunes FROM generate_series(@p1::timestamp, @p2::timestamp, interval '7 days') s)"
            BaseDatos.Ejecutar("DELETE FROM horarios.trabajador_horas_semanales WHERE centro_id = @p0 AND fecha_inicio IN " & Semanas & ";
                INSERT INTO horarios.trabajador_horas_semanales (codigo_productor, centro_id, fecha_inicio, fecha_fin, dias, horas_contrato, horas_int1, horas_int2, horas_int3, horas_extra)
                SELECT codigo_productor, centro_id, lunes, lunes + interval '6 days', dias, trim_scale(round(h1 + vac, 2)), trim_scale(round(h2, 2)), trim_scale(round(h5, 2)), trim_scale(round(h6, 2)), trim_scale(round(h3, 2)) FROM (
                    SELECT t.codigo_productor::numeric codigo_productor, t.centro_id, s.lunes,
                        (SELECT count(*) FROM generate_series(s.lunes, s.lunes + interval '6 days', interval '1 day') d
                          WHERE EXISTS (SELECT 1 FROM horarios.trabajador_laboral tl WHERE tl.trabajador_id = t.trabajador_id AND d BETWEEN date_trunc('day', tl.fecha_inicio) AND tl.fecha_fin)) dias,
                        coalesce(sum(p.duracion) FILTER (WHERE p.trabajador1_id = t.trabajador_id), 0) / 60 h1,
                        coalesce(sum(p.duracion) FILTER (WHERE p.trabajador2_id = t.trabajador_id), 0) / 60 h2,
                        coalesce(sum(p.duracion) FILTER (WHERE p.trabajador3_id = t.trabajador_id), 0) / 60 h3,
                        coalesce(sum(p.duracion) FILTER (WHERE p.trabajador5_id = t.trabajador_id), 0) / 60 h5,
                        coalesce(sum(p.duracion) FILTER (WHERE p.trabajador6_id = t.trabajador_id), 0) / 60 h6,
                        (SELECT least(coalesce(sum(v.duracion), 0) / 60, 39) FROM horarios.promedio_vacaciones v
                          WHERE v.trabajador_id = t.trabajador_id AND v.fecha >= s.lunes AND v.fecha < s.lunes + interval '7 days') vac
                    FROM horarios.trabajador t CROSS JOIN " & Semanas & " s
                    LEFT JOIN horarios.planificacion_sala p ON p.fecha >= s.lunes AND p.fecha < s.lunes + interval '7 days'
                         AND t.trabajador_id IN (p.trabajador1_id, p.trabajador2_id, p.trabajador3_id, p.trabajador5_id, p.trabajador6_id)
                         AND NOT EXISTS (SELECT 1 FROM horarios.promedio_vacaciones v WHERE v.codigo_productor = t.codigo_productor AND v.fecha = date_trunc('day', p.fecha))
                    WHERE t.centro_id = @p0 AND t.codigo_productor <> '0' AND t.nombre NOT LIKE 'Sin Trabajador'
                    GROUP BY t.trabajador_id, t.codigo_productor, t.centro_id, s.lunes) x
                WHERE dias > 0 OR h1 + h2 + h3 + h5 + h6 + vac > 0", Instalacion, Inicio, Fin)
        End Sub

        ' HORARIOS.TRABAJADOR_VACACION: las vacaciones que empiezan o acaban en el mes, de los trabajadores
        ' de esas instalaciones.
        Public Function ObtenerVacaciones(ByVal FiltroFecha As String, ByVal Instalaciones As String, ByVal Pass As String) As DataTable
            Return BaseDatos.Tabla("SELECT t.codigo_productor, v.fecha_inicio, v.fecha_fin FROM horarios.trabajador_vacacion v
                INNER JOIN horarios.trabajador t ON (t.trabajador_id = v.trabajador_id)
                WHERE (to_char(v.fecha_inicio, 'MMYYYY') = @p0 OR to_char(v.fecha_fin, 'MMYYYY') = @p0) AND t.centro_id " & Instalaciones & "
                ORDER BY t.codigo_productor, v.fecha_inicio", FiltroFecha)
        End Function

        ' HORARIOS.TRABAJADOR_CONTRATO_LIBRA (recién rellenada), TRABAJADOR y TRABAJADOR_HORAS_SEMANALES: una
        ' fila por trabajador de esas instalaciones. MEDIA1 suma las horas semanales por sus DIAS y DIAS
        ' suma los días, sobre las semanas del mes (MEDIA1 / DIAS es la media de horas semanales). TIPO es
        ' «Anterior» para quien entró desde el lunes anterior al 24 del mes pasado (el corte de ese mes,
        ' Funciones.ObtenerLunesAnteriorAl24): sus semanas empiezan en ese lunes, como en DetalleTrabajador.
        Public Function CrearTablaEnvioUnico(ByVal FiltroFecha As String, ByVal Instalaciones As String, ByVal Pass As String) As DataTable
            Dim Inicio, Fin As Date
            Funciones.ObtenerRangoSemanal(FiltroFecha, Inicio, Fin)
            Dim Anterior As String = "(cl.fecha_alta >= @p1 AND cl.fecha_alta < @p0)"
            Return BaseDatos.Tabla("SELECT cl.codigo_trabajador codigo_productor, cl.fecha_alta, nvl(cl.fecha_baja, TIMESTAMP '2100-12-31') fecha_baja,
                    t.nif dni, t.centro_id, nvl(sum(h.horas_extra), 0) horas_extra,
                    sum((nvl(h.horas_contrato, 0) + nvl(h.horas_int1, 0) + nvl(h.horas_int2, 0) + nvl(h.horas_int3, 0)) * h.dias) media1,
                    nvl(sum(h.dias), 0) dias, CASE WHEN " & Anterior & " THEN 'Anterior' ELSE '' END tipo
                FROM horarios.trabajador_contrato_libra cl
                INNER JOIN horarios.trabajador t ON (t.codigo_productor = cl.codigo_trabajador)
                LEFT JOIN horarios.trabajador_horas_semanales h ON (h.codigo_productor::text = cl.codigo_trabajador
                     AND h.fecha_inicio >= CASE WHEN " & Anterior & " THEN @p1 ELSE @p2 END AND h.fecha_inicio < @p3)
                WHERE t.centro_id " & Instalaciones & "
                GROUP BY cl.codigo_trabajador, cl.fecha_alta, cl.fecha_baja, t.nif, t.centro_id
                ORDER BY cl.codigo_trabajador", PrimerDia(FiltroFecha), Funciones.ObtenerLunesAnteriorAl24(Inicio), Inicio, Fin)
        End Function

        ' TRABAJADORES_ENVIO_UNICO del mes y de esas instalaciones, con el filtro de departamento del
        ' programa añadido; NOMBRE sale de HORARIOS.TRABAJADOR.
        Public Function ObtenerDatosEnvioUnico(ByVal FiltroFecha As String, ByVal Instalaciones As String, ByVal FiltroDepartamento As String, ByVal Pass As String) As DataTable
            Return BaseDatos.Tabla("SELECT codigo_trabajador, fecha_inicio, nvl(fecha_baja, TIMESTAMP '1900-01-01') fecha_baja,
                    (SELECT max(t.nombre) FROM horarios.trabajador t WHERE t.codigo_productor_a3 = eu.codigo_trabajador) nombre,
                    porc_contrato, horas_propuesta, porcentaje, porc_reducc_act, porc_reducc_nuevo, dni,
                    nvl(numpropuesta, 0) numpropuesta, cambios_mes_anterior
                FROM trabajadores_envio_unico eu
                WHERE to_char(fecha, 'MMYYYY') = @p0 AND codinstalacion " & Instalaciones & " " & FiltroDepartamento & "
                ORDER BY nombre", FiltroFecha)
        End Function

        ' HORARIOS.CUADRO_PROMEDIOS_DETALLE y ACTIVIDAD: por trabajador de esas instalaciones con filas en
        ' el mes, su código, su nombre y los importes según el tipo de la actividad; las filas de
        ' ACTIVIDAD_ID 0 (las que escribe PreciosPactados) van a REGULARIZACION.
        Public Function CargarGridPactados(ByVal FiltroFecha As String, ByVal Instalaciones As String, ByVal Pass As String) As DataTable
            Return BaseDatos.Tabla("SELECT c.codigo_productor codigo, max(t.nombre) nombre,
                    sum(CASE WHEN a.tipo = 'AADD' THEN c.total ELSE 0 END) aadd, sum(CASE WHEN a.tipo = 'PADEL' THEN c.total ELSE 0 END) padel,
                    sum(CASE WHEN a.tipo = 'CURSOS' THEN c.total ELSE 0 END) cursos, sum(CASE WHEN a.tipo = 'PT' THEN c.total ELSE 0 END) pt,
                    sum(CASE WHEN a.tipo = 'FORMADOR' THEN c.total ELSE 0 END) formador, sum(CASE WHEN c.actividad_id = 0 THEN c.total ELSE 0 END) regularizacion
                FROM horarios.cuadro_promedios_detalle c
                INNER JOIN horarios.trabajador t ON (t.trabajador_id = c.trabajador_id)
                LEFT JOIN horarios.actividad a ON (a.actividad_id = c.actividad_id)
                WHERE to_char(c.fecha, 'MMYYYY') = @p0 AND t.centro_id " & Instalaciones & "
                GROUP BY c.codigo_productor ORDER BY 2", FiltroFecha)
        End Function

        ' Los trabajadores de CargarGridPactados con todas las horas pactadas: ninguna sesión de contrato
        ' (TRABAJADOR1 en PLANIFICACION_SALA) del mes es de una actividad sin PRECIO_HORA positivo en
        ' HORARIOS.TRABAJADOR_ACTIVIDAD.
        Public Function ColoreaGridPactados(ByVal FiltroFecha As String, ByVal Instalaciones As String, ByVal Pass As String) As DataTable
            Return BaseDatos.Tabla("SELECT c.codigo_productor FROM horarios.cuadro_promedios_detalle c
                INNER JOIN horarios.trabajador t ON (t.trabajador_id = c.trabajador_id)
                WHERE to_char(c.fecha, 'MMYYYY') = @p0 AND t.centro_id " & Instalaciones & "
                  AND NOT EXISTS (SELECT 1 FROM horarios.planificacion_sala p
                      LEFT JOIN horarios.trabajador_actividad ta ON (ta.trabajador_id = p.trabajador1_id AND ta.actividad_id = p.actividad_id)
                      WHERE p.trabajador1_id = t.trabajador_id AND to_char(p.fecha, 'MMYYYY') = @p0 AND coalesce(ta.precio_hora, 0) <= 0)
                GROUP BY c.codigo_productor ORDER BY 1", FiltroFecha)
        End Function

        ' TRABAJADORES_DIAS_EFECTIVOS: los días trabajados del mes de cada trabajador de esas instalaciones.
        Public Function CargarDiasTrabajados(ByVal FiltroFecha As String, ByVal Instalaciones As String, ByVal Pass As String) As DataTable
            Return BaseDatos.Tabla("SELECT d.codigo_productor, max(t.nombre) nombre, count(DISTINCT date_trunc('day', d.fecha)) dias
                FROM trabajadores_dias_efectivos d
                INNER JOIN horarios.trabajador t ON (t.codigo_productor_a3 = d.codigo_productor)
                WHERE to_char(d.fecha, 'MMYYYY') = @p0 AND t.centro_id " & Instalaciones & "
                GROUP BY d.codigo_productor ORDER BY 2", FiltroFecha)
        End Function

        ' HORARIOS.HORAS_NOCTURNIDAD_DETALLE: las horas nocturnas del mes, sumadas por trabajador.
        Public Function CargarHorasNocturnidad(ByVal Mes As String, ByVal Año As String, ByVal Instalaciones As String, ByVal Pass As String, ByVal Idioma As String) As DataTable
            Return BaseDatos.Tabla("SELECT n.codigo_productor, sum(n.horas) horas FROM horarios.horas_nocturnidad_detalle n
                INNER JOIN horarios.trabajador t ON (t.trabajador_id = n.trabajador_id)
                WHERE to_char(n.fecha, 'MMYYYY') = @p0 AND t.centro_id " & Instalaciones & "
                GROUP BY n.codigo_productor ORDER BY 1", Mes & Año)
        End Function

        ' LIBRA.RH_TRABAJADOR_ALTA_BAJA: la última alta antes del mes de cada trabajador del centro, con su
        ' primera baja del mes (la consulta strQueryLibra de CrearTablaAltaBajaContratosLibra).
        Public Function ObtenerAltas(ByVal FechaInicio As Date, ByVal FechaFin As Date, ByVal Centro As Integer, ByVal Pass As String) As DataTable
            Return BaseDatos.Tabla("SELECT alta.codigo_trabajador, fecha_alta, (CASE WHEN fecha_baja < fecha_alta THEN NULL ELSE fecha_baja END) fecha_baja FROM
                    (SELECT codigo_trabajador, max(fecha_validez) fecha_alta FROM libra.rh_trabajador_alta_baja WHERE tipo_fecha = 'A' AND fecha_validez < @p0 GROUP BY codigo_trabajador) alta
                    LEFT JOIN (SELECT codigo_trabajador, min(fecha_validez) fecha_baja FROM libra.rh_trabajador_alta_baja WHERE tipo_fecha = 'B' AND fecha_validez >= @p0 AND fecha_validez <= @p1 GROUP BY codigo_trabajador) baja
                    ON (alta.codigo_trabajador = baja.codigo_trabajador)
                WHERE alta.codigo_trabajador IN (SELECT codigo_productor FROM horarios.trabajador WHERE centro_id = @p2)
                ORDER BY alta.codigo_trabajador", FechaInicio, FechaFin, Centro)
        End Function

        ' LIBRA.RH_TRABAJADOR_ALTA_BAJA: las últimas bajas del mes de los trabajadores del centro que aún no
        ' están en HORARIOS.TRABAJADOR_CONTRATO_LIBRA.
        Public Function ObtenerBajas(ByVal FechaInicio As Date, ByVal FechaFin As Date, ByVal Centro As Integer, ByVal Pass As String) As DataTable
            Return BaseDatos.Tabla("SELECT baja.codigo_trabajador, fecha_baja FROM
                    (SELECT codigo_trabajador, max(fecha_validez) fecha_baja FROM libra.rh_trabajador_alta_baja WHERE tipo_fecha = 'B' AND fecha_validez >= @p0 AND fecha_validez <= @p1 GROUP BY codigo_trabajador) baja
                WHERE baja.codigo_trabajador IN (SELECT codigo_productor FROM horarios.trabajador WHERE centro_id = @p2)
                  AND (baja.codigo_trabajador, fecha_baja) NOT IN (SELECT codigo_trabajador, fecha_baja FROM horarios.trabajador_contrato_libra WHERE fecha_baja IS NOT NULL)
                ORDER BY baja.codigo_trabajador, fecha_baja", FechaInicio, FechaFin, Centro)
        End Function
#End Region

#Region "Propuestas"
        ' El siguiente número de propuesta, de la secuencia SEQ_PROPUESTAS.
        Public Function ObtenerIdPropuesta(ByVal Pass As String) As Long
            Return CLng(BaseDatos.Tabla("SELECT nextval('sidecu1.seq_propuestas')").Rows(0)(0))
        End Function

        ' Guarda la propuesta de variación de contrato con un número nuevo de SEQ_PROPUESTAS: su cabecera
        ' en LIBRA.RH_CNT_CAB y sus horas en LIBRA.RH_CNT_TRAB_CONTRAT_HORAS, con las columnas y valores con
        ' que las escriben Trabajadores.InsertarTabla_RH_CNT_CAB e InsertarTabla_RH_CNT_TRAB_CONTRAT_HORAS_LIBRA
        ' (proceso 04, estado 20, todos los días marcados). Los números llegan con coma decimal y las fechas
        ' como dd/MM/yyyy. Devuelve el número de la propuesta.
        Public Function guardarDatosContratoVariacion(ByVal Instalacion As Integer, ByVal FechaInicioVariacion As Date, ByVal FechaFinVariacion As Date, ByVal Pass As String,
                                                      ByVal Empresa As String, ByVal Delegacion As String, ByVal Dni As String, ByVal FechaPagado As String,
                                                      ByVal UsuarioPropuesta As String, ByVal UsuarioFechaPropuesta As String, ByVal Subempresa As String, ByVal CodigoTrabajador As String,
                                                      ByVal HorasJornadaCompleta As String, ByVal HorasContrato As String, ByVal PorcHoras As String,
                                                      ByVal HorasLunes As String, ByVal HorasMartes As String, ByVal HorasMiercoles As String, ByVal HorasJueves As String,
                                                      ByVal HorasViernes As String, ByVal HorasSabado As String, ByVal HorasDomingo As String, ByVal Observaciones As String,
                                                      ByVal FechaInicioIncrementoSalarial As String, ByVal FechaFinIncrementoSalarial As String, ByVal TiempoParcial As Boolean) As Long
            Dim Numero As Func(Of String, Decimal) = Function(Texto) Decimal.Parse(Texto.Replace(",", "."), Globalization.CultureInfo.InvariantCulture)
            Dim Fecha As Func(Of String, Date) = Function(Texto) Date.ParseExact(Texto, "dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture)
            Dim Proceso As Long = ObtenerIdPropuesta(Pass)
            BaseDatos.Ejecutar("INSERT INTO libra.rh_cnt_cab (codigo_proceso, codigo_fecha, proceso_cnt, codigo_empresa, status, delegacion, dni, fecha_validez, usuario_propuesta, fecha_propuesta, subempresa, codigo_trabajador)
                VALUES (@p0, @p1, '04', @p2, '20', @p3, @p4, @p5, @p6, @p7, @p8, @p9)",
                Proceso, Fecha(FechaPagado), Empresa, Delegacion, Dni, FechaInicioVariacion, UsuarioPropuesta, Fecha(UsuarioFechaPropuesta), Subempresa, CodigoTrabajador)
            BaseDatos.Ejecutar("INSERT INTO libra.rh_cnt_trab_contrat_horas (codigo_proceso, codigo_fecha, codigo_empresa, dni, fecha_validez, horas_jornada_comple, horas_contrato, porc_horas, devengo_horas,
                    lunes, martes, miercoles, jueves, viernes, sabado, domingo, horas_lunes, horas_martes, horas_miercoles, horas_jueves, horas_viernes, horas_sabado, horas_domingo,
                    tiempo_parcial, observaciones, usu_propuesta, fecha_propuesta, status)
                VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, 'N', 'S', 'S', 'S', 'S', 'S', 'S', 'S', @p8, @p9, @p10, @p11, @p12, @p13, @p14, @p15, @p16, @p17, @p18, '20')",
                Proceso, Fecha(FechaPagado), Empresa, Dni, FechaInicioVariacion, Numero(HorasJornadaCompleta), Numero(HorasContrato), Numero(PorcHoras),
                Numero(HorasLunes), Numero(HorasMartes), Numero(HorasMiercoles), Numero(HorasJueves), Numero(HorasViernes), Numero(HorasSabado), Numero(HorasDomingo),
                If(TiempoParcial, "S", "N"), Observaciones, UsuarioPropuesta, Fecha(UsuarioFechaPropuesta))
            Return Proceso
        End Function
#End Region

#Region "Ficheros de nóminas"
        ' GASTOS_DESPLAZAMIENTO, INSTALACIONES y EMPRESAS (la de EU = 1): los gastos de desplazamiento del
        ' mes sumados por instalación y trabajador, con su nombre de HORARIOS.TRABAJADOR.
        Private Shared Function GastosDesplazamiento(ByVal FiltroFecha As String, ByVal FiltroInstalaciones As String) As DataTable
            Return BaseDatos.Tabla("SELECT i.alias centro, e.codempresa empresa, g.codigotrabajador,
                    (SELECT max(t.nombre) FROM horarios.trabajador t WHERE t.codigo_productor_a3 = g.codigotrabajador) nombre,
                    sum(g.dieta_completa) dieta_completa, sum(g.media_dieta) media_dieta, sum(g.kilometros) kilometros, sum(g.parking) parking,
                    sum(g.bustaxi) bustaxi, sum(g.combustible) combustible, sum(g.peaje) peaje
                FROM gastos_desplazamiento g
                INNER JOIN instalaciones i ON (i.codinstalacion = g.codinstalacion)
                LEFT JOIN empresas e ON (e.codinstalacion = g.codinstalacion AND e.eu = 1)
                WHERE to_char(g.fecha, 'MMYYYY') = @p0 " & FiltroInstalaciones & "
                GROUP BY i.alias, e.codempresa, g.codigotrabajador ORDER BY 1, 3", FiltroFecha)
        End Function

        Public Function CargarGastosDesplazamiento(ByVal FiltroFecha As String, ByVal Instalaciones As String, ByVal Pass As String) As DataTable
            Return GastosDesplazamiento(FiltroFecha, "AND g.codinstalacion " & Instalaciones)
        End Function

        ' Los de todas las instalaciones.
        Public Function CargarGastosDesplazamientoTodos(ByVal FiltroFecha As String, ByVal Pass As String) As DataTable
            Return GastosDesplazamiento(FiltroFecha, "")
        End Function

        ' TRABAJADORES_PRECIOS_PACTADOS: el plus festivo (CH03) del mes sumado por trabajador, de los
        ' trabajadores con contrato en esas instalaciones que sigue en el mes, como lo suma
        ' Trabajadores.CargarGridFestivos.
        Public Function CargarPlusFestivo(ByVal FiltroFecha As String, ByVal Instalaciones As String, ByVal Pass As String) As DataTable
            Return BaseDatos.Tabla("SELECT i.alias centro, p.codigo_trabajador codigo_productor_a3, max(t.nombre) nombre, sum(p.importe) plus_festivo
                FROM trabajadores_precios_pactados p
                INNER JOIN horarios.trabajador t ON (t.codigo_productor_a3 = p.codigo_trabajador)
                INNER JOIN instalaciones i ON (i.codinstalacion = t.centro_id)
                WHERE to_char(p.fecha, 'MMYYYY') = @p0 AND p.concepto_libra = 'CH03' AND p.codigo_trabajador <> '0'
                  AND p.codigo_trabajador IN (SELECT codigo_productor FROM horarios.trabajador_laboral
                      WHERE centro_id " & Instalaciones & " AND codigo_productor IS NOT NULL AND date_trunc('day', fecha_fin) >= @p1)
                GROUP BY i.alias, p.codigo_trabajador ORDER BY 2", FiltroFecha, PrimerDia(FiltroFecha))
        End Function
#End Region

    End Class
End Namespace
