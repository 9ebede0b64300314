Imports System.Windows.Forms
Imports System.Data
Imports System.Data.OleDb
Imports System.Diagnostics
Imports EnvioUnico.AccesoBD
Module Funciones
    ''' <summary>
    ''' Doubles every single quote so a value can sit inside a SQL string literal, e.g. O'Neil
    ''' becomes O''Neil. Each text value quoted into SQL in this module passes through it, while
    ''' Integer and Date values are concatenated or formatted directly.
    ''' </summary>
    Private Function TextoSQL(ByVal Valor As String) As String
        Return Replace(Valor, "'", "''")
    End Function

    ''' <summary>
    ''' Reads postal code, town and address of one installation from the first returned row. DBNull
    ''' columns become empty strings and the country fields are fixed constants. Any exception,
    ''' including an empty result where Rows(0) throws, shows a message box and returns Nothing, so
    ''' callers must test for Nothing.
    ''' </summary>
    Function ObtenerDatos_CentroTrabajo(ByVal Instalacion As Integer) As Trabajadores.DatosCentroTrabajo
        Dim sql As String

        Dim obj As New WebServiceEnvioUnico.WebService1SoapClient
        Dim Tbl As DataTable
        Dim d As New Trabajadores.DatosCentroTrabajo
        Try
            sql = "SELECT CPOSTAL,POBLACION,DIRECCION FROM INSTALACIONES@REAL WHERE CODINSTALACION=" & Instalacion

            ' Each query in this module creates its own WebService1SoapClient and passes the SQL
            ' text together with My.Settings.Password to the service method.
            Tbl = obj.ObtenerTabla(sql, My.Settings.Password)
            d.CodPais = "724"
            If IsDBNull(Tbl.Rows(0)("CPOSTAL")) Then
                d.CodPostal = ""
            Else
                d.CodPostal = Tbl.Rows(0)("CPOSTAL")
            End If
            If IsDBNull(Tbl.Rows(0)("POBLACION")) Then
                d.Municipio = ""
            Else
                d.Municipio = Tbl.Rows(0)("POBLACION")
            End If
            d.Pais = "ESPAÑA"
            If IsDBNull(Tbl.Rows(0)("DIRECCION")) Then
                d.Direccion = ""
            Else
                d.Direccion = Tbl.Rows(0)("DIRECCION")
            End If
            Return d

        Catch ex As Exception
            MsgBox(Err.Description, vbCritical, "Consulta")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Delegates unchanged to BuscarTrabajador, so both names behave identically.
    ''' </summary>
    Public Function ObtenerDatosTrabajador(ByVal CodProductor As String, ByVal NombreCentro As String) As Trabajadores.DatosTrabajador
        Return BuscarTrabajador(CodProductor, NombreCentro)
    End Function


    ''' <summary>
    ''' Looks up the worker and nationality by worker code. It then resolves NombreCentro to an
    ''' installation code and uses that code with the DNI to find an active id. With no worker row,
    ''' execution reaches End Function and the result is Nothing. With a row but no active id, the
    ''' result has idTrabajador = -1 and every other field at its default.
    ''' </summary>
    Public Function BuscarTrabajador(ByVal CodProductor As String, ByVal NombreCentro As String) As Trabajadores.DatosTrabajador
        Dim sql As String
        Dim obj As New WebServiceEnvioUnico.WebService1SoapClient
        Dim NivelFormativo As String = ""
        Dim CodigoNivel As String = ""
        Dim t As DataTable
        Dim dat As New Trabajadores.DatosTrabajador
        Dim TrabajadorId As Long

        'SE INTENTA OBTENER LOS DATOS DEL TRABAJADOR EN LIBRA
        sql = "SELECT T.CODIGO_TRABAJADOR,T.NOMBRE,T.PRIMER_APELLIDO,T.SEGUNDO_APELLIDO,T.DNI,T.FECHA_NACIMIENTO,T.MUNICIPIO,T.CODIGO_POSTAL,T.NUMERO_SS,N.NOMBRE NACIONALIDAD,N.CLAVE_NACIONALIDAD FROM LIBRA.RH_TRABAJADORES T, LIBRA.RH_NACIONALIDADES N WHERE  T.NACIONALIDAD=N.CLAVE_NACIONALIDAD AND T.CODIGO_TRABAJADOR = '" & TextoSQL(CodProductor) & "'"
            t = obj.ObtenerTabla(sql, My.Settings.Password)

            If t.Rows.Count > 0 Then
                ' ObtenerCodigoCentro returns a String that is implicitly converted to the Integer
                ' parameter, so a non-numeric code makes this line throw.
                TrabajadorId = ObtenerTrabajadorId(t.Rows(0)("DNI").ToString, ObtenerCodigoCentro(NombreCentro))

                dat.idTrabajador = TrabajadorId
                ' Only idTrabajador is set before this test, which is how a caller can tell a
                ' matched worker from one without an active record.
                If Not TrabajadorId = -1 Then
                    dat.Codigo_Trabajador = t.Rows(0)("CODIGO_TRABAJADOR")
                    dat.Nombre = t.Rows(0)("NOMBRE") & " " & t.Rows(0)("PRIMER_APELLIDO") & " " & t.Rows(0)("SEGUNDO_APELLIDO")
                    dat.NIF = t.Rows(0)("DNI")
                    dat.FecNacim = t.Rows(0)("FECHA_NACIMIENTO")
                    dat.Num_SS = t.Rows(0)("NUMERO_SS")
                    ' Fills NivelFormativo and CodigoNivel through ByRef; both are a single space
                    ' when the worker has no matching group.
                    Nivel_Formativo(dat.Codigo_Trabajador, NivelFormativo, CodigoNivel)
                    dat.Nivel_Formativo = NivelFormativo
                    dat.Cod_Nivel = CodigoNivel
                    ' Nationality is fixed here, while Pais and CodPais below are copied from the
                    ' joined nationality row.
                    dat.Nacionalidad = "ESPAÑOLA"
                    dat.CodNacionalidad = "724"
                    ' MUNICIPIO is the only column checked for DBNull; a null becomes a single
                    ' space rather than an empty string.
                    If IsDBNull(t.Rows(0)("MUNICIPIO")) Then
                        dat.Municipio = " "
                    Else
                        dat.Municipio = t.Rows(0)("MUNICIPIO").ToString
                    End If
                    dat.CodPostal = t.Rows(0)("CODIGO_POSTAL")
                    dat.Pais = t.Rows(0)("NACIONALIDAD")
                    dat.CodPais = t.Rows(0)("CLAVE_NACIONALIDAD")
                End If
                Return dat
            End If
    End Function

    ''' <summary>
    ''' Finds the active worker in the given centre whose NIF contains the DNI minus its first
    ''' character, e.g. X1234567L is searched as '%1234567L%'. Returns -1 when nothing matches, and
    ''' the first row's TRABAJADOR_ID when several do. An empty Dni makes Substring(1) throw.
    ''' </summary>
    Private Function ObtenerTrabajadorId(ByVal Dni As String, ByVal CodInstalacion As Integer) As Long
        Dim obj As New WebServiceEnvioUnico.WebService1SoapClient
        Dim Sql As String
        Dim tbl As DataTable

            Sql = "SELECT TRABAJADOR_ID, FECHA_BAJA, ACTIVO FROM TRABAJADOR@HORARIOS WHERE NIF like '%" & TextoSQL(Dni.Substring(1)) & "%' AND CENTRO_ID=" & CodInstalacion & " AND ACTIVO=1"
            ' Debug.WriteLine only emits the statement in builds with DEBUG defined.
            Debug.WriteLine(Sql)
            tbl = obj.ObtenerTabla(Sql, My.Settings.Password)
            ' Select() with no filter returns every row, so a length of 0 means the query found
            ' nothing.
            If tbl.Select.Length = 0 Then
                Return -1
            End If
            Return tbl.Rows(0)("TRABAJADOR_ID")
    End Function

    ''' <summary>
    ''' LIKE gets no added wildcards, so the alias must match exactly unless NombreCentro itself
    ''' contains % or _. The service's single value is returned as text.
    ''' </summary>
    Public Function ObtenerCodigoCentro(ByVal NombreCentro As String) As String
        Dim obj As New WebServiceEnvioUnico.WebService1SoapClient
        Dim sql As String

            sql = "SELECT CODINSTALACION FROM INSTALACIONES WHERE ALIAS LIKE '" & TextoSQL(NombreCentro) & "'"
            Return obj.DevolverString(sql, My.Settings.Password)
    End Function

    ''' <summary>
    ''' Returns the first matching group's description and code through the two ByRef parameters, or
    ''' a single space in each when no row exists.
    ''' </summary>
    Private Sub Nivel_Formativo(CodTrabajador As String, ByRef Descripcion_Nivel As String, ByRef Codigo_Nivel As String)
        Dim sql As String
        Dim T As DataTable

        Dim obj As New WebServiceEnvioUnico.WebService1SoapClient

        sql = "SELECT G.DESCRIPCION,G.CODIGO_GRUPO FROM LIBRA.RH_TRABAJADOR_GRUPOS TG, LIBRA.RH_GRUPOS_SUBGRUPOS G "
            sql = sql & "WHERE "
        sql = sql & "  TG.CODIGO_GRUPO=G.CODIGO_GRUPO AND G.NUMERO_TABLA=6 AND TG.CODIGO_TRABAJADOR='" & TextoSQL(CodTrabajador) & "'"

            T = obj.ObtenerTabla(sql, My.Settings.Password)
            If T.Rows.Count = 0 Then
                Descripcion_Nivel = " "
                Codigo_Nivel = " "
            Else
                ' Columns are read by position, with 0 as DESCRIPCION and 1 as CODIGO_GRUPO, so
                ' the SELECT list order must not change.
                Codigo_Nivel = T.Rows(0)(1)
                Descripcion_Nivel = T.Rows(0)(0)
            End If
    End Sub

    ''' <summary>
    ''' Builds an Oracle TO_DATE literal, e.g. 5 March 2021 gives
    ''' TO_DATE('05/03/2021','DD/MM/YYYY'). An unset Date (Nothing, i.e. 01/01/0001) gives the bare
    ''' keyword NULL instead.
    ''' </summary>
    Function ObtenerFechaOracle(ByVal Fecha As Date) As String
        If Fecha = Nothing Then
            Return "NULL"
        End If
        Return "TO_DATE('" & Format(Fecha, "dd/MM/yyyy") & "','DD/MM/YYYY')"
    End Function
    ''' <summary>
    ''' Adds a time part that must already be HH24:MI:SS text, e.g. '08:30:00' gives
    ''' TO_DATE('05/03/2021 08:30:00','DD/MM/YYYY HH24:MI:SS'). Unlike ObtenerFechaOracle, an unset
    ''' Date is not mapped to NULL.
    ''' </summary>
    Public Function ObtenerFechaConHoraOracle(ByVal Fecha As Date, Hora As String) As String
        Return "TO_DATE('" & Format(Fecha, "dd/MM/yyyy") & " " & TextoSQL(Hora) & "','DD/MM/YYYY HH24:MI:SS')"
    End Function
    ''' <summary>
    ''' Builds '01/Mes/Ano' and lets the implicit String-to-Date conversion parse it with the
    ''' current culture's day/month order. It then moves to the next month and back one day, e.g.
    ''' Mes 02 and Ano 2024 give 29/02/2024.
    ''' </summary>
    Public Function ObtenerFinDeMes(Mes As String, Ano As String) As Date
        Dim fecha As Date
        fecha = "01/" & Mes & "/" & Ano
        fecha = fecha.AddMonths(1).AddDays(-1)
        Return fecha
    End Function
    ''' <summary>
    ''' Sets NumeroDiasSemana to the end date's weekday, from Monday=1 to Sunday=7. An end on Sunday
    ''' returns HorasContrato. Otherwise, when start and end are at most 7 days apart, the result is
    ''' HorasContrato / weekday * 4.75, but never below HorasContrato: 20 hours ending Wednesday
    ''' gives 31.67, while ending Friday gives 19, raised to 20. In every other case the result
    ''' stays 0.
    ''' </summary>
    Public Function ObtenerHorasFiniquito(HorasContrato As Double, FechaInicioContrato As Date, FechaFinContrato As Date, ByRef NumeroDiasSemana As Byte) As Double
        NumeroDiasSemana = FechaFinContrato.DayOfWeek
        If NumeroDiasSemana = DayOfWeek.Sunday Then
            NumeroDiasSemana = 7
        End If
        If NumeroDiasSemana = 7 Then
            ObtenerHorasFiniquito = HorasContrato
        ElseIf Not DateDiff(DateInterval.Day, FechaInicioContrato, FechaFinContrato) > 7 Then
            ObtenerHorasFiniquito = HorasContrato / NumeroDiasSemana * 4.75
            If ObtenerHorasFiniquito <= HorasContrato Then
                ObtenerHorasFiniquito = HorasContrato
            End If
        End If
        Return Math.Round(ObtenerHorasFiniquito, 2)
    End Function
    ''' <summary>
    ''' Annuls the current validation for one installation, producer and exact start/end pair by
    ''' stamping ANULACION_VALIDACION with SYSDATE. The IS NULL filter limits it to rows not yet
    ''' annulled, so a repeated call changes nothing.
    ''' </summary>
    Public Sub ErrorValidacionHorarioBD(CodInstalacion As Integer, CodProductor As String, Fecha_Inicio As Date, Fecha_Fin As Date)
        Dim sql As String
        Dim obj As New WebServiceEnvioUnico.WebService1SoapClient
        sql = "UPDATE HORARIOS.HORARIOS_VALIDADOS SET ANULACION_VALIDACION = SYSDATE 
                  WHERE
                    CODINSTALACION = " & CodInstalacion & " AND FECHA_INICIO = " & ObtenerFechaOracle(Fecha_Inicio) & " AND 
                    FECHA_FIN =" & ObtenerFechaOracle(Fecha_Fin) & " AND ANULACION_VALIDACION IS NULL AND CODIGO_PRODUCTOR ='" & TextoSQL(CodProductor) & "'"
        obj.InsercionUpdate(sql, My.Settings.Password)
    End Sub
    ''' <summary>
    ''' Reads the non-annulled validation with the same key that ErrorValidacionHorarioBD annuls, so
    ''' once that call has run this returns the defaults. The ByRef results come from the first row:
    ''' the user, the validation date as text, and the hours rounded to 2 decimals. With no row they
    ''' are "0", an empty string and 0.
    ''' </summary>
    Public Sub ObtenerDatosValidacionHorariosBD(CodInstalacion As Integer, CodProductor As String, FechaInicio As Date, FechaFin As Date, ByRef UsuarioValidacion As String, ByRef FechaValidacion As String, ByRef HorasValidacion As Double)
        Dim obj As New WebServiceEnvioUnico.WebService1SoapClient
        Dim sql As String
        Dim tbl As DataTable

        sql = "SELECT CODUSUARIO,FECHA_VALIDACION,HORAS FROM HORARIOS.HORARIOS_VALIDADOS HV 
                    WHERE
                        CODINSTALACION = " & CodInstalacion & " AND
                        CODIGO_PRODUCTOR = '" & TextoSQL(CodProductor) & "' AND FECHA_INICIO =" & ObtenerFechaOracle(FechaInicio) & " AND FECHA_FIN =" & ObtenerFechaOracle(FechaFin) & " AND ANULACION_VALIDACION IS NULL"
        tbl = obj.ObtenerTabla(sql, My.Settings.Password)
        If tbl.Rows.Count > 0 Then
            UsuarioValidacion = tbl.Rows(0)("CODUSUARIO")
            FechaValidacion = tbl.Rows(0)("FECHA_VALIDACION")
            HorasValidacion = Math.Round(CDbl(tbl.Rows(0)("HORAS")), 2)
        Else
            UsuarioValidacion = "0"
            FechaValidacion = ""
            HorasValidacion = 0
        End If

    End Sub
    ''' <summary>
    ''' Reads PORCENTAJE for the worker on the same day one month before FechaEnvioUnico, comparing
    ''' dates as DD/MM/YYYY text, e.g. 15/04/2021 looks for '15/03/2021'. The returned value is
    ''' converted to Double, and 0 becomes 100.
    ''' </summary>
    Public Function ObtenerPorcentajeHorasContrato(FechaEnvioUnico As Date, Productor As String) As Double
        Dim obj As New WebServiceEnvioUnico.WebService1SoapClient
        Dim Sql As String
        Dim Porc As Double

        Sql = "SELECT PORCENTAJE
                    FROM TRABAJADORES_ENVIO_UNICO 
                    WHERE
                    CODIGO_TRABAJADOR = '" & TextoSQL(Productor) & "' AND 
                    TO_CHAR(FECHA, 'DD/MM/YYYY') = '" & FechaEnvioUnico.AddMonths(-1).ToString("dd/MM/yyyy") & "'"
        Porc = obj.DevolverString(Sql, My.Settings.Password)
        If Porc = 0 Then
            Porc = 100
        End If
        Return Porc
    End Function

    ''' <summary>
    ''' Maps the A3 producer code to the code used for contract hours, with NVL turning a NULL code
    ''' into "0". That value falls back to ObtenerPorcentajeHorasContrato. Otherwise the contract
    ''' hours valid on or before a fixed cutoff date are read, newest first, and returned as the
    ''' percentage.
    ''' </summary>
    Public Function ObtenerPorcentajeHorasContratoLibra(FechaEnvioUnico As Date, Productor As String) As Double
        Dim obj As New WebServiceEnvioUnico.WebService1SoapClient
        Dim Sql As String
        Dim CodigoProductor As String
        Dim Porc As Double

        Sql = "SELECT NVL(CODIGO_PRODUCTOR,'0') FROM HORARIOS.TRABAJADOR WHERE CODIGO_PRODUCTOR_A3 = '" & TextoSQL(Productor) & "'"
        CodigoProductor = obj.DevolverString(Sql, My.Settings.Password)
        If Not CodigoProductor = "0" Then
            Sql = "SELECT HORAS_CONTRATO FROM LIBRA.RH_TRABAJADOR_CONTRATOS_HORAS
                    WHERE
                        CODIGO_TRABAJADOR LIKE '" & TextoSQL(CodigoProductor) & "' AND FECHA_VALIDEZ <= TO_DATE('15/03/2020','DD/MM/YYYY')
                    ORDER BY FECHA_VALIDEZ DESC"
            Porc = obj.DevolverString(Sql, My.Settings.Password)
        Else
            Porc = ObtenerPorcentajeHorasContrato(FechaEnvioUnico, Productor)
        End If
        Return Porc
    End Function

    Public Function ObtenerPorcentajeReduccionAct(FechaEnvioUnico As Date, Productor As String) As Double
        Dim obj As New WebServiceEnvioUnico.WebService1SoapClient
        Dim Sql As String
        Dim rdo As Double

        Sql = "SELECT NVL(PORC_REDUCCION,0) REDUCCION FROM HORARIOS.PORCENTAJES_CALENDARIOS
                    WHERE
                    CODIGO_PRODUCTOR_A3 = '" & TextoSQL(Productor) & "' AND TO_CHAR(FECHA_INICIO,'MMYYYY')='012021' "
        ' Selects unemployment periods covering FechaEnvioUnico: those started before that day and
        ' either open or ending after the previous day. For 2021-02-01 that means StartDate <
        ' '2021-02-01' and EndDate > '2021-01-31', with the newest start first. A NULL percentage
        ' comes back as -1.
        Sql = "SELECT ISNULL(PercentageUnemployment,-1) 
                    FROM Unemployment U
                    INNER JOIN EMPLOYEES E ON (U.EmployeeID=E.EmployeeID)
                    WHERE
                        E.EmployeeCode = '" & TextoSQL(Productor) & "' AND
                        StartDate <  CAST('" & FechaEnvioUnico.ToString("yyyy-MM-dd") & "'AS datetime) AND
                        (EndDate IS NULL OR ENDDATE > CAST('" & FechaEnvioUnico.AddDays(-1).ToString("yyyy-MM-dd") & "'AS datetime))
                    ORDER BY STARTDATE DESC"
        rdo = obj.DevolverString(Sql, My.Settings.Password)

        ' 0 becomes 100 and -1 becomes 0; any other value is returned as is, e.g. 40 stays 40.
        Select Case rdo
            Case 0
                rdo = 100
            Case -1
                rdo = 0
        End Select
        Return rdo
    End Function

    ''' <summary>
    ''' Widens the month in FiltroFecha (MMYYYY, e.g. "032021") to whole Monday-to-Sunday weeks.
    ''' March 2021 starts on Monday the 1st and ends on Wednesday the 31st, so the range runs from 1
    ''' March to Sunday 4 April.
    ''' </summary>
    Sub ObtenerRangoSemanal(FiltroFecha As String, ByRef primerDiaSemana As Date, ByRef ultimoDiaSemana As Date)
        Dim mes As Integer = Integer.Parse(FiltroFecha.Substring(0, 2))
        Dim ano As Integer = Integer.Parse(FiltroFecha.Substring(2, 4))
        Dim primerDiaMes As Date = New DateTime(ano, mes, 1)
        Dim ultimoDiaMes As Date = primerDiaMes.AddMonths(1).AddDays(-1)

        ' DayOfWeek counts Sunday as 0, so stepping back DayOfWeek-1 days reaches Monday for
        ' Monday to Saturday. A Sunday would move forward a day instead, hence the -6 override,
        ' e.g. 1 August 2021 gives Monday 26 July.
        primerDiaSemana = primerDiaMes.AddDays(0 - (primerDiaMes.DayOfWeek - 1))
        If primerDiaMes.DayOfWeek = DayOfWeek.Sunday Then
            primerDiaSemana = primerDiaMes.AddDays(-6)
        End If

        ' 7 - DayOfWeek reaches the following Sunday. A month ending on Sunday would jump a whole
        ' week ahead, so it keeps the month's last day instead.
        ultimoDiaSemana = ultimoDiaMes.AddDays(7 - ultimoDiaMes.DayOfWeek)
        If ultimoDiaMes.DayOfWeek = DayOfWeek.Sunday Then
            ultimoDiaSemana = ultimoDiaMes
        End If
    End Sub

    ''' <summary>
    ''' Returns the date exactly seven days earlier without checking the weekday of the input.
    ''' </summary>
    Function ObtenerLunesAnteriorAl24(fecha As Date) As Date
        Return fecha.AddDays(-7)
    End Function

End Module
