Imports EnvioUnico.Funciones
Imports EnvioUnico.FuncionesAux
Imports System.Net.Http
Module AccesoBD
    ''' <summary>
    ''' Public module field, so one value is shared application-wide for the lifetime of the
    ''' process.
    ''' </summary>
    Public gnCODUSUARIO As Integer
    ''' <summary>
    ''' Issues a blocking GET against the base address in My.Settings.UrlApiHorarios and returns the
    ''' response body. It returns an empty string, after showing a message box, when the status is
    ''' not successful or anything throws. The relative path is url with parametros appended
    ''' verbatim when not empty, so callers supply the slashes themselves, as in
    ''' "api/Horarios/GetVariablesInstalaciones/" followed by "MMYYYY/empresa/instalaciones".
    ''' </summary>
    Private Function enviarComandoGet(ByVal url As String, ByVal parametros As String, token As String) As String
        Try
            Dim salida As String = ""

            Dim client As New HttpClient()
            ' Using disposes the client when the function leaves the block, including through the
            ' Return inside it.
            Using (client)
                ' ServicePointManager is process-wide, so this forces TLS 1.2 for every later
                ' connection made by the application, not only for this request.
                System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
                Dim response As HttpResponseMessage
                client.BaseAddress = New Uri(My.Settings.UrlApiHorarios)
                client.DefaultRequestHeaders.Accept.Add(New System.Net.Http.Headers.MediaTypeWithQualityHeaderValue("application/json"))
                client.DefaultRequestHeaders.Add("user-Agent", "YOUR_USER_AGENT_KEY")
                If parametros = "" Then
                    ' .Result blocks the calling thread until the request completes; a failure
                    ' surfaces as an AggregateException, which the Catch below unwraps.
                    response = client.GetAsync(url).Result
                Else
                    response = client.GetAsync(url & parametros).Result
                End If
                If response.IsSuccessStatusCode Then
                    ' The body is returned as received; for the variables endpoint it is the JSON
                    ' that the CSV exporters deserialise into HorariosVariables_DTO.
                    Dim responseValue As String = response.Content.ReadAsStringAsync().Result
                    salida = responseValue
                Else
                    ' The non-success path falls through to return the still-empty salida, so
                    ' callers see the same empty string for an HTTP error as for an empty body.
                    MessageBox.Show("Error Code" & CInt(response.StatusCode) & " : Message - " & response.ReasonPhrase)
                End If
                Return salida
            End Using

        Catch ex As Exception
            ' GetBaseException reports the innermost exception rather than the AggregateException
            ' wrapper raised by .Result.
            MessageBox.Show("Error: " & ex.GetBaseException().Message)
            Return ""
        End Try

    End Function

#Region "Publicados"

    ''' <summary>
    ''' Flattens a contract-variation proposal and its header into the scalar arguments of the
    ''' service method guardarDatosContratoVariacion and returns the Long code the service answers.
    ''' The variation window goes both as Date values and as dd/MM/yyyy text.
    ''' </summary>
    Function guardarDatosContratoVariacion_procedimiento_almacenado(Instalacion As Integer, cabecera As Rh_cnt_cab, propuesta As Rh_cnt_traba_contrat_horas, fecInicioVariacion As Date, fecFinVariacion As Date) As Long
        Dim lnCODIGO As Long
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient
        Dim empresa As String = propuesta.Codigo_empresa
        Dim delegacion As String = cabecera.Delegacion
        Dim dni As String = propuesta.Dni
        ' fechaPagado and usuario_fecha_propuesta are both formatted from Usuario_fecha_propuesta,
        ' so the service receives the same day in two arguments.
        Dim fechaPagado As String = propuesta.Usuario_fecha_propuesta.ToString("dd/MM/yyyy")
        Dim usuario_propuesta As String = propuesta.Usuario_propuesta
        Dim usuario_fecha_propuesta As String = propuesta.Usuario_fecha_propuesta.ToString("dd/MM/yyyy")
        Dim subempresa As String = cabecera.Subempresa
        Dim codigo_trabajador As String = cabecera.Codigo_trabajador
        ' Hour figures become text with a comma decimal separator whatever the current culture:
        ' 37.5 printed as "37.5" becomes "37,5", and a culture that already prints "37,5" is left
        ' unchanged. The SQL builders further down do the opposite and turn commas into dots.
        Dim horas_jornada_completa As String = propuesta.Horas_jornada_completa.ToString().Replace(".", ",")
        Dim horas_contrato As String = propuesta.Horas_contrato.ToString().Replace(".", ",")
        Dim porc_horas As String = propuesta.Porc_horas.ToString().Replace(".", ",")
        Dim horas_lunes As String = propuesta.Horario.Horas_Lunes.ToString().Replace(".", ",")
        Dim horas_martes As String = propuesta.Horario.Horas_Martes.ToString().Replace(".", ",")
        Dim horas_miercoles As String = propuesta.Horario.Horas_Miercoles.ToString().Replace(".", ",")
        Dim horas_jueves As String = propuesta.Horario.Horas_Jueves.ToString().Replace(".", ",")
        Dim horas_viernes As String = propuesta.Horario.Horas_Viernes.ToString().Replace(".", ",")
        Dim horas_sabado As String = propuesta.Horario.Horas_Sabado.ToString().Replace(".", ",")
        Dim horas_domingo As String = propuesta.Horario.Horas_Domingo.ToString().Replace(".", ",")
        ' tiempo_parcial travels as a Boolean and observaciones as stored, without any conversion.
        Dim tiempo_parcial As Boolean
        Dim observaciones As String
        Dim fecha_inicio_increento_salarial As String
        Dim fecha_fin_incremento_salarial As String
        tiempo_parcial = propuesta.Tiempo_parcial
        observaciones = propuesta.Observaciones
        fecha_inicio_increento_salarial = fecInicioVariacion.ToString("dd/MM/yyyy")
        fecha_fin_incremento_salarial = fecFinVariacion.ToString("dd/MM/yyyy")
        ' Most arguments are strings, so their order must match the service signature exactly; a
        ' swapped pair would still compile.
        lnCODIGO = ws.guardarDatosContratoVariacion(Instalacion, fecInicioVariacion, fecFinVariacion,
                                         My.Settings.Password, empresa, delegacion, dni, fechaPagado, usuario_propuesta, usuario_fecha_propuesta, subempresa,
                                         codigo_trabajador, horas_jornada_completa, horas_contrato, porc_horas, horas_lunes, horas_martes, horas_miercoles,
                                         horas_jueves, horas_viernes, horas_sabado, horas_domingo, observaciones, fecha_inicio_increento_salarial,
                                         fecha_fin_incremento_salarial, tiempo_parcial)
        Return lnCODIGO
    End Function

    ''' <summary>
    ''' Looks up the worker's group in the group table with NUMERO_TABLA 6 and hands it back through
    ''' the two ByRef arguments. With no row both outputs become a single space; otherwise the first
    ''' row supplies the code from column 1 and the description from column 0.
    ''' </summary>
    Private Sub Nivel_Formativo(ByVal CodTrabajador As String, ByRef Descripcion_Nivel As String, ByRef Codigo_Nivel As String)
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient()

        Dim sql As String
        sql = "SELECT G.DESCRIPCION,G.CODIGO_GRUPO FROM LIBRA.RH_TRABAJADOR_GRUPOS TG, LIBRA.RH_GRUPOS_SUBGRUPOS G "
        sql = sql & "WHERE "
        sql = sql & "  TG.CODIGO_GRUPO=G.CODIGO_GRUPO AND G.NUMERO_TABLA=6 AND TG.CODIGO_TRABAJADOR='" & CodTrabajador & "'"

        ' ObtenerTabla returns the whole result set; only its first row is used below.
        Dim dt = ws.ObtenerTabla(sql, My.Settings.Password)
        If dt.Rows.Count = 0 Then
            Descripcion_Nivel = " "
            Codigo_Nivel = " "
        Else
            Codigo_Nivel = dt.Rows(0)(1)
            Descripcion_Nivel = dt.Rows(0)(0)
        End If
    End Sub

    ''' <summary>
    ''' Returns the stored percentage for a worker in one month, where FiltroFecha is MMYYYY text.
    ''' NVL turns a null percentage into 0, and the text from DevolverString is converted implicitly
    ''' to Double on return. LIKE makes any wildcard characters in CodProductor act as patterns.
    ''' </summary>
    Function ObtenerPorcetajeJC(ByVal CodProductor As String, ByVal FiltroFecha As String) As Double
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient()
        Dim SQL As String = "SELECT NVL(PORCENTAJE,0) FROM TRABAJADORES_ENVIO_UNICO WHERE CODIGO_TRABAJADOR LIKE '" & CodProductor & "' AND TO_CHAR(FECHA,'MMYYYY')='" & FiltroFecha & "'"
        ObtenerPorcetajeJC = ws.DevolverString(SQL, My.Settings.Password)

    End Function

    ''' <summary>
    ''' Finds the employer tax id for a worker by matching RH_TRABAJADORES.DNI against the given DNI
    ''' minus its first character, anywhere in the field: "X1234567L" searches for "%1234567L%".
    ''' Returns "-1" when nothing matches, else the CIF column of the first row; an empty Dni throws
    ''' from Substring(1).
    ''' </summary>
    Private Function ObtenerEmpresaId(Dni As String) As String
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient()
        Dim Sql = "SELECT E.NIF CIF FROM RH_TRABAJADORES T, RH_SUBEMPRESAS E WHERE T.EMPRESA = E.CODIGO_EMPRESA AND T.SUBEMPRESA = E.CODIGO_SUBEMPRESA AND  T.DNI like '%" & Dni.Substring(1) & "%'"
        Debug.WriteLine(Sql)
        Dim dt = ws.ObtenerTabla(Sql, My.Settings.Password)
        ' Select with no filter returns every row, so its length equals the row count.
        If dt.Select.Length = 0 Then Return "-1"
        Return dt.Rows.Item(0)("CIF")
    End Function

    Function ObtenerConvenioBD(Instalacion As Integer) As String
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient()
        Dim SQL As String
        SQL = "SELECT C.NOMBRE FROM CENTRO@HORARIOS I, CONVENIO@HORARIOS C WHERE C.CONVENIO_ID=I.CONVENIO_ID AND CENTRO_ID=" & Instalacion

        ObtenerConvenioBD = ws.DevolverString(SQL, My.Settings.Password)

    End Function

    ''' <summary>
    ''' Returns the ALIAS of one installation; ObtenerNombreInstalaciones uses it to name export
    ''' files for a single centre.
    ''' </summary>
    Function ObtenerNombreCentroBD(Instalacion As Integer) As String
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient()
        Dim SQL As String
        SQL = "SELECT ALIAS FROM INSTALACIONES@REAL WHERE CODINSTALACION=" & Instalacion

        ObtenerNombreCentroBD = ws.DevolverString(SQL, My.Settings.Password)

    End Function
#End Region
#Region "Preguntar"
    ''' <summary>
    ''' Turns an Instalaciones predicate fragment into the display name used in CSV file names.
    ''' Three exact fragments map to fixed group names. Any other fragment longer than two
    ''' characters has its first two characters dropped and the rest parsed as one centre code, so
    ''' "= 25" yields 25 and that centre's ALIAS. Two characters or fewer give "Error", and a
    ''' non-numeric tail makes Integer.Parse throw.
    ''' </summary>
    Function ObtenerNombreInstalaciones(Instalaciones As String) As String
        Dim Instalacion As Integer
        Select Case Instalaciones
            ' Matching is on exact text: "IN (5, 10)" with an extra space falls through to Case
            ' Else, where parsing "(5, 10)" throws.
            Case "IN (5,10)"
                Return "OVIEDO"

            Case "IN (11,13)"
                Return "ALMERIA"
            Case "IN (101, 102, 104, 105, 107, 108, 110, 111, 112, 113, 114, 115, 116, 118)"
                Return "CENTROS 24H"
            Case Else
                If Instalaciones.Length > 2 Then
                    Instalacion = Integer.Parse(Instalaciones.Substring(2).Trim)
                    Return AccesoBD.ObtenerNombreCentroBD(Instalacion)
                Else
                    Return "Error"
                End If
        End Select

    End Function

#End Region

#Region "No usar"
    ''' <summary>
    ''' Returns a category name through nested queries: the innermost takes the highest
    ''' TRABAJADOR_LABORAL_ID for the NIF, the middle one that record's agreement and category, and
    ''' the outer one the matching CONVENIO_CATEGORIA name.
    ''' </summary>
    Public Function ObtenerGrupo(Dni As String) As String
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient()
        Dim Sql As String = "SELECT NOMBRE FROM CONVENIO_CATEGORIA@HORARIOS "
        Sql += "WHERE "
        Sql += " (CONVENIO_ID,CONVENIO_CATEGORIA_ID) IN "
        Sql += " (SELECT CONVENIO_ID,CATEGORIA_ID FROM TRABAJADOR_LABORAL@HORARIOS TL  "
        Sql += "  WHERE "
        Sql += "  TRABAJADOR_LABORAL_ID IN ( "
        Sql += "  SELECT MAX(TRABAJADOR_LABORAL_ID) FROM TRABAJADOR@HORARIOS T, TRABAJADOR_LABORAL@HORARIOS TL "
        Sql += "  WHERE T.NIF = '" & Dni & "'))"

        Return ws.DevolverString(Sql, My.Settings.Password)

    End Function

    ''' <summary>
    ''' Same nested lookup as ObtenerGrupo, but the innermost query also filters by centre and joins
    ''' TRABAJADOR to TRABAJADOR_LABORAL, and the result is the CONVENIO_ID instead of the name.
    ''' </summary>
    Public Function ObtenerCodigoGrupo(CodInstalacion As String, Dni As String) As String
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient()
        Dim Sql As String = "SELECT  CONVENIO_ID FROM CONVENIO_CATEGORIA@HORARIOS "

        Sql += "WHERE "
        Sql += " (CONVENIO_ID,CONVENIO_CATEGORIA_ID) IN "
        Sql += " (SELECT CONVENIO_ID,CATEGORIA_ID FROM TRABAJADOR_LABORAL@HORARIOS TL  "
        Sql += "  WHERE "
        Sql += "  TRABAJADOR_LABORAL_ID IN ( "
        Sql += "  SELECT MAX(TRABAJADOR_LABORAL_ID) FROM TRABAJADOR@HORARIOS T, TRABAJADOR_LABORAL@HORARIOS TL "
        Sql += "  WHERE T.CENTRO_ID=" & CodInstalacion & " AND T.TRABAJADOR_ID = TL.TRABAJADOR_ID AND T.NIF = '" & Dni & "'))"

        Return ws.DevolverString(Sql, My.Settings.Password)

    End Function

    Function ObtenerFechaInicioContrato(ByVal CodProductor As String, Optional ByVal FechaFinContrato As String = "01/01/2100") As Date
        Dim Sql As String
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient()
        Dim Filtro As String = ""
        CodProductor = ws.DevolverString("SELECT NVL(CODIGO_PRODUCTOR,0) FROM HORARIOS.TRABAJADOR WHERE CODIGO_PRODUCTOR_A3 LIKE '" & CodProductor & "'", My.Settings.Password)
        Sql = "SELECT MAX(FECHA_VALIDEZ) FECHA FROM LIBRA.RH_TRABAJADOR_ALTA_BAJA WHERE CODIGO_TRABAJADOR Like '" & CodProductor & "' AND TIPO_FECHA='A'"
        If FechaFinContrato <> "01/01/2100" Then
            Filtro = ObtenerFechaOracle(CDate(FechaFinContrato))
            Filtro = " AND FECHA_VALIDEZ <= " & Filtro
        End If

        Return "01/01/1900"
    End Function

#End Region


#Region "Horas contrato"

    ''' <summary>
    ''' Returns a termination ('B') date from RH_TRABAJADOR_ALTA_BAJA. Passing the far-future
    ''' default date asks for the latest termination ever recorded; any other FechaAlta asks for the
    ''' first termination on or after it. No row or a null MIN/MAX both give the early fixed date,
    ''' which callers then compare like any real date.
    ''' </summary>
    Function ObtenerFechaFinContrato(ByVal CodProductor As String, ByVal FechaAlta As Date) As Date
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient()
        Dim Sql As String
        Dim dt As DataTable
        If FechaAlta = "01/01/2100" Then
            Sql = "SELECT MAX(FECHA_VALIDEZ) FECHA FROM LIBRA.RH_TRABAJADOR_ALTA_BAJA WHERE CODIGO_TRABAJADOR Like '" & CodProductor & "' AND TIPO_FECHA='B' "
        Else
            ' The value returned by ObtenerFechaOracle is spliced straight into the text as the
            ' date expression.
            Sql = "SELECT MIN(FECHA_VALIDEZ) FECHA FROM LIBRA.RH_TRABAJADOR_ALTA_BAJA WHERE CODIGO_TRABAJADOR Like '" & CodProductor & "' AND TIPO_FECHA='B' AND FECHA_VALIDEZ >= " & ObtenerFechaOracle(FechaAlta)
        End If

        dt = ws.ObtenerTabla(Sql, My.Settings.Password)
        ' An aggregate without GROUP BY returns one row even when nothing matches, so in practice
        ' the DBNull check is what detects the empty case.
        If dt.Rows.Count > 0 Then
            If Not IsDBNull(dt.Rows(0)("FECHA")) Then
                Return dt.Rows(0)("FECHA")
            Else
                Return "01/01/1900"
            End If

        Else
            Return "01/01/1900"
        End If

    End Function

    ''' <summary>
    ''' Returns the weekly contract hours of the most recent labour record starting on or before
    ''' FechaFin. Through the ByRef HorasJornadaCompleta it also returns the full-time weekly hours
    ''' of that record's agreement category, computed as MINUTOS_JORNADA_COMPLETA / 60, so 2340
    ''' minutes give 39. No row, or a null HORAS_CONTRATO, sets both results to 0.
    ''' </summary>
    Function ObtenerHorasContrato(ByVal CodProductor As String, ByRef HorasJornadaCompleta As Double, FechaFin As Date) As Double
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient()
        Dim Sql As String

        Dim dt As Data.DataTable
        ' The multi-line literal keeps its line breaks and indentation in the SQL text, which the
        ' database treats as whitespace.
        Sql = "SELECT TL.HORAS_SEMANALES HORAS_CONTRATO,(CC.MINUTOS_JORNADA_COMPLETA / 60) HORAS_JORNADA_COMPLE FROM HORARIOS.TRABAJADOR_LABORAL TL
                    INNER Join HORARIOS.TRABAJADOR T ON (TL.TRABAJADOR_ID=T.TRABAJADOR_ID)
                    INNER Join HORARIOS.CONVENIO_CATEGORIA CC ON (TL.CONVENIO_ID=CC.CONVENIO_ID And TL.CATEGORIA_ID=CC.CONVENIO_CATEGORIA_ID) 
                    WHERE
                      T.CODIGO_PRODUCTOR_A3 = '" & CodProductor & "' AND TRUNC(FECHA_INICIO) <= " & ObtenerFechaOracle(FechaFin) & "
                    ORDER BY FECHA_INICIO DESC"

        dt = ws.ObtenerTabla(Sql, My.Settings.Password)

        ' Rows come newest first, so row 0 is the record in force on FechaFin and older records
        ' are ignored.
        If dt.Rows.Count > 0 Then
            If Not IsDBNull(dt.Rows(0)("HORAS_CONTRATO")) Then
                ObtenerHorasContrato = dt.Rows(0)("HORAS_CONTRATO")
                HorasJornadaCompleta = dt.Rows(0)("HORAS_JORNADA_COMPLE")
            Else
                ObtenerHorasContrato = 0
                HorasJornadaCompleta = 0
            End If
        Else
            ObtenerHorasContrato = 0
            HorasJornadaCompleta = 0
        End If
        Return ObtenerHorasContrato

    End Function

    ''' <summary>
    ''' Returns the full-time hours of the contract record in force on Fecha. The subquery takes the
    ''' latest FECHA_CONTRATO and the latest FECHA_VALIDEZ among records dated up to Fecha,
    ''' independently of each other, and the outer query needs one row holding both values together.
    ''' When no row holds both, or the value is null, 0 is returned.
    ''' </summary>
    Function ObtenerHorasConvenio(ByVal CodProductor As String, ByVal Fecha As Date) As Double
        Dim Sql As String
        Dim dt As Data.DataTable
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient()
        Sql = " SELECT HORAS_JORNADA_COMPLE FROM LIBRA.RH_TRABAJADOR_CONTRATOS_HORAS
                    WHERE
                        CODIGO_TRABAJADOR='" & CodProductor & "' AND (FECHA_CONTRATO,FECHA_VALIDEZ) IN
                        (SELECT MAX(FECHA_CONTRATO),MAX(FECHA_VALIDEZ) FROM LIBRA.RH_TRABAJADOR_CONTRATOS_HORAS
                         WHERE
                            CODIGO_TRABAJADOR='" & CodProductor & "' AND FECHA_CONTRATO <=" & ObtenerFechaOracle(Fecha) & ")"
        dt = ws.ObtenerTabla(Sql, My.Settings.Password)
        If dt.Rows.Count > 0 Then
            If Not IsDBNull(dt.Rows(0)("HORAS_JORNADA_COMPLE")) Then
                Return dt.Rows(0)("HORAS_JORNADA_COMPLE")
            Else
                Return 0
            End If
        Else
            Return 0
        End If

    End Function

#End Region

    ''' <summary>
    ''' Validates a nine-character identity number. A leading X, Y or Z becomes 0, 1 or 2 in a
    ''' numeric copy, the first eight characters of that copy become a number, and its remainder
    ''' modulo 23 plus one picks a character from the 23-letter table. Example: 12345678 gives
    ''' quotient 536768 and remainder 14, so the 15th table character is compared with the ninth
    ''' character of the input. Any other length returns False at once.
    ''' </summary>
    Function CalculaNIF(ByVal dni As Object) As Boolean

        ' Errors raised in the length and prefix handling jump to l0, which leaves the function
        ' with whatever value it has so far.
        On Error GoTo l0
        Dim res, NIFSinChequeador, soloLetra As String
        Dim Longdni As Integer
        Dim CharDni, numeros As Object
        Dim modulo, valor3 As Long

        Longdni = Len(dni)

        soloLetra = Mid(dni, 1, 1)
        NIFSinChequeador = dni
        If Longdni <> 9 Then
            CalculaNIF = False
            Exit Function
        End If

        ' Only the first character is tested, in either case, and only the numeric copy dni
        ' changes; NIFSinChequeador keeps the letter so the rebuilt value can be compared with the
        ' input.
        If soloLetra.Contains("X") Or soloLetra.Contains("x") Then
            dni = "0" & Mid(dni, 2, Longdni)
        ElseIf soloLetra.Contains("Y") Or soloLetra.Contains("y") Then
            dni = "1" & Mid(dni, 2, Longdni)
        ElseIf soloLetra.Contains("Z") Or soloLetra.Contains("z") Then
            dni = "2" & Mid(dni, 2, Longdni)
        End If

        ' CharDni keeps the original first eight characters, letter prefix included, while numeros
        ' takes the same positions from the substituted copy.
        CharDni = Mid(NIFSinChequeador, 1, Longdni - 1)
        numeros = Mid(dni, 1, Longdni - 1)

        On Error Resume Next
        CalculaNIF = ""
        ' Val reads leading digits and stops at the first non-digit, so a malformed body turns
        ' into a smaller number or 0 instead of raising an error.
        numeros = Val(numeros)
        If Trim(numeros) = "" Then
            Exit Function
        End If
        If Not IsNumeric(numeros) Then
            Exit Function
        End If

        valor3 = numeros

        ' Bodies below 23, including 0 from a body without leading digits, exit here before any
        ' check character is computed.
        If valor3 < 23 Then
            Exit Function
        End If

        ' Int(valor3 / 23) is the quotient; subtracting quotient × 23 leaves the remainder 0–22,
        ' and the + 1 turns it into Mid's one-based position.
        modulo = Int(valor3 / 23)
        valor3 = (valor3) - (modulo * 23) + 1
        ' Mid with length 1 returns the single table character at position valor3, which lies
        ' between 1 and 23.
        res = CharDni & Mid("TRWAGMYFPDXBNJZSQVHLCKE", valor3, 1)
        ' res is nine characters built from the input's first eight, so Contains holds exactly
        ' when the ninth character equals the computed one; the comparison is case-sensitive, so a
        ' lower-case check letter fails.
        CalculaNIF = res.Contains(NIFSinChequeador)

        Exit Function
l0:
        On Error GoTo 0
    End Function
#Region "general"
    Function obtenerUsuarioLibra(ByVal codUsuario As Integer) As String
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient
        Dim resultado As String
        Dim sql As String = "SELECT USUARIO FROM USUAARIOSGESPORT_USUARIOSLIBRA@REAL U WHERE U.CODUSUARIO=" & codUsuario

        Try
            resultado = ws.DevolverString(sql, My.Settings.Password)
        Catch ex As Exception
            resultado = ""
        End Try

        Return resultado
    End Function
    ''' <summary>
    ''' Same pattern for the delegation of an installation: the code is spliced in as a number and
    ''' exceptions become an empty string.
    ''' </summary>
    Function obtenerDelegacion(ByVal CodInstalacion As Integer) As String
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient
        Dim resultado As String
        Dim sql As String = "SELECT DELEGACION FROM INSTALACIONES_DELEGACIONES@REAL U WHERE CODINSTALACION=" & CodInstalacion

        Try
            resultado = ws.DevolverString(sql, My.Settings.Password)
        Catch ex As Exception
            resultado = ""
        End Try

        Return resultado
    End Function
    ''' <summary>
    ''' Returns the TRABAJADOR_ID of the worker within the given centres. Instalaciones follows
    ''' CENTRO_ID directly, so it must be a complete predicate such as "IN (5,10)" or "= 7". A
    ''' service exception gives "-1", the value InsercionVacaciones checks before writing anything.
    ''' </summary>
    Function ObtenerIdTrabajador(ByVal CodProductor As String, ByVal Instalaciones As String) As String
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient
        Dim sql As String = "SELECT TRABAJADOR_ID FROM HORARIOS.TRABAJADOR WHERE CENTRO_ID " & Instalaciones & " AND CODIGO_PRODUCTOR_A3='" & CodProductor & "'"
        Try
            Return ws.DevolverString(sql, My.Settings.Password)
        Catch ex As Exception
            Return "-1"
        End Try
    End Function
    ''' <summary>
    ''' Returns the payroll work-centre code linked to an installation, or an empty string when the
    ''' service throws.
    ''' </summary>
    Function obtenerCentroTrabajo(ByVal CodInstalacion As Integer) As String
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient
        Dim resultado As String
        Dim sql As String = "SELECT CENTRO_TRABAJO FROM INSTALACIONES_CENTROSTRABAJO@REAL U WHERE CODINSTALACION=" & CodInstalacion

        Try
            resultado = ws.DevolverString(sql, My.Settings.Password)
        Catch ex As Exception
            resultado = ""
        End Try

        Return resultado
    End Function
    ''' <summary>
    ''' Returns the full NOMBRE of the installation, where ObtenerNombreCentroBD returns the ALIAS;
    ''' empty on exception.
    ''' </summary>
    Function obtenerCentro(ByVal CodInstalacion As Integer) As String
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient
        Dim resultado As String
        Dim sql As String = "SELECT NOMBRE FROM INSTALACIONES@REAL U WHERE CODINSTALACION=" & CodInstalacion

        Try
            resultado = ws.DevolverString(sql, My.Settings.Password)
        Catch ex As Exception
            resultado = ""
        End Try

        Return resultado
    End Function
    ''' <summary>
    ''' Resolves the subempresa by joining the installation's work centre to RH_CENTROS on
    ''' CENTRO_TRABAJO = CODIGO_CENTRO; empty on exception.
    ''' </summary>
    Function obtenerSubEmpresa(ByVal CodInstalacion As Integer) As String
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient
        Dim resultado As String
        Dim sql As String = "SELECT CODIGO_SUBEMPRESA FROM INSTALACIONES_CENTROSTRABAJO@REAL  INNER JOIN LIBRA.RH_CENTROS  " &
                            "ON CENTRO_TRABAJO =  CODIGO_CENTRO WHERE CODINSTALACION=" & CodInstalacion

        Try
            resultado = ws.DevolverString(sql, My.Settings.Password)
        Catch ex As Exception
            resultado = ""
        End Try

        Return resultado
    End Function

    ''' <summary>
    ''' Deletes the header rows of one proposal process on one calendar day; TRUNC drops the time
    ''' part of CODIGO_FECHA, so rows stamped at any time that day match. Returns 1 unconditionally.
    ''' </summary>
    Function eliminiarRegistroTabla_RH_CNT_CAB(ByVal codigo_proceso As Long, ByVal fecha_proceso As Date) As Integer
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient
        ' The day is formatted dd/MM/yyyy and parsed by TO_DATE with the same mask; in a .NET
        ' format string '/' is the culture's date separator, so the text matches the mask only
        ' where that separator is a slash.
        Dim sql As String = "DELETE FROM LIBRA.RH_CNT_CAB C WHERE C.CODIGO_PROCESO =" & codigo_proceso & " and TRUNC(C.CODIGO_FECHA) = TO_DATE('" & fecha_proceso.ToString("dd/MM/yyyy") & "', 'DD/MM/YYYY')"
        ws.InsercionUpdate(sql, My.Settings.Password)
        Return 1
    End Function

    ''' <summary>
    ''' Same process-and-day delete for the hours rows in RH_CNT_TRAB_CONTRAT_HORAS; returns 1
    ''' unconditionally.
    ''' </summary>
    Function eliminiarRegistroTabla__RH_CNT_TRAB_CONTRAT_HORAS_LIBRA(ByVal codigo_proceso As Long, ByVal fecha_proceso As Date) As Integer
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient
        Dim sql As String = "DELETE FROM LIBRA.RH_CNT_TRAB_CONTRAT_HORAS C WHERE C.CODIGO_PROCESO =" & codigo_proceso & " and TRUNC(C.CODIGO_FECHA) = TO_DATE('" & fecha_proceso.ToString("dd/MM/yyyy") & "', 'DD/MM/YYYY')"
        ws.InsercionUpdate(sql, My.Settings.Password)
        Return 1
    End Function

    ''' <summary>
    ''' Deletes the document link row that insertarIdDocumento writes, narrowed additionally to one
    ''' IDDOCUMENTO.
    ''' </summary>
    Function eliminiarRegistroTabla_ID_PROPUESTAS_TRABAJADORES(ByVal documento As Long, ByVal codigo_proceso As Long, ByVal fecha_proceso As Date) As Integer
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient
        Dim sql As String = "DELETE FROM IDS_PROPUESTAS_TRABAJADORES@REAL P WHERE P.IDDOCUMENTO = " & documento & " and  P.CODIGO_PROCESO =" & codigo_proceso & " and TRUNC(P.CODIGO_FECHA) = TO_DATE('" & fecha_proceso.ToString("dd/MM/yyyy") & "', 'DD/MM/YYYY')"
        ws.InsercionUpdate(sql, My.Settings.Password)
        Return 1
    End Function

    ''' <summary>
    ''' Reads STATUS from the hours table using the same process-and-day key as the delete functions
    ''' above.
    ''' </summary>
    Function obtenerEstadoPropuesta(ByVal codigo_proceso As Long, ByVal fecha_proceso As Date) As String
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient
        Dim sql As String = "SELECT STATUS FROM LIBRA.RH_CNT_TRAB_CONTRAT_HORAS C WHERE C.CODIGO_PROCESO =" & codigo_proceso & " and TRUNC(C.CODIGO_FECHA) = TO_DATE('" & fecha_proceso.ToString("dd/MM/yyyy") & "', 'DD/MM/YYYY')"
        Return ws.DevolverString(sql, My.Settings.Password)
    End Function

    ''' <summary>
    ''' Clears the proposal number and termination date of one TRABAJADORES_ENVIO_UNICO row
    ''' identified by worker, FECHA and FECHA_INICIO, undoing what ActualizaDatosPropuestaEnvioUnico
    ''' sets. Errors are shown in a critical message box and not rethrown.
    ''' </summary>
    Sub eliminarPropuesta(ByVal CodProductor As String, ByVal Fecha As Date, ByVal Fecha_Inicio As Date)
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient
        Dim Sql As String
        Try
            ' FECHA and FECHA_INICIO are compared by equality with midnight values from TO_DATE,
            ' so only rows stored without a time part match.
            Sql = "UPDATE TRABAJADORES_ENVIO_UNICO SET NUMPROPUESTA = NULL, FECHA_BAJA=NULL 
                   WHERE CODIGO_TRABAJADOR='" & CodProductor & "' AND FECHA = TO_DATE('" & Fecha.ToString("dd/MM/yyyy") & "', 'DD/MM/YYYY')
                   AND FECHA_INICIO = TO_DATE('" & Fecha_Inicio.ToString("dd/MM/yyyy") & "', 'DD/MM/YYYY')"
            ws.InsercionUpdate(Sql, My.Settings.Password)
        Catch Ex As Exception
            MsgBox(Ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Records the link between a proposal process and the document id the service issued, together
    ''' with the worker's DNI, centre and variation window. The manual variant differs only by also
    ''' writing MANUAL = 'S'.
    ''' </summary>
    Function insertarIdDocumento(ByVal codigo_proceso As Long, ByVal codigo_fecha As Date, ByVal idDocumento As Long, centro_id As Integer, dni As String, fecha_inicio_variacion As Date, fecha_fin_variacion As Date,
                                 Optional isManual As Boolean = False) As Object
        Dim sql As String = ""
        Dim resultado As Boolean = False
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient

        If Not isManual Then
            sql = "INSERT INTO IDS_PROPUESTAS_TRABAJADORES@REAL (CODIGO_PROCESO, CODIGO_FECHA, IDDOCUMENTO, DNI, FECHA_INICIO_VARIACION, FECHA_FIN_VARIACION,CENTRO_ID) VALUES (" & codigo_proceso & ", TO_DATE('" & codigo_fecha.ToString("dd/MM/yyyy") & "', 'dd/MM/yyyy')," & idDocumento & ",'" & dni & "', TO_DATE('" & fecha_inicio_variacion.ToString("dd/MM/yyyy") & "','DD/MM/YYYY'),  TO_DATE('" & fecha_fin_variacion.ToString("dd/MM/yyyy") & "','DD/MM/YYYY'), " & centro_id & ")"
        Else
            sql = "INSERT INTO IDS_PROPUESTAS_TRABAJADORES@REAL (CODIGO_PROCESO, CODIGO_FECHA, IDDOCUMENTO, DNI, FECHA_INICIO_VARIACION, FECHA_FIN_VARIACION,CENTRO_ID, MANUAL) VALUES (" & codigo_proceso & ", TO_DATE('" & codigo_fecha.ToString("dd/MM/yyyy") & "', 'dd/MM/yyyy')," & idDocumento & ",'" & dni & "', TO_DATE('" & fecha_inicio_variacion.ToString("dd/MM/yyyy") & "','DD/MM/YYYY'),  TO_DATE('" & fecha_fin_variacion.ToString("dd/MM/yyyy") & "','DD/MM/YYYY'), " & centro_id & ", 'S')"
        End If
        ' The outcome of InsercionUpdate is not inspected; the True returned below, boxed in an
        ' Object, only means the call came back.
        ws.InsercionUpdate(sql, My.Settings.Password)
        resultado = True
        Return resultado
    End Function
#End Region

    ''' <summary>
    ''' Weekday with FirstDayOfWeek.Monday numbers Monday 1 through Sunday 7, and each value has its
    ''' own Case, so "ERROR" is not reached for a valid Date.
    ''' </summary>
    Function ObtenerDiaSemana(ByVal Fecha As Date) As String
        Dim dia As Integer
        dia = Weekday(Fecha, FirstDayOfWeek.Monday)

        Select Case dia
            Case 1
                Return "LUNES"
            Case 2
                Return "MARTES"
            Case 3
                Return "MIÉRCOLES"
            Case 4
                Return "JUEVES"
            Case 5
                Return "VIERNES"
            Case 6
                Return "SÁBADO"
            Case 7
                Return "DOMINGO"
            Case Else
                Return "ERROR"
        End Select
    End Function
    ''' <summary>
    ''' True when TRABAJADORES_ENVIO_UNICO already holds any row for the installation in the MMYYYY
    ''' month.
    ''' </summary>
    Function ExisteEnvioUnico(ByVal CodInstalacion As String, ByVal Fecha As String) As Boolean
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient
        Dim dt As DataTable
        Dim Sql As String

        ' CODINSTALACION is compared with "=" and spliced unquoted, so here one numeric code is
        ' expected rather than an Instalaciones fragment.
        Sql = "SELECT CODINSTALACION FROM TRABAJADORES_ENVIO_UNICO WHERE " &
              "CODINSTALACION=" & CodInstalacion & " AND TO_CHAR(FECHA,'MMYYYY')='" & Fecha & "'"
        dt = ws.ObtenerTabla(Sql, My.Settings.Password)

        If dt.Rows.Count > 0 Then
            Return True
        Else
            Return False
        End If

    End Function


    ''' <summary>
    ''' Computes a day-weighted average of the proposed weekly hours for a worker from FechaInicio
    ''' up to FechaInicioVacaciones, used as the vacation average. With Reduccion 0 or 100 it walks
    ''' the worker's monthly rows in date order; any other reduction uses
    ''' ObtenerPorcentajeHorasContratoLibra for the date ObtenerPrimerDiaMes gives.
    ''' </summary>
    Function obtenerPromedioVacaciones(ByVal CodProductor As String, ByVal FechaInicio As Date, ByVal FechaInicioVacaciones As Date, ByVal Reduccion As Double) As Double
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient
        Dim Dt As DataTable = Nothing
        Dim Sql As String
        Dim SumaProdP, HorasDiaAux As Double
        Dim C, Dias, LDias, SumaDias As Long
        Dim FechaMax As Date
        Dim FechaFinVacaciones As Date

        If Reduccion = 0 Or Reduccion = 100 Then

            ' Rows are read only while FECHA is before this bound, though the last span itself
            ' still runs up to FechaInicioVacaciones.
            FechaFinVacaciones = ObtenerPrimerDiaMes(FechaInicioVacaciones)
            ' The worker can match by CODIGO_TRABAJADOR_A3 or CODIGO_TRABAJADOR, and NVL turns
            ' missing proposal hours into 0 so those days still count in the divisor.
            Sql = " SELECT FECHA_INICIO FECHA_CONTRATO,FECHA FECHA_VALIDEZ,NVL(HORAS_PROPUESTA,0) HORAS FROM TRABAJADORES_ENVIO_UNICO EU
               WHERE
                 (EU.CODIGO_TRABAJADOR_A3 = '" & Trim(CodProductor) & "' OR EU.CODIGO_TRABAJADOR LIKE '" & Trim(CodProductor) & "') AND FECHA >= " & ObtenerFechaOracle(FechaInicio) & "
                 And FECHA < " & ObtenerFechaOracle(FechaFinVacaciones) & " ORDER BY FECHA_VALIDEZ"
            ' FechaInicio is a ByVal copy, so advancing it in the loop below leaves the caller's
            ' value untouched.
            Dt = ws.ObtenerTabla(Sql, My.Settings.Password)

            SumaDias = 0
            Dias = 0
            If Not IsNothing(Dt) And Dt.Rows.Count > 0 Then
                ' Each row covers from the running FechaInicio to the next row's date, or to
                ' FechaInicioVacaciones for the last row, both ends included. Example: start on
                ' day 1, rows dated day 1 with 20 hours and day 11 with 30 hours, vacation on day
                ' 20: first span days 1–11 is 11 days and 220; start moves to day 12; second span
                ' 12–20 is 9 days and 270; 490 / 20 gives 24.5.
                For C = 0 To Dt.Rows.Count - 1
                    If C < Dt.Rows.Count - 1 Then
                        FechaMax = Dt.Rows(C + 1)("FECHA_VALIDEZ")
                    Else
                        FechaMax = FechaInicioVacaciones
                    End If
                    LDias = DateDiff(DateInterval.Day, FechaInicio, FechaMax) + 1
                    Dias = LDias

                    SumaDias += LDias
                    ' HORAS is already 0 for null proposals because of NVL, so a span without
                    ' proposal hours pulls the average down.
                    HorasDiaAux = Dt.Rows(C)("HORAS")
                    SumaProdP += (HorasDiaAux * Dias)
                    ' Advancing to the day after FechaMax keeps consecutive spans from counting
                    ' the same day twice.
                    FechaInicio = DateAdd(DateInterval.Day, 1, FechaMax)

                Next
            End If
            obtenerPromedioVacaciones = 0
            ' With no rows SumaDias stays 0 and SumaProdP, never assigned, is returned as 0.
            If SumaDias > 0 Then
                ' The average is rounded to two places before the cap, so 38.95 becomes 39 while
                ' exactly 38.9 stays.
                SumaProdP = Math.Round(SumaProdP / SumaDias, 2)
                '25/03/2020
                If SumaProdP > 38.9 Then
                    SumaProdP = 39
                End If
            End If
        Else
            'Si tiene reducción de jornada y está dada de alta durante todo el mes el promedio de vacaciones
            'se toma el que tiene el mes anterior
            SumaProdP = ObtenerPorcentajeHorasContratoLibra(ObtenerPrimerDiaMes(FechaInicioVacaciones), CodProductor)

        End If

        ' Both branches end here: either the rounded, capped average or the reduction value
        ' becomes the result.
        obtenerPromedioVacaciones = SumaProdP

    End Function

    ''' <summary>
    ''' Returns the latest vacation end that is before today and also before FechaInicio minus 60
    ''' days; when none exists NVL yields the early fixed date and the function falls back to
    ''' ObtenerFechaDeAlta. Example: with FechaInicio on day 100 of a year, only vacations ending
    ''' before day 40 qualify.
    ''' </summary>
    Function ObtenerFechaUltimasVacaciones(ByVal CodProductor As String, ByVal Instalaciones As String, ByVal FechaInicio As Date) As Date
        '16/01/2020. Antes los 60 días eran retroactivos desde
        'el día final de las vacaciones de este año. Ahora es desde el día anterior al inicio de 
        'las vacaciones
        Dim Sql As String
        Dim dt As DataTable
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient
        ' Instalaciones restricts the TRABAJADOR_ID subquery, so vacations recorded under the
        ' worker's record at another centre are not considered.
        Sql = "Select NVL(MAX(TRUNC(FECHA_FIN)),TO_DATE('01/01/1900','DD/MM/YYYY')) FECHA 
                    FROM HORARIOS.TRABAJADOR_VACACION 
                    WHERE FECHA_FIN < TRUNC(SYSDATE) AND TRABAJADOR_ID IN 
                    (SELECT TRABAJADOR_ID FROM HORARIOS.TRABAJADOR WHERE CENTRO_ID " & Instalaciones & " AND CODIGO_PRODUCTOR_A3='" & CodProductor & "')
                     AND FECHA_FIN <" & ObtenerFechaOracle(DateAdd(DateInterval.Day, -60, FechaInicio))
        dt = ws.ObtenerTabla(Sql, My.Settings.Password)
        ' The early fixed date produced by NVL is detected by comparing row 0 with the same text
        ' and leads to ObtenerFechaDeAlta, as an empty result does.
        If dt.Rows(0)("FECHA") = "01/01/1900" Then
            Return ObtenerFechaDeAlta(CodProductor)
        Else
            If dt.Rows.Count > 0 Then
                Return dt.Rows(0)("FECHA")
            Else
                Return ObtenerFechaDeAlta(CodProductor)
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns the latest labour-record start date with ALTA_BAJA_VARIACION_ID 1 or 2 for the
    ''' worker code; a Nothing table, no row or a null MAX all give the early fixed date.
    ''' </summary>
    Function ObtenerFechaDeAlta(ByVal CodProductor As String) As Date
        Dim Sql As String
        Dim dt As DataTable
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient
        Sql = "SELECT MAX(TRUNC(TL.FECHA_INICIO)) FECHA_ALTA FROM HORARIOS.TRABAJADOR_LABORAL TL
                    INNER Join HORARIOS.TRABAJADOR T ON (T.TRABAJADOR_ID=TL.TRABAJADOR_ID)
                    WHERE
                        CODIGO_PRODUCTOR_A3 LIKE '" & CodProductor & "' AND ALTA_BAJA_VARIACION_ID in (1,2)"
        '16/01/2020
        'Esta query no recibe paraámetro CodInstalacion porque hay trabajadores que 
        'están dados de baja en una instalación y vuelven a ser contratados en otra instalación
        'Lo correcto sería poner un ORDER BY con ID DESC para coger el último.

        dt = ws.ObtenerTabla(Sql, My.Settings.Password)
        If IsNothing(dt) Then
            Return "01/01/1900"
        Else
            ' AndAlso stops before reading FECHA_ALTA when there are no rows; a MAX without
            ' matches still gives one row holding DBNull, which the second test catches.
            If dt.Rows.Count > 0 AndAlso Not IsDBNull(dt.Rows(0)("FECHA_ALTA")) Then
                Return dt.Rows(0)("FECHA_ALTA")
            Else
                Return "01/01/1900"
            End If
        End If
    End Function

    ''' <summary>
    ''' Picks the starting point for the vacation average: the later of the two dates below, with
    ''' the contract date winning a tie.
    ''' </summary>
    Function ObtenerFechaInicioCalculoVacaciones(ByVal CodProductor As String, ByVal CodInstalacion As String, ByVal FechaInicio As Date) As Date
        '16/01/2020 Siempre que la fecha de vacaciones sea nueva
        '(No existan vacaciones en la fecha de inicio de contrato) la fecha de partida será la del contrato 
        'y se remontarán hacia atrás hasta 60 días a no ser que hayan vacaciones desde una fecha más remota
        'que la de alta en la empresa
        Dim FechaInicioContrato As Date,
            FechaUltimasVacaciones As Date

        FechaInicioContrato = ObtenerFechaInicioContrato(CodProductor)
        FechaUltimasVacaciones = ObtenerFechaUltimasVacaciones(CodProductor, CodInstalacion, FechaInicio)
        If FechaInicioContrato >= FechaUltimasVacaciones Then
            Return FechaInicioContrato
        Else
            Return FechaUltimasVacaciones
        End If
    End Function
    ''' <summary>
    ''' Deletes the worker's daily PROMEDIO_VACACIONES rows between the two dates inclusive, limited
    ''' to worker records in the given centres, before vacations are recalculated.
    ''' </summary>
    Sub EliminarVacaciones(ByVal Instalaciones As String, ByVal FechaInicioVacaciones As Date, FechaFinVacaciones As Date, CodProductor As String)
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient
        Dim Sql As String

        Sql = "DELETE FROM HORARIOS.PROMEDIO_VACACIONES WHERE  CODIGO_PRODUCTOR IN ('" & CodProductor & "') AND FECHA >= " & ObtenerFechaOracle(FechaInicioVacaciones) & " AND FECHA <= " & ObtenerFechaOracle(FechaFinVacaciones) & " AND TRABAJADOR_ID IN (SELECT TRABAJADOR_ID FROM HORARIOS.TRABAJADOR WHERE CENTRO_ID  " & Instalaciones & ")"
        ws.InsercionUpdate(Sql, My.Settings.Password)
    End Sub
    ''' <summary>
    ''' Month-wide version for all workers of the centres, matched by TO_CHAR(FECHA,'MMYYYY')
    ''' against the MMYYYY filter.
    ''' </summary>
    Sub EliminarVacacionesMes(Instalaciones As String, FiltroFecha As String)
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient
        Dim Sql As String
        Sql = "DELETE FROM HORARIOS.PROMEDIO_VACACIONES WHERE  
                  TO_CHAR(FECHA,'MMYYYY') = '" & FiltroFecha & "'
                  AND TRABAJADOR_ID IN (SELECT TRABAJADOR_ID FROM HORARIOS.TRABAJADOR WHERE CENTRO_ID  " & Instalaciones & ")"
        ws.InsercionUpdate(Sql, My.Settings.Password)
    End Sub

    ''' <summary>
    ''' Returns the id of the centre's room named exactly VACACIONES, as LIKE has no wildcard here;
    ''' the text answer is converted to Long on return.
    ''' </summary>
    Function ObtenerSalaIdVacaciones(ByVal CodInstalacion As String) As Long
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient
        Dim Sql As String
        Sql = "SELECT SALA_ID FROM HORARIOS.SALA WHERE NOMBRE LIKE 'VACACIONES' AND CENTRO_ID =" & CodInstalacion
        Return ws.DevolverString(Sql, My.Settings.Password)
    End Function

    ''' <summary>
    ''' Looks up the centre's activity carrying internal key 100 and converts the text answer to
    ''' Long.
    ''' </summary>
    Function ObtenerActividadIdVacaciones(ByVal CodInstalacion As String) As Long
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient
        Dim Sql As String
        '27/01/2020
        'Los id de vacaciones no los puedo traer de Oviedo porque no son los mismos que para los centros.
        Sql = "SELECT ACTIVIDAD_ID FROM HORARIOS.ACTIVIDAD WHERE CLAVE_INTERNA=100 AND CENTRO_ID =" & CodInstalacion
        Return ws.DevolverString(Sql, My.Settings.Password)
    End Function

    ''' <summary>
    ''' Writes one PROMEDIO_VACACIONES row per day from FechaInicio to Fecha_Fin inclusive, with
    ''' DURACION = Promedio / 7 rounded to two places; for example Promedio 2100 gives 300 per day.
    ''' It stops before writing when the worker has no record in the centres or when any row already
    ''' exists in the range.
    ''' </summary>
    Sub InsercionVacaciones(ByVal Instalaciones As String, CodProductor As String, FechaInicio As Date, Fecha_Fin As Date, Promedio As Double)
        Dim Sql, SqlInsert, SqlWhere, TrabajadorId As String
        Dim HorasContrato As Double
        Dim FechaAux As Date
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient
        ' "-1" from ObtenerIdTrabajador signals a service exception, and nothing is written.
        TrabajadorId = ObtenerIdTrabajador(CodProductor, Instalaciones)
        If TrabajadorId = "-1" Then Exit Sub
        ' The ByRef second argument receives the full-time hours (MINUTOS_JORNADA_COMPLETA / 60),
        ' so HorasContrato here holds that figure; the returned contract hours are not kept.
        ObtenerHorasContrato(CodProductor, HorasContrato, Fecha_Fin)
        ' When those hours equal Promedio / 60 rounded, as 2340 / 60 = 39 against 39, the range is
        ' widened with ObtenerPrimerDiaSemana and ObtenerUltimoDiaSemana before anything is
        ' written.
        If HorasContrato = Math.Round((Promedio / 60)) Then
            FechaInicio = ObtenerPrimerDiaSemana(FechaInicio)
            Fecha_Fin = ObtenerUltimoDiaSemana(Fecha_Fin)
        End If
        ' The existence check filters by CODIGO_PRODUCTOR only, across all centres, while
        ' EliminarVacaciones also filters by centre.
        Sql = "SELECT CODIGO_PRODUCTOR FROM HORARIOS.PROMEDIO_VACACIONES 
                    WHERE 
                      CODIGO_PRODUCTOR = '" & CodProductor & "' AND FECHA >= TO_DATE('" & FechaInicio.ToString("dd/MM/yyyy") & "','DD/MM/YYYY') AND FECHA <= TO_DATE('" & Fecha_Fin.ToString("dd/MM/yyyy") & "','DD/MM/YYYY')"
        Sql = ws.DevolverString(Sql, My.Settings.Password)
        ' Any answer other than "0" counts as an existing row in the range, and the whole
        ' insertion is skipped rather than filling only the missing days.
        If Sql <> "0" Then
            Exit Sub
        End If

        ' The rounded value is converted to text in the current culture and a comma replaced by a
        ' dot so SQL reads a decimal; the statement is left open for the date appended on each
        ' pass.
        SqlInsert = "INSERT INTO HORARIOS.PROMEDIO_VACACIONES (CODIGO_PRODUCTOR,TRABAJADOR_ID,DURACION,FECHA) VALUES ('" & CodProductor & "'," & TrabajadorId & "," & Replace(Math.Round((Promedio / 7), 2), ",", ".") & ","
        FechaAux = FechaInicio
        ' FechaAux advances one day per pass, so a Fecha_Fin earlier than FechaInicio writes
        ' nothing.
        Do While Fecha_Fin >= FechaAux
            ' Each pass closes the VALUES list with that day's date expression and the closing
            ' parenthesis.
            SqlWhere = " " & ObtenerFechaOracle(FechaAux) & ")"
            ws.InsercionUpdate(SqlInsert & SqlWhere, My.Settings.Password)
            FechaAux = DateAdd(DateInterval.Day, 1, FechaAux)
        Loop
        '11/12/2019
        'Renovaciones trabajador
        'Cuando hay una renovación sin fecha de baja la fecha de inicio del contrato siempre se actualiza
        'a la fecha de alta pero si tiene vacaciones el día anterior a esa fecha de contrato da error por clave duplicada
        'porque se intenta grabar las vacaciones del día anterior otra vez  en la tabla de promedio de vacaciones

    End Sub
    ''' <summary>
    ''' Stamps a worker's monthly row with the proposal number, the proposed hours, the termination
    ''' date and SYSDATE as the send time. The row is located by FECHA equal to FechaPropuesta,
    ''' which is first raised to FechaInicio when earlier, so a proposal dated before the contract
    ''' start updates the contract-start row.
    ''' </summary>
    Sub ActualizaDatosPropuestaEnvioUnico(ByVal CodProductor As String, ByVal Propuesta As Long, FiltroFecha As String, Horas As Double,
                                          FechaBaja As Date, FechaPropuesta As Date, FechaInicio As Date)
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient
        Dim Sql As String
        If FechaPropuesta < FechaInicio Then
            FechaPropuesta = FechaInicio
        End If
        ' Horas is converted with the current culture and any comma replaced by a dot, so 37,5 is
        ' written as 37.5.
        Sql = "UPDATE TRABAJADORES_ENVIO_UNICO SET FECHAENVIO=SYSDATE,NUMPROPUESTA=" & Propuesta & ",HORAS_PROPUESTA= " & Replace(Horas, ",", ".") & " ,FECHA_BAJA= " & ObtenerFechaOracle(FechaBaja) & " WHERE CODIGO_TRABAJADOR='" & CodProductor & "' AND FECHA=" & ObtenerFechaOracle(FechaPropuesta)
        ws.InsercionUpdate(Sql, My.Settings.Password)

    End Sub

    Sub EliminarDatosTablaEnvioUnico(FiltroFecha As String, Instalaciones As String)
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient
        Dim Sql As String
        'Elimina todos los datos excepto los que vinieron vía API Voatom y ya han sido enviados
        Sql = "DELETE TRABAJADORES_ENVIO_UNICO WHERE CODINSTALACION " & Instalaciones & " AND TO_CHAR(FECHA,'MMYYYY')='" & FiltroFecha & "' AND (NUMPROPUESTA=0 OR NUMPROPUESTA IS NULL) "
        ws.InsercionUpdate(Sql, My.Settings.Password)
    End Sub

    ''' <summary>
    ''' For the month's new hires, sets DIAS of the weekly row containing the hire date to the days
    ''' from FECHA_ALTA to that row's FECHA_FIN inclusive. Example: a hire on a Thursday in a week
    ''' whose FECHA_FIN is the Sunday gives DateDiff 3, plus one, so 4 days.
    ''' </summary>
    Sub ObtenerInicioContrato(FiltroFecha As String, FiltroCentro As String)
        'Pone los nuevos productores dados de alta. Los que no tienen contrato en Horarios
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient
        Dim dt As DataTable
        Dim Sql As String
        Dim DiasSemana As Byte

        ' Weekly rows are joined to the payroll contract by producer code, and only those whose
        ' range contains the hire date qualify.
        Sql = "SELECT CODIGO_PRODUCTOR,FECHA_INICIO,FECHA_FIN,FECHA_ALTA,FECHA_BAJA,DIAS FROM HORARIOS.TRABAJADOR_HORAS_SEMANALES TH
                    INNER JOIN HORARIOS.TRABAJADOR_CONTRATO_LIBRA T ON (TH.CODIGO_PRODUCTOR=T.CODIGO_TRABAJADOR)
                    WHERE
                        CENTRO_ID=" & FiltroCentro & " AND TO_CHAR(FECHA_ALTA,'MMYYYY')='" & FiltroFecha & "'   
                        AND T.FECHA_ALTA >= TH.FECHA_INICIO AND T.FECHA_ALTA<= TH.FECHA_FIN"
        dt = ws.ObtenerTabla(Sql, My.Settings.Password)
        For C = 0 To dt.Rows.Count - 1
            ' The join keeps FECHA_FIN on or after FECHA_ALTA, so the Byte value stays between 1
            ' and the week length once one is added.
            DiasSemana = DateDiff(DateInterval.Day, CDate(dt.Rows(C)("FECHA_ALTA")), CDate(dt.Rows(C)("FECHA_FIN")))  'Aquí tengo los días trabajados para semanas parciales

            DiasSemana = DiasSemana + 1

            ' HorasContrato 0 selects the branch of ActualizarDiasSemanaFiniquito that changes
            ' DIAS only.
            ActualizarDiasSemanaFiniquito(dt.Rows(C)("CODIGO_PRODUCTOR").ToString, dt.Rows(C)("FECHA_INICIO"), DiasSemana, 0)

        Next
    End Sub

    ''' <summary>
    ''' For each weekly row of the centre that starts or ends in the month, has positive total hours
    ''' and belongs to a worker with a termination in that month, checks whether the worker's latest
    ''' termination falls inside the week. If it does, the week's hours are recomputed with
    ''' Funciones.ObtenerHorasFiniquito and written back.
    ''' </summary>
    Sub ObtenerFiniquitos(FiltroFecha As String, FiltroCentro As String)
        Dim Sql As String
        Dim Dt As DataTable
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient
        Dim FechaFinContrato, FechaInicioContrato As Date
        Dim CodProductor As String
        Dim HorasContrato As Double
        Dim DiasSemana As Byte
        ' Producer code '0' and null are excluded, the sum of the four hour columns must be
        ' positive, and the IN subquery keeps only workers with at least one 'B' record in the
        ' month.
        Sql = "SELECT CODIGO_PRODUCTOR,FECHA_INICIO,FECHA_FIN,DIAS, NVL(HORAS_CONTRATO,0) + NVL(HORAS_INT1,0) + NVL(HORAS_INT2,0) + NVL(HORAS_INT3,0) HORAS_CONTRATO FROM HORARIOS.TRABAJADOR_HORAS_SEMANALES H WHERE CENTRO_ID=" & FiltroCentro & " AND (TO_CHAR(FECHA_INICIO,'MMYYYY') = '" & FiltroFecha & "' OR TO_CHAR(FECHA_FIN,'MMYYYY') = '" & FiltroFecha & "') AND CODIGO_PRODUCTOR <> '0'  AND NOT CODIGO_PRODUCTOR IS NULL AND NVL(HORAS_CONTRATO,0) + NVL(HORAS_INT1,0) + NVL(HORAS_INT2,0) + NVL(HORAS_INT3,0)>0 AND CODIGO_PRODUCTOR IN (SELECT CODIGO_TRABAJADOR FROM LIBRA.RH_TRABAJADOR_ALTA_BAJA WHERE TIPO_FECHA='B' AND TO_CHAR(FECHA_VALIDEZ,'MMYYYY')='" & FiltroFecha & "' GROUP BY CODIGO_TRABAJADOR)"
        Dt = ws.ObtenerTabla(Sql, My.Settings.Password)

        For C = 0 To Dt.Rows.Count - 1
            CodProductor = Dt.Rows(C)("CODIGO_PRODUCTOR").ToString
            ' The far-future default date asks ObtenerFechaFinContrato for the latest termination
            ' ever recorded.
            FechaFinContrato = ObtenerFechaFinContrato(CodProductor, "01/01/2100")
            FechaInicioContrato = ObtenerFechaInicioContrato(CodProductor, FechaFinContrato)
            ' Weeks that do not contain that termination date are left unchanged.
            If FechaFinContrato >= CDate(Dt.Rows(C)("FECHA_INICIO")) And FechaFinContrato <= CDate(Dt.Rows(C)("FECHA_FIN")) Then
                HorasContrato = HorasSemanaParcial(Dt.Rows(C)("CODIGO_PRODUCTOR").ToString, Dt.Rows(C)("FECHA_INICIO"), FechaFinContrato)
                ' ObtenerHorasFiniquito receives the week's combined HORAS_CONTRATO, the contract
                ' start and end, and DiasSemana.
                HorasContrato = Funciones.ObtenerHorasFiniquito(Dt.Rows(C)("HORAS_CONTRATO"), FechaInicioContrato, FechaFinContrato, DiasSemana)
                ' A non-zero result moves all hours into HORAS_CONTRATO and zeroes the interim
                ' columns; a zero result updates DIAS only.
                ActualizarDiasSemanaFiniquito(Dt.Rows(C)("CODIGO_PRODUCTOR").ToString, Dt.Rows(C)("FECHA_INICIO"), DiasSemana, HorasContrato)
            End If

        Next
    End Sub

    '21/04/2020
    'Es posible que ya no se utilice
    'Soló se utiliza para calcular las semanas parciales de las bajas. Las nuevas altas ya no 
    Private Function HorasSemanaParcial(ByVal CodProductor As String, ByVal FechaInicio As Date, ByVal FechaFin As Date) As Double
        ' Returns, as text converted to Double, a worker's planned hours between FechaInicio at
        ' 00:00:00 and FechaFin at 23:59:59. Each LEFT JOIN sums planificacion_sala minutes / 60
        ' for one of the six worker slots, skipping days already present in PROMEDIO_VACACIONES,
        ' and the PROMEDIO join adds vacation minutes / 60 capped at 39. Workers named 'Sin
        ' Trabajador', code '0', or without a positive total are excluded.
        Dim Sql As String
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient
        Sql = "SELECT SUM(nvl(HORAS_CONTRATO.horas_contrato,0) + NVL(PROMEDIO.PROMEDIO,0) + NVL(HORAS_INTERINIDAD1.horas_contrato,0) 
                    + NVL(HORAS_SIN_COSTE.horas_contrato,0) + NVL(HORAS_INTERINIDAD2.horas_contrato,0) + NVL(HORAS_INTERINIDAD3.horas_contrato,0) )
                FROM trabajador T
                LEFT JOIN (
                    SELECT SUM(duracion) / 60 HORAS_CONTRATO
                        ,P.trabajador1_id
                    FROM horarios.planificacion_sala P
                    INNER JOIN HORARIOS.TRABAJADOR TT ON (P.TRABAJADOR1_ID=TT.TRABAJADOR_ID)
                    WHERE P.FECHA BETWEEN TO_DATE('" & FechaInicio.ToString("dd/MM/yyyy") & "' || ' 00:00:00', 'DD/MM/YYYY HH24:MI:SS')
                            AND TO_DATE('" & FechaFin.ToString("dd/MM/yyyy") & "' || ' 23:59:59', 'DD/MM/YYYY HH24:MI:SS')
                            AND (TT.CODIGO_PRODUCTOR,TRUNC(P.FECHA))  NOT IN (SELECT CODIGO_PRODUCTOR,fecha FROM horarios.PROMEDIO_VACACIONES where FECHA BETWEEN TO_DATE('" & FechaInicio.ToString("dd/MM/yyyy") & "' || ' 00:00:00', 'DD/MM/YYYY HH24:MI:SS')
                            AND TO_DATE('" & FechaFin.ToString("dd/MM/yyyy") & "' || ' 23:59:59', 'DD/MM/YYYY HH24:MI:SS') )
                    GROUP BY P.trabajador1_id
                    ) HORAS_CONTRATO ON (T.trabajador_id = HORAS_CONTRATO.trabajador1_id)
                LEFT JOIN (
                    SELECT SUM(duracion) / 60 HORAS_CONTRATO
                        ,P.trabajador2_id
                    FROM horarios.planificacion_sala P
                    INNER JOIN HORARIOS.TRABAJADOR TT ON (P.TRABAJADOR2_ID=TT.TRABAJADOR_ID)
                    WHERE P.FECHA BETWEEN TO_DATE('" & FechaInicio.ToString("dd/MM/yyyy") & "' || '00:00:00', 'DD/MM/YYYY HH24:MI:SS')
                            AND TO_DATE('" & FechaFin.ToString("dd/MM/yyyy") & "' || '23:59:59', 'DD/MM/YYYY HH24:MI:SS')
                        AND (TT.CODIGO_PRODUCTOR,TRUNC(P.FECHA))  NOT IN (SELECT CODIGO_PRODUCTOR,fecha FROM horarios.PROMEDIO_VACACIONES where FECHA BETWEEN TO_DATE('" & FechaInicio.ToString("dd/MM/yyyy") & "' || ' 00:00:00', 'DD/MM/YYYY HH24:MI:SS')
                            AND TO_DATE('" & FechaFin.ToString("dd/MM/yyyy") & "' || ' 23:59:59', 'DD/MM/YYYY HH24:MI:SS') )
                    GROUP BY P.trabajador2_id
                    ) HORAS_INTERINIDAD1 ON (T.trabajador_id = HORAS_INTERINIDAD1.trabajador2_id)
                  LEFT JOIN (
                    SELECT SUM(duracion) / 60 HORAS_CONTRATO
                        ,P.trabajador3_id
                    FROM horarios.planificacion_sala P
                    INNER JOIN HORARIOS.TRABAJADOR TT ON (P.TRABAJADOR3_ID=TT.TRABAJADOR_ID)
                    WHERE P.FECHA BETWEEN TO_DATE('" & FechaInicio.ToString("dd/MM/yyyy") & "' || '00:00:00', 'DD/MM/YYYY HH24:MI:SS')
                            AND TO_DATE('" & FechaFin.ToString("dd/MM/yyyy") & "' || '23:59:59', 'DD/MM/YYYY HH24:MI:SS')
                        AND (TT.CODIGO_PRODUCTOR,TRUNC(P.FECHA))  NOT IN (SELECT CODIGO_PRODUCTOR,fecha FROM horarios.PROMEDIO_VACACIONES where FECHA BETWEEN TO_DATE('" & FechaInicio.ToString("dd/MM/yyyy") & "' || ' 00:00:00', 'DD/MM/YYYY HH24:MI:SS')
                            AND TO_DATE('" & FechaFin.ToString("dd/MM/yyyy") & "' || ' 23:59:59', 'DD/MM/YYYY HH24:MI:SS') )
                    GROUP BY P.trabajador3_id
                    ) HORAS_EXTRA ON (T.trabajador_id = HORAS_EXTRA.trabajador3_id)
                LEFT JOIN (
                    SELECT SUM(duracion) / 60 HORAS_CONTRATO
                        ,P.trabajador4_id
                    FROM horarios.planificacion_sala P
                    INNER JOIN HORARIOS.TRABAJADOR TT ON (P.TRABAJADOR4_ID=TT.TRABAJADOR_ID)
                    WHERE P.FECHA BETWEEN TO_DATE('" & FechaInicio.ToString("dd/MM/yyyy") & "' || '00:00:00', 'DD/MM/YYYY HH24:MI:SS')
                            AND TO_DATE('" & FechaFin.ToString("dd/MM/yyyy") & "' || '23:59:59', 'DD/MM/YYYY HH24:MI:SS')
                        AND (TT.CODIGO_PRODUCTOR,TRUNC(P.FECHA))  NOT IN (SELECT CODIGO_PRODUCTOR,fecha FROM horarios.PROMEDIO_VACACIONES where FECHA BETWEEN TO_DATE('" & FechaInicio.ToString("dd/MM/yyyy") & "' || ' 00:00:00', 'DD/MM/YYYY HH24:MI:SS')
                            AND TO_DATE('" & FechaFin.ToString("dd/MM/yyyy") & "' || ' 23:59:59', 'DD/MM/YYYY HH24:MI:SS') )
                    GROUP BY P.trabajador4_id
                    ) HORAS_SIN_COSTE ON (T.trabajador_id = HORAS_SIN_COSTE.trabajador4_id)
                LEFT JOIN (
                    SELECT SUM(duracion) / 60 HORAS_CONTRATO
                        ,P.trabajador5_id
                    FROM horarios.planificacion_sala P
                    INNER JOIN HORARIOS.TRABAJADOR TT ON (P.TRABAJADOR5_ID=TT.TRABAJADOR_ID)
                    WHERE P.FECHA BETWEEN TO_DATE('" & FechaInicio.ToString("dd/MM/yyyy") & "' || ' 00:00:00', 'DD/MM/YYYY HH24:MI:SS')
                            AND TO_DATE('" & FechaFin.ToString("dd/MM/yyyy") & "' || ' 23:59:59', ' DD/MM/YYYY HH24:MI:SS')
                        AND (TT.CODIGO_PRODUCTOR,TRUNC(P.FECHA))  NOT IN (SELECT CODIGO_PRODUCTOR,fecha FROM horarios.PROMEDIO_VACACIONES where FECHA BETWEEN TO_DATE('" & FechaInicio.ToString("dd/MM/yyyy") & "' || ' 00:00:00', 'DD/MM/YYYY HH24:MI:SS')
                            AND TO_DATE('" & FechaFin.ToString("dd/MM/yyyy") & "' || ' 23:59:59', 'DD/MM/YYYY HH24:MI:SS') )          
                    GROUP BY P.trabajador5_id
                    ) HORAS_INTERINIDAD2 ON (T.trabajador_id = HORAS_INTERINIDAD2.trabajador5_id)
                LEFT JOIN (
                    SELECT SUM(duracion) / 60 HORAS_CONTRATO
                        ,P.trabajador6_id
                    FROM horarios.planificacion_sala P
                    INNER JOIN HORARIOS.TRABAJADOR TT ON (P.TRABAJADOR6_ID=TT.TRABAJADOR_ID)
                    WHERE P.FECHA BETWEEN TO_DATE('" & FechaInicio.ToString("dd/MM/yyyy") & "' || ' 00:00:00', 'DD/MM/YYYY HH24:MI:SS')
                            AND TO_DATE('" & FechaFin.ToString("dd/MM/yyyy") & "' || ' 23:59:59', 'DD/MM/YYYY HH24:MI:SS')
                        AND (TT.CODIGO_PRODUCTOR,TRUNC(P.FECHA))  NOT IN (SELECT CODIGO_PRODUCTOR,fecha FROM horarios.PROMEDIO_VACACIONES where FECHA BETWEEN TO_DATE('" & FechaInicio.ToString("dd/MM/yyyy") & "' || ' 00:00:00', 'DD/MM/YYYY HH24:MI:SS')
                            AND TO_DATE('" & FechaFin.ToString("dd/MM/yyyy") & "' || ' 23:59:59', 'DD/MM/YYYY HH24:MI:SS') )
                    GROUP BY P.trabajador6_id
                    ) HORAS_INTERINIDAD3 ON (T.trabajador_id = HORAS_INTERINIDAD3.trabajador6_id)
                LEFT JOIN (
                    SELECT 
                     CASE
                          WHEN  SUM(DURACION)/60 >39
                          THEN 39
                          ELSE SUM(DURACION)/60
                     END AS PROMEDIO
                    ,TRABAJADOR_ID
                    FROM PROMEDIO_VACACIONES P
                    WHERE
                         P.FECHA BETWEEN TO_DATE('" & FechaInicio.ToString("dd/MM/yyyy") & "' || ' 00:00:00', 'DD/MM/YYYY HH24:MI:SS')
                            AND TO_DATE('" & FechaFin.ToString("dd/MM/yyyy") & "' || ' 23:59:59', 'DD/MM/YYYY HH24:MI:SS')
                         --AND trabajador_id IN (SELECT trabajador_id FROM horarios.trabajador WHERE centro_id=CODINSTALACION)   
                   GROUP BY TRABAJADOR_ID                  
                ) PROMEDIO  ON (T.TRABAJADOR_ID=PROMEDIO.TRABAJADOR_ID)
                WHERE 
                     T.nombre NOT LIKE 'Sin Trabajador' AND trim(T.codigo_productor)= '" & CodProductor & "' AND T.codigo_productor <> '0'
                     AND (nvl(HORAS_CONTRATO.horas_contrato,0)  + NVL(PROMEDIO.PROMEDIO,0) + NVL(HORAS_INTERINIDAD1.horas_contrato,0)  + NVL(HORAS_EXTRA.horas_contrato,0)
                    + NVL(HORAS_SIN_COSTE.horas_contrato,0) + NVL(HORAS_INTERINIDAD2.horas_contrato,0) + NVL(HORAS_INTERINIDAD3.horas_contrato,0) ) > 0"

        Return ws.DevolverString(Sql, My.Settings.Password)

    End Function

    ''' <summary>
    ''' Updates the weekly row keyed by producer code and FECHA_INICIO. HorasContrato 0 changes DIAS
    ''' only; any other value also sets HORAS_CONTRATO, with the comma turned into a dot, and zeroes
    ''' HORAS_INT1 to HORAS_INT3 so the week's total equals the given hours.
    ''' </summary>
    Sub ActualizarDiasSemanaFiniquito(ByVal CodProductor As String, ByVal FechaInicio As Date, Dias As Byte, HorasContrato As Double)
        Dim Sql As String
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient
        If HorasContrato = 0 Then
            Sql = "UPDATE HORARIOS.TRABAJADOR_HORAS_SEMANALES SET DIAS =" & Dias & " WHERE CODIGO_PRODUCTOR='" & CodProductor & "' AND FECHA_INICIO = " & ObtenerFechaOracle(FechaInicio)
        Else
            Sql = "UPDATE HORARIOS.TRABAJADOR_HORAS_SEMANALES SET DIAS =" & Dias & ", HORAS_INT1 = 0, HORAS_INT2 = 0, HORAS_INT3 = 0 ,HORAS_CONTRATO = " & HorasContrato.ToString.Replace(",", ".") & " WHERE CODIGO_PRODUCTOR='" & CodProductor & "' AND FECHA_INICIO = " & ObtenerFechaOracle(FechaInicio)

        End If

        ws.InsercionUpdate(Sql, My.Settings.Password)
    End Sub
    ''' <summary>
    ''' MAX(NOMBRE) collapses several NIFs matching the substring pattern into one name. An empty
    ''' DNI returns the error text before the service is called, and the query built above is then
    ''' not sent.
    ''' </summary>
    Public Function ObtenerNombreTrabajadorBD(DNI As String) As String
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient
        Dim sql As String

        sql = "SELECT MAX(NOMBRE) FROM HORARIOS.TRABAJADOR WHERE NIF LIKE '%" & DNI & "%'"
        If String.IsNullOrEmpty(DNI) Then
            Return "Error obteniendo nombre"
        End If

        Return ws.DevolverString(sql, My.Settings.Password)
    End Function
    ''' <summary>
    ''' Returns the NIF for an A3 producer code; an empty code returns the same error text used by
    ''' ObtenerNombreTrabajadorBD.
    ''' </summary>
    Public Function ObtenerDNITrabajadorBD(CodProductor As String) As String
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient
        Dim sql As String

        sql = "SELECT NIF FROM HORARIOS.TRABAJADOR WHERE CODIGO_PRODUCTOR_A3 = '" & CodProductor & "'"
        If String.IsNullOrEmpty(CodProductor) Then
            Return "Error obteniendo nombre"
        End If

        Return ws.DevolverString(sql, My.Settings.Password)
    End Function
#Region "Vacaciones"
    ''' <summary>
    ''' Rebuilds the month's day-by-day vacation detail for the centres. It deletes the month's
    ''' TRABAJADOR_VACACION_DETALLE rows, then clips every vacation that starts or ends in the month
    ''' to that month and inserts one row per day.
    ''' </summary>
    Public Sub DesGloseVacaciones(Instalaciones As String, FiltroFecha As String)
        Dim Sql, SqlDelete, Sql3, MesSig, AnoSig As String
        Dim Dt As DataTable
        Dim FechaInicio, FechaFin, FechaAux, FechaFinMes As Date
        Dim C As Long

        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient

        ' A vacation is read only when it starts or ends in the month, so one spanning the whole
        ' month without starting or ending in it is not read.
        Sql = "SELECT TRABAJADOR_ID,FECHA_INICIO,FECHA_FIN FROM HORARIOS.TRABAJADOR_VACACION WHERE CENTRO_ID " & Instalaciones & " AND (TO_CHAR(FECHA_INICIO,'MMYYYY') = '" & FiltroFecha & "' OR TO_CHAR(FECHA_FIN,'MMYYYY') = '" & FiltroFecha & "')"
        '05/12/2019
        'Si no elimino antes de insertar varios días solapados el primero sobrescribe a los siguientes
        'Ahora, para que se cojan todos los días, tengo que borrar y volver a 
        'insertar todas las vacaciones. Igual hay que hacerlo con incapacidades y maternidades

        SqlDelete = "DELETE HORARIOS.TRABAJADOR_VACACION_DETALLE WHERE TO_CHAR(FECHA,'MMYYYY')='" & FiltroFecha & "' AND
                  TRABAJADOR_ID IN (SELECT TRABAJADOR_ID FROM HORARIOS.TRABAJADOR WHERE CENTRO_ID " & Instalaciones & ")"
        ' The delete runs before the re-insertion, so detail rows of vacations removed at source
        ' also disappear for this month.
        ws.InsercionUpdate(SqlDelete, My.Settings.Password)
        Dt = ws.ObtenerTabla(Sql, My.Settings.Password)

        For C = 0 To Dt.Rows.Count - 1

            FechaInicio = Dt.Rows(C)("FECHA_INICIO")
            FechaFin = Dt.Rows(C)("FECHA_FIN")
            ' The clip compares with text built as "01/MM/YYYY" and converted with the current
            ' culture, so a day-first date format is assumed; a vacation starting in an earlier
            ' month begins here on day 1.
            If FechaInicio < "01/" & Mid(FiltroFecha, 1, 2) & "/" & Mid(FiltroFecha, 3, 4) Then
                FechaInicio = "01/" & Mid(FiltroFecha, 1, 2) & "/" & Mid(FiltroFecha, 3, 4)

            End If
            ' Next month and year for the month-end bound: month 12 of year Y gives "13",
            ' rewritten as "01" of Y + 1, and the day before that first day is the last day of
            ' month 12.
            MesSig = Format(CDbl(Mid(FiltroFecha, 1, 2)) + 1, "00")
            AnoSig = Mid(FiltroFecha, 3, 4)
            If CDbl(MesSig) = 13 Then
                MesSig = Format(CDbl(Mid(FiltroFecha, 1, 2)) - 11, "00")
                AnoSig = CStr(CInt(AnoSig) + 1)
            End If
            FechaFinMes = DateAdd(DateInterval.Day, -1, CDate("01/" & MesSig & "/" & AnoSig))
            ' Vacations ending after the month are cut at its last day.
            If FechaFin > FechaFinMes Then
                FechaFin = FechaFinMes
            End If

            ' FechaAux starts one day early and advances at the top of each pass, so the DateDiff
            ' + 1 passes cover FechaInicio through FechaFin; a clip leaving FechaFin before
            ' FechaInicio runs no pass.
            FechaAux = DateAdd(DateInterval.Day, -1, FechaInicio)
            For I = 0 To DateDiff(DateInterval.Day, FechaInicio, FechaFin)
                FechaAux = DateAdd(DateInterval.Day, 1, FechaAux)

                ' MERGE inserts only when no row exists for that worker and day, so overlapping
                ' vacation periods yield one row per day rather than a duplicate.
                Sql3 = "MERGE INTO HORARIOS.TRABAJADOR_VACACION_DETALLE  H1
                          USING (SELECT " & Dt.Rows(C)("TRABAJADOR_ID") & " TRABAJADOR_ID, " & ObtenerFechaOracle(FechaAux) & " FECHA FROM DUAL) H2
                          ON (H1.TRABAJADOR_ID = H2.TRABAJADOR_ID AND H1.FECHA=H2.FECHA)
                          WHEN NOT MATCHED THEN
                             INSERT (TRABAJADOR_ID,FECHA) VALUES (" & Dt.Rows(C)("TRABAJADOR_ID") & "," & ObtenerFechaOracle(FechaAux) & ") "
                ws.InsercionUpdate(Sql3, My.Settings.Password)
            Next


        Next
    End Sub

    ''' <summary>
    ''' True when another worker record sharing this record's CODIGO_PRODUCTOR already has a detail
    ''' row on FechaInicio; the search stops at the first such record, and a DevolverString answer
    ''' of "0" counts as no row.
    ''' </summary>
    Private Function ExistenVacacionesBD(Trabajador_id As String, FechaInicio As Date, FechaFin As Date) As Boolean
        Dim Sql As String
        Dim Dt As DataTable
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient
        ' Collects the other TRABAJADOR_ID values that carry the same CODIGO_PRODUCTOR as the
        ' given record.
        Sql = "SELECT TRABAJADOR_ID FROM HORARIOS.TRABAJADOR WHERE TRABAJADOR_ID <>" & Trabajador_id & " AND CODIGO_PRODUCTOR IN (SELECT CODIGO_PRODUCTOR FROM HORARIOS.TRABAJADOR WHERE TRABAJADOR_ID=" & Trabajador_id & ")"
        Dt = ws.ObtenerTabla(Sql, My.Settings.Password)
        ExistenVacacionesBD = False
        For I = 0 To Dt.Rows.Count - 1
            Sql = "SELECT TRABAJADOR_ID FROM HORARIOS.TRABAJADOR_VACACION_DETALLE WHERE TRABAJADOR_ID =" & Dt.Rows(I)("TRABAJADOR_ID") & " AND FECHA =" & ObtenerFechaOracle(FechaInicio)
            Sql = ws.DevolverString(Sql, My.Settings.Password)
            If Sql <> "0" Then
                ExistenVacacionesBD = True
                Exit For
            End If
        Next
    End Function

    Function ObtenerCodigoProductorBD(Trabajador_id) As String
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient
        Return ws.DevolverString("SELECT CODIGO_PRODUCTOR FROM HORARIOS.TRABAJADOR WHERE TRABAJADOR_ID=" & Trabajador_id, My.Settings.Password)
    End Function
#End Region

    Public Sub ObtenerDepartamentosBD(ByRef Departamentos As String())
        Dim Sql As String
        Dim dt As DataTable
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient
        Sql = "SELECT NOMBRE FROM HORARIOS.DEPARTAMENTO WHERE DEPARTAMENTO_ID <> 0"
        ' ReDim without Preserve discards whatever the caller's array held.
        ReDim Departamentos(0)
        Departamentos(0) = "Todos"
        dt = ws.ObtenerTabla(Sql, My.Settings.Password)
        For C As Integer = 0 To dt.Rows.Count - 1
            ' ReDim Preserve grows the array by one element per row, copying its contents each
            ' time.
            ReDim Preserve Departamentos(C + 1)
            Departamentos(C + 1) = dt.Rows(C)(0)
        Next

    End Sub

#Region "Validado propuesta"

    ''' <summary>
    ''' Validating inserts a new HORARIOS_VALIDADOS row with the hours, comma turned into a dot, and
    ''' the user. Un-validating deletes nothing: it stamps ANULACION_VALIDACION = SYSDATE on every
    ''' still-open row for the same centre, worker and exact start and end dates, and a later
    ''' re-validation adds another row, so the table keeps the history.
    ''' </summary>
    Public Sub ActualizarValidadoPropuestaBD(CodProductor As String, CodInstalacion As String, FechaInicio As Date, FechaFin As Date, CodUsuario As String, Horas As Double, Validado As Boolean)
        Dim Sql As String
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient
        If Validado Then
            Sql = "INSERT INTO HORARIOS.HORARIOS_VALIDADOS (CODINSTALACION,FECHA_INICIO,FECHA_FIN,CODIGO_PRODUCTOR,CODUSUARIO,HORAS) VALUES 
                  (" & CodInstalacion & "," & ObtenerFechaOracle(FechaInicio) & "," & ObtenerFechaOracle(FechaFin) & ",'" & CodProductor & "'," & CodUsuario & "," & Replace(Horas, ",", ".") & ")"
        Else
            ' Dates must match exactly, so a validation recorded for a different period stays
            ' open.
            Sql = "UPDATE HORARIOS.HORARIOS_VALIDADOS SET ANULACION_VALIDACION=SYSDATE WHERE CODINSTALACION = " & CodInstalacion & " AND CODIGO_PRODUCTOR='" & CodProductor & "' AND
                      ANULACION_VALIDACION IS NULL AND FECHA_INICIO = " & ObtenerFechaOracle(FechaInicio) & " AND FECHA_FIN= " & ObtenerFechaOracle(FechaFin)
        End If

        ws.InsercionUpdate(Sql, My.Settings.Password)
    End Sub

    ''' <summary>
    ''' Averages the weekly totals (contract plus the three interim columns) of weeks overlapping
    ''' FechaInicio to FechaBaja, leaving out weeks whose total is 0, rounded to two places; NVL
    ''' gives 0 when no week qualifies. Example: weeks of 30, 20 and 0 hours average to 25.
    ''' </summary>
    Public Function ObtenerHorasPropuestaBD(CodProductor As String, FechaInicio As Date, FechaBaja As Date) As Double
        Dim Sql As String
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient
        ' An unset Date defaults to year 1, which is earlier than the comparison value, so it is
        ' replaced by the fixed date below before the range is built.
        If IsNothing(FechaBaja) Or CDate(FechaBaja) < "01/01/1900" Then
            FechaBaja = "31/07/2018"
        End If
        '07/08/2018
        'Control de fechas en libra aveces está dada de baja en Horarios (Se genera propuesta a 31/12/99), pero se dan altas y bajas en 
        'meses diferentes para cada contrato y la propuesta recoge el promedio del periodo pero para buscar los días trabajados en Libra 
        'Cojo las dos fechas, la de inicio y la de fin que las dos estén dadas de alta, y de esas días cojo los días en los que el contrato 
        'está dado de alta, y sólo esos días para sacar el promedio de días trabajados

        Sql = "SELECT NVL(ROUND(AVG(NVL(HORAS_CONTRATO,0)+NVL(HORAS_INT1,0)+NVL(HORAS_INT2,0)+NVL(HORAS_INT3,0)),2),0) HORAS FROM HORARIOS.TRABAJADOR_HORAS_SEMANALES WHERE CODIGO_PRODUCTOR='" & CodProductor & "' AND FECHA_INICIO <=" & ObtenerFechaOracle(FechaBaja) & " AND FECHA_FIN >= " & ObtenerFechaOracle(FechaInicio) & " AND (NVL(HORAS_CONTRATO,0)+NVL(HORAS_INT1,0)+NVL(HORAS_INT2,0)+NVL(HORAS_INT3,0)) > 0"

        ' CDbl parses the service's text with the current culture's decimal separator.
        ObtenerHorasPropuestaBD = CDbl(ws.DevolverString(Sql, My.Settings.Password))
    End Function
#End Region

    ''' <summary>
    ''' Empty text and "0" both mean no user and return an empty string without a query.
    ''' </summary>
    Public Function ObtenerNombreUsuarioBD(ByVal CodUsuario As String) As String
        Dim Sql As String
        Dim Ws As New WebServiceEnvioUnico.WebService1SoapClient

        If Not String.IsNullOrEmpty(CodUsuario) And CodUsuario <> "0" Then
            Sql = "SELECT USUARIO FROM USUARIOS WHERE CODUSUARIO=" & CodUsuario
            ObtenerNombreUsuarioBD = Ws.DevolverString(Sql, My.Settings.Password)
        Else
            ObtenerNombreUsuarioBD = ""
        End If

    End Function


#Region "Plus festivo"
    ''' <summary>
    ''' Returns the CH02 concept value recorded for the worker before the first day of Ano + 1,
    ''' newest first. A zero answer falls back to the CH02 value of the worker's latest category
    ''' within the latest agreement, taken from RH_CONV_CATEGO_CONCEPTO rows before the same bound.
    ''' Both text answers are converted to Double on assignment.
    ''' </summary>
    Public Function ObtenerImporteCH02BD(ByVal Ano As Integer, ByVal CodigoProductor As String) As Double
        Dim Sql As String
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient
        Dim importe As Double

        Sql = "SELECT VALOR FROM LIBRA.RH_TRABAJADOR_CONCEPTOS
                    WHERE
                        FECHA_VALIDEZ < TO_DATE('01/01/" & Ano + 1 & "','DD/MM/YYYY') AND 
                        CONCEPTO LIKE 'CH02' AND CODIGO_TRABAJADOR='" & CodigoProductor & "'                        
                    ORDER BY FECHA_VALIDEZ DESC"
        importe = ws.DevolverString(Sql, My.Settings.Password)
        ' Only a non-zero worker-specific value short-circuits; a stored value of exactly 0 is
        ' handled like no value.
        If importe <> 0 Then
            Return importe
        End If
        Sql = "SELECT RC.VALOR FROM 
                        (
                            SELECT * FROM LIBRA.RH_TRABAJADOR_CATEGORIAS RT
                            WHERE
                                 RT.FECHA_VALIDEZ IN (SELECT MAX(FECHA_VALIDEZ) FROM LIBRA.RH_TRABAJADOR_CATEGORIAS WHERE CODIGO_TRABAJADOR='" & CodigoProductor & "') AND
                                CODIGO_TRABAJADOR='" & CodigoProductor & "' AND CONVENIO IN 
                                (SELECT CONVENIO FROM LIBRA.RH_TRABAJADOR_CONVENIOS 
                                 WHERE CODIGO_TRABAJADOR='" & CodigoProductor & "' AND FECHA_VALIDEZ IN (SELECT MAX(FECHA_VALIDEZ) FROM LIBRA.RH_TRABAJADOR_CONVENIOS  WHERE CODIGO_TRABAJADOR='" & CodigoProductor & "')   
                                 GROUP BY CONVENIO)  
                        ) RT
                        INNER JOIN  
                            (
                             SELECT MAX(FECHA_VALIDEZ) FECHA_VALIDEZ,CATEGORIA, VALOR,CONVENIO,CONCEPTO
                             FROM LIBRA.RH_CONV_CATEGO_CONCEPTO
                             WHERE
                                  FECHA_VALIDEZ < TO_DATE('01/01/" & Ano + 1 & "','DD/MM/YYYY')
                             GROUP BY CATEGORIA,VALOR,CONVENIO,CONCEPTO
                             ) RC ON (RT.CONVENIO=RC.CONVENIO AND RT.CATEGORIA=RC.CATEGORIA )
                        WHERE
                           CONCEPTO LIKE 'CH02' 
                           AND RC.FECHA_VALIDEZ < TO_DATE('01/01/" & Ano + 1 & "','DD/MM/YYYY')
                        ORDER BY  RT.FECHA_VALIDEZ,RC.FECHA_VALIDEZ DESC"
        importe = ws.DevolverString(Sql, My.Settings.Password)
        Return importe
    End Function

#Region "Plus festivo"
    ''' <summary>
    ''' Returns the proposed hours stored for a worker in an MMYYYY month, converted from text to
    ''' Double on assignment.
    ''' </summary>
    Public Function ObtenerHorasEnvioUnicoBD(CodigoProductor As String, MesAno As String) As Double
        Dim Sql As String
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient
        Sql = "SELECT HORAS_PROPUESTA FROM TRABAJADORES_ENVIO_UNICO
                    WHERE
                        CODIGO_TRABAJADOR='" & CodigoProductor & "' AND TO_CHAR(FECHA,'MMYYYY')='" & MesAno & "'"

        ObtenerHorasEnvioUnicoBD = ws.DevolverString(Sql, My.Settings.Password)
    End Function

    ''' <summary>
    ''' Derives a holiday supplement: the current year's CH02 value × 2033.55 gives ImporteDia,
    ''' which / 1752 × 1.75 gives the hourly amount returned through ImporteHora, and the result is
    ''' that amount × Horas rounded to two places. Example: CH02 = 1 gives 2033.55 / 1752 ≈ 1.1607,
    ''' × 1.75 ≈ 2.0312 per hour, so 8 hours give 16.25.
    ''' </summary>
    Public Function ObtenerPlusFestivoBD(ByVal CodigoProductor As String, Horas As Double, Optional ByRef ImporteHora As Double = 0) As Double
        Dim ImporteDia As Double
        ' Now.Year ties the rate to the clock's year, not to the month being processed.
        ImporteHora = ObtenerImporteCH02BD(Now.Year, CodigoProductor)
        ImporteDia = ImporteHora * 2033.55
        ImporteHora = ImporteDia / 1752 * 1.75

        Return Math.Round(ImporteHora * Horas, 2)
    End Function

#End Region


    ''' <summary>
    ''' Replaces the 'FESTIVA' overtime row of a worker for one day by delete then insert, so
    ''' repeated calls leave one row. The delete matches CStr(Fecha) against
    ''' TO_CHAR(FECHA,'DD/MM/YYYY'), so the current culture must print dates as dd/MM/yyyy for it to
    ''' find the earlier row; it is not limited by TIPO_HORA.
    ''' </summary>
    Public Sub InsertarExtraFestivoBD(ByVal CodigoProductor As String, Fecha As Date, Horas As Double, Importe As Double)

        Dim SqlDelete, Sql As String

        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient

        SqlDelete = "DELETE SIDECU1.TRABAJADOR_HORAS_EXTRA WHERE CODIGO_TRABAJADOR = '" & CodigoProductor & "' AND TO_CHAR(FECHA,'DD/MM/YYYY')='" & CStr(Fecha) & "'"
        ws.InsercionUpdate(SqlDelete, My.Settings.Password)

        ' Hours and amount become dot-decimal text, while the date goes in as a quoted string left
        ' to the database's implicit conversion.
        Sql = "INSERT INTO SIDECU1.TRABAJADOR_HORAS_EXTRA (CODIGO_TRABAJADOR, FECHA, HORAS,IMPORTE,TIPO_HORA) 
                  VALUES ('" & CodigoProductor & "','" & CStr(Fecha) & "' ," & Replace(Horas, ",", ".") & " ," & Replace(Importe, ",", ".") & ",'FESTIVA' )"

        ws.InsercionUpdate(Sql, My.Settings.Password)

    End Sub

    ''' <summary>
    ''' Same delete-then-insert for TRABAJADORES_PRECIOS_PACTADOS, keeping one supplement row per
    ''' worker and day under the same dd/MM/yyyy culture requirement.
    ''' </summary>
    Public Sub InsertarPlusFestivoBD(CodigoProductor As String, Fecha As Date, Horas As Double, PlusFestivo As Double)
        Dim SqlDelete, Sql As String

        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient
        SqlDelete = "DELETE TRABAJADORES_PRECIOS_PACTADOS WHERE CODIGO_TRABAJADOR = '" & CodigoProductor & "' AND TO_CHAR(FECHA,'DD/MM/YYYY')='" & CStr(Fecha) & "'"
        ws.InsercionUpdate(SqlDelete, My.Settings.Password)

        Sql = "INSERT INTO TRABAJADORES_PRECIOS_PACTADOS (CODIGO_TRABAJADOR, FECHA, HORAS, IMPORTE) " _
                          & " VALUES ('" & CodigoProductor & "', " _
                          & " '" & CStr(Fecha) & "', " _
                          & Replace(Horas, ",", ".") & ", " _
                          & Replace(PlusFestivo, ",", ".") & ")"
        ws.InsercionUpdate(Sql, My.Settings.Password)
    End Sub
    ''' <summary>
    ''' Exports the month's pay variables for a set of installations as an 18-column semicolon CSV.
    ''' The API path receives "MMYYYY/empresa/instalaciones", the JSON is deserialised into
    ''' HorariosVariables_DTO, and one line is written per element in API order.
    ''' </summary>
    Public Sub GenerarCSV_Variables(FiltroFecha As String, Empresa As String, Instalaciones As String)
        Dim HorariosVariables As List(Of HorariosVariables_DTO)

        Dim str As New System.Text.StringBuilder()
        Dim file As System.IO.StreamWriter
        Dim pathFinal As String
        Dim strLinea As String
        Dim NombreInstalacion As String
        Dim nombreArchivo As String

        ' The three parameters are joined with slashes and appended to the path as they are, so an
        ' Instalaciones fragment travels inside the URL path.
        Dim parametros As String = FiltroFecha & "/" & Empresa & "/" & Instalaciones
        Dim response As String = enviarComandoGet("api/Horarios/GetVariablesInstalaciones/", parametros, "User-Agent")
        HorariosVariables = Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of HorariosVariables_DTO))(response)
        ' The API did not answer: enviarComandoGet has shown the error and no file is written.
        If HorariosVariables Is Nothing Then Exit Sub

        ' Header and data line must keep the same 18 columns in the same order.
        str.AppendLine("CENTRO;CODIGO_PRODUCTOR_A3;NOMBRE;FECHA;182 - PLUS TRANSPORTE (Unidades);16 - NOCTURNIDAD (Unidades);188 - HORAS EXTRAS NORMALES (Unidades);209 - HORAS EXTRA FESTIVA (Unidades);47 - PLUS AADD (Unidades);51 - PLUS AADD 10 (Unidades);48 - PLUS PADEL (Unidades);50 - PLUS PADEL 10 (Unidades);49 - PLUS PT (Unidades);46 - PLUS CURSOS (Unidades);208 - PLUS FESTIVOS (Unidades);187 - HORA EXTRA FORMACIÓN (Unidades);52 - FORMACION (Unidades);91 - INCENTIVOS (Importe)")
        For c = 0 To HorariosVariables.Count - 1
            ' ToString on a null CENTRO, CODIGO_PRODUCTOR_A3 or NOMBRE from the JSON throws a
            ' NullReferenceException and no file is written.
            Dim Centro = HorariosVariables(c).CENTRO.ToString()
            Dim CodigoProductor_A3 = HorariosVariables(c).CODIGO_PRODUCTOR_A3.ToString()
            Dim Nombre = HorariosVariables(c).NOMBRE.ToString()
            Dim Fecha = ""
            ' Zero values become empty cells; other values are converted to text in the current
            ' culture, so 1.5 may appear as "1,5". FECHA and INCENTIVOS are always empty in this
            ' export.
            Dim PlusTransporte As String = If(HorariosVariables(c).PLUS_TRANSPORTE.ToString() = "0", "", HorariosVariables(c).PLUS_TRANSPORTE)
            Dim Nocturnidad As String = If(HorariosVariables(c).NOCTURNIDAD.ToString() = "0", "", HorariosVariables(c).NOCTURNIDAD)
            Dim HorasExtraNormales As String = If(HorariosVariables(c).HORAS_EXTRA_NORMALES.ToString() = "0", "", HorariosVariables(c).HORAS_EXTRA_NORMALES)
            Dim HorasExtraFestivas As String = If(HorariosVariables(c).HORAS_EXTRA_FESTIVAS.ToString() = "0", "", HorariosVariables(c).HORAS_EXTRA_FESTIVAS)
            Dim AADD As String = If(HorariosVariables(c).AADD.ToString() = "0", "", HorariosVariables(c).AADD)
            Dim AADD_10 As String = If(HorariosVariables(c).AADD_10.ToString() = "0", "", HorariosVariables(c).AADD_10)
            Dim PADEL As String = If(HorariosVariables(c).PADEL.ToString() = "0", "", HorariosVariables(c).PADEL)
            Dim PADEL_10 As String = If(HorariosVariables(c).PADEL_10.ToString() = "0", "", HorariosVariables(c).PADEL_10)
            Dim PT As String = If(HorariosVariables(c).PT.ToString() = "0", "", HorariosVariables(c).PT)
            Dim CURSOS As String = If(HorariosVariables(c).CURSOS.ToString() = "0", "", HorariosVariables(c).CURSOS)
            Dim PLUS_FESTIVO As String = If(HorariosVariables(c).PLUS_FESTIVO.ToString() = "0", "", HorariosVariables(c).PLUS_FESTIVO)
            Dim HORAS_EXTRA_FORMADOR As String = If(HorariosVariables(c).HORAS_EXTRA_FORMADOR.ToString() = "0", "", HorariosVariables(c).HORAS_EXTRA_FORMADOR)
            Dim FORMADOR As String = If(HorariosVariables(c).FORMADOR.ToString() = "0", "", HorariosVariables(c).FORMADOR)
            Dim INCENTIVOS = ""

            strLinea = Centro & ";" & CodigoProductor_A3 & ";" & Nombre & ";" & Fecha & ";" & PlusTransporte & ";" & Nocturnidad & ";" & HorasExtraNormales & ";" & HorasExtraFestivas & ";" & AADD & ";" & AADD_10 & ";" & PADEL & ";" & PADEL_10 & ";" & PT & ";" & CURSOS & ";" & PLUS_FESTIVO & ";" & HORAS_EXTRA_FORMADOR & ";" & FORMADOR & ";" & INCENTIVOS
            str.AppendLine(strLinea)
        Next

        ' Instalaciones must be a fragment ObtenerNombreInstalaciones accepts, or the name lookup
        ' throws before the file is opened.
        NombreInstalacion = ObtenerNombreInstalaciones(Instalaciones)

        ' File name pattern: MMYYYY, " _ ", installation name, " _ VARIABLES.csv"; a later run for
        ' the same month and installations replaces the file.
        nombreArchivo = FiltroFecha & " _ " & NombreInstalacion & " _ " & "VARIABLES" & ".csv"

        ' c:\temp must already exist; the writer's False argument overwrites any file of the same
        ' name.
        pathFinal = "c:\temp\" & nombreArchivo

        file = New System.IO.StreamWriter(pathFinal, False, System.Text.Encoding.UTF8)
        ' WriteLine adds one more newline after the StringBuilder's last line, so the file ends
        ' with an empty line; Encoding.UTF8 makes the writer emit a byte-order mark.
        file.WriteLine(str.ToString())
        file.Flush()

        file.Dispose()


    End Sub

    ''' <summary>
    ''' Same export extended with seven travel-expense columns from CargarGastosDesplazamiento. Each
    ''' API row picks up the expenses of the first expense row whose CODIGOTRABAJADOR equals its A3
    ''' code, and a second pass appends lines for expense rows with no API match, leaving the 14
    ''' variable columns empty.
    ''' </summary>
    Public Sub GenerarCSV_VariablesDesplazamiento(FiltroFecha As String, Empresa As String, Instalaciones As String)
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient
        Dim HorariosVariables As List(Of HorariosVariables_DTO)

        Dim str As New System.Text.StringBuilder()
        Dim file As System.IO.StreamWriter
        Dim pathFinal As String
        Dim strLinea As String
        Dim NombreInstalacion As String
        Dim nombreArchivo As String

        Dim parametros As String = FiltroFecha & "/" & Empresa & "/" & Instalaciones
        Dim response As String = enviarComandoGet("api/Horarios/GetVariablesInstalaciones/", parametros, "User-Agent")
        HorariosVariables = Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of HorariosVariables_DTO))(response)
        ' The API did not answer: enviarComandoGet has shown the error and no file is written.
        If HorariosVariables Is Nothing Then Exit Sub

        ' Loaded once before the loop and reused for every API row and for the second pass.
        Dim dtGastosDesplazamiento As DataTable = ws.CargarGastosDesplazamiento(FiltroFecha, Instalaciones, My.Settings.Password)

        str.AppendLine("CENTRO;CODIGO_PRODUCTOR_A3;NOMBRE;FECHA;182 - PLUS TRANSPORTE (Unidades);16 - NOCTURNIDAD (Unidades);188 - HORAS EXTRAS NORMALES (Unidades);209 - HORAS EXTRA FESTIVA (Unidades);47 - PLUS AADD (Unidades);51 - PLUS AADD 10 (Unidades);48 - PLUS PADEL (Unidades);50 - PLUS PADEL 10 (Unidades);49 - PLUS PT (Unidades);46 - PLUS CURSOS (Unidades);208 - PLUS FESTIVOS (Unidades);187 - HORA EXTRA FORMACIÓN (Unidades);52 - FORMACION (Unidades);91 - INCENTIVOS (Importe);290 - DIETA COMPLETA (Importe);291 - MEDIA DIETA (Importe);292 - KILOMETRAJE (Unidades);293 - PARKING (Importe);294 - BUS/TAXI (Importe);295 - COMBUSTIBLE (Importe);296 - PEAJE (Importe)")
        For c = 0 To HorariosVariables.Count - 1
            Dim Centro = HorariosVariables(c).CENTRO.ToString()
            Dim CodigoProductor_A3 = HorariosVariables(c).CODIGO_PRODUCTOR_A3.ToString()
            Dim Nombre = HorariosVariables(c).NOMBRE.ToString()
            'En Horarios Variables el formato de la fecha es MMyyyy
            Dim Fecha = "01/" & Mid(FiltroFecha, 1, 2) & "/" & Mid(FiltroFecha, 3, 4)
            Dim PlusTransporte As String = If(HorariosVariables(c).PLUS_TRANSPORTE.ToString() = "0", "", HorariosVariables(c).PLUS_TRANSPORTE)
            Dim Nocturnidad As String = If(HorariosVariables(c).NOCTURNIDAD.ToString() = "0", "", HorariosVariables(c).NOCTURNIDAD)
            ' Nocturnity is recomputed rounded to two decimals, replacing the value set on the
            ' line above.
            Nocturnidad = If(HorariosVariables(c).NOCTURNIDAD.ToString() = "0", "", Math.Round(Convert.ToDecimal(HorariosVariables(c).NOCTURNIDAD), 2).ToString())
            Dim HorasExtraNormales As String = If(HorariosVariables(c).HORAS_EXTRA_NORMALES.ToString() = "0", "", HorariosVariables(c).HORAS_EXTRA_NORMALES)
            Dim HorasExtraFestivas As String = If(HorariosVariables(c).HORAS_EXTRA_FESTIVAS.ToString() = "0", "", HorariosVariables(c).HORAS_EXTRA_FESTIVAS)
            Dim AADD As String = If(HorariosVariables(c).AADD.ToString() = "0", "", HorariosVariables(c).AADD)
            Dim AADD_10 As String = If(HorariosVariables(c).AADD_10.ToString() = "0", "", HorariosVariables(c).AADD_10)
            Dim PADEL As String = If(HorariosVariables(c).PADEL.ToString() = "0", "", HorariosVariables(c).PADEL)
            Dim PADEL_10 As String = If(HorariosVariables(c).PADEL_10.ToString() = "0", "", HorariosVariables(c).PADEL_10)
            Dim PT As String = If(HorariosVariables(c).PT.ToString() = "0", "", HorariosVariables(c).PT)
            Dim CURSOS As String = If(HorariosVariables(c).CURSOS.ToString() = "0", "", HorariosVariables(c).CURSOS)
            Dim PLUS_FESTIVO As String = If(HorariosVariables(c).PLUS_FESTIVO.ToString() = "0", "", HorariosVariables(c).PLUS_FESTIVO)
            Dim HORAS_EXTRA_FORMADOR As String = If(HorariosVariables(c).HORAS_EXTRA_FORMADOR.ToString() = "0", "", HorariosVariables(c).HORAS_EXTRA_FORMADOR)
            Dim FORMADOR As String = If(HorariosVariables(c).FORMADOR.ToString() = "0", "", HorariosVariables(c).FORMADOR)
            Dim INCENTIVOS = ""
            Dim DIETA_COMPLETA As String = ""
            Dim MEDIA_DIETA As String = ""
            Dim KILOMETROS As String = ""
            Dim PARKING As String = ""
            Dim BUSTAXI As String = ""
            Dim COMBUSTIBLE As String = ""
            Dim PEAJE As String = ""
            ' Linear search per API row, so n API rows against m expense rows cost up to n × m
            ' comparisons.
            If dtGastosDesplazamiento.Rows.Count > 0 Then
                For l As Integer = 0 To dtGastosDesplazamiento.Rows.Count - 1
                    If dtGastosDesplazamiento.Rows.Item(l).Item("CODIGOTRABAJADOR").ToString = HorariosVariables(c).CODIGO_PRODUCTOR_A3.ToString Then
                        ' The expense values are converted from Object to String on assignment; a
                        ' DBNull value would throw here.
                        DIETA_COMPLETA = dtGastosDesplazamiento.Rows.Item(l).Item("DIETA_COMPLETA")
                        MEDIA_DIETA = dtGastosDesplazamiento.Rows.Item(l).Item("MEDIA_DIETA")
                        KILOMETROS = dtGastosDesplazamiento.Rows.Item(l).Item("KILOMETROS")
                        PARKING = dtGastosDesplazamiento.Rows.Item(l).Item("PARKING")
                        BUSTAXI = dtGastosDesplazamiento.Rows.Item(l).Item("BUSTAXI")
                        COMBUSTIBLE = dtGastosDesplazamiento.Rows.Item(l).Item("COMBUSTIBLE")
                        PEAJE = dtGastosDesplazamiento.Rows.Item(l).Item("PEAJE")
                        Exit For
                    Else
                        If l = dtGastosDesplazamiento.Rows.Count Then
                            Exit For
                        End If
                    End If
                Next
            End If

            ' Twenty-five fields in header order: the 18 of GenerarCSV_Variables followed by the
            ' seven expense columns.
            strLinea = Centro & ";" & CodigoProductor_A3 & ";" & Nombre & ";" & Fecha & ";" & PlusTransporte & ";" & Nocturnidad & ";" & HorasExtraNormales & ";" & HorasExtraFestivas & ";" & AADD & ";" & AADD_10 & ";" & PADEL & ";" & PADEL_10 & ";" & PT & ";" & CURSOS & ";" & PLUS_FESTIVO & ";" & HORAS_EXTRA_FORMADOR & ";" & FORMADOR & ";" & INCENTIVOS & ";" & DIETA_COMPLETA & ";" & MEDIA_DIETA & ";" & KILOMETROS & ";" & PARKING & ";" & BUSTAXI & ";" & COMBUSTIBLE & ";" & PEAJE
            str.AppendLine(strLinea)
        Next
        ' Second pass: an expense row is written only when no API row carries its code, so a
        ' worker with both kinds of data is not written again here.
        If dtGastosDesplazamiento.Rows.Count > 0 Then
            For l As Integer = 0 To dtGastosDesplazamiento.Rows.Count - 1
                Dim ExisteCodigo As Boolean = False
                For j As Integer = 0 To HorariosVariables.Count - 1
                    If HorariosVariables(j).CODIGO_PRODUCTOR_A3.ToString = dtGastosDesplazamiento.Rows.Item(l).Item("CODIGOTRABAJADOR").ToString Then
                        ExisteCodigo = True
                        Exit For
                    End If
                Next
                If Not ExisteCodigo Then
                    Dim Centro As String = dtGastosDesplazamiento.Rows.Item(l).Item("CENTRO")
                    Dim CodigoProductor_A3 As String = dtGastosDesplazamiento.Rows.Item(l).Item("CODIGOTRABAJADOR")
                    Dim Nombre As String = dtGastosDesplazamiento.Rows.Item(l).Item("NOMBRE")
                    'En Horarios Variables el formato de la fecha es MMyyyy
                    Dim Fecha = "01/" & Mid(FiltroFecha, 1, 2) & "/" & Mid(FiltroFecha, 3, 4)
                    Dim PlusTransporte = ""
                    Dim Nocturnidad = ""
                    Dim HorasExtraNormales = ""
                    Dim HorasExtraFestivas = ""
                    Dim AADD = ""
                    Dim AADD_10 = ""
                    Dim PADEL = ""
                    Dim PADEL_10 = ""
                    Dim PT = ""
                    Dim CURSOS = ""
                    Dim PLUS_FESTIVO = ""
                    Dim HORAS_EXTRA_FORMADOR = ""
                    Dim FORMADOR = ""
                    Dim INCENTIVOS = ""
                    Dim DIETA_COMPLETA As String = dtGastosDesplazamiento.Rows.Item(l).Item("DIETA_COMPLETA")
                    Dim MEDIA_DIETA As String = dtGastosDesplazamiento.Rows.Item(l).Item("MEDIA_DIETA")
                    Dim KILOMETROS As String = dtGastosDesplazamiento.Rows.Item(l).Item("KILOMETROS")
                    Dim PARKING As String = dtGastosDesplazamiento.Rows.Item(l).Item("PARKING")
                    Dim BUSTAXI As String = dtGastosDesplazamiento.Rows.Item(l).Item("BUSTAXI")
                    Dim COMBUSTIBLE As String = dtGastosDesplazamiento.Rows.Item(l).Item("COMBUSTIBLE")
                    Dim PEAJE As String = dtGastosDesplazamiento.Rows.Item(l).Item("PEAJE")

                    strLinea = Centro & ";" & CodigoProductor_A3 & ";" & Nombre & ";" & Fecha & ";" & PlusTransporte & ";" & Nocturnidad & ";" & HorasExtraNormales & ";" & HorasExtraFestivas & ";" & AADD & ";" & AADD_10 & ";" & PADEL & ";" & PADEL_10 & ";" & PT & ";" & CURSOS & ";" & PLUS_FESTIVO & ";" & HORAS_EXTRA_FORMADOR & ";" & FORMADOR & ";" & INCENTIVOS & ";" & DIETA_COMPLETA & ";" & MEDIA_DIETA & ";" & KILOMETROS & ";" & PARKING & ";" & BUSTAXI & ";" & COMBUSTIBLE & ";" & PEAJE
                    str.AppendLine(strLinea)
                End If
            Next
        End If
        NombreInstalacion = ObtenerNombreInstalaciones(Instalaciones)

        nombreArchivo = FiltroFecha & " _ " & NombreInstalacion & " _ " & "VARIABLESDESPLAZAMIENTO" & ".csv"

        pathFinal = "c:\temp\" & nombreArchivo

        file = New System.IO.StreamWriter(pathFinal, False, System.Text.Encoding.UTF8)
        file.WriteLine(str.ToString())
        file.Flush()

        file.Dispose()


    End Sub
    ''' <summary>
    ''' Writes a four-column CSV of the holiday supplement per worker from CargarPlusFestivo, in the
    ''' service's row order, using the same file naming and overwrite rules as the other exports.
    ''' </summary>
    Public Sub GenerarCSV_PlusFestivo(FiltroFecha As String, Instalaciones As String)
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient
        Dim dtPlusFestivo As DataTable

        Dim str As New System.Text.StringBuilder()
        Dim file As System.IO.StreamWriter
        Dim pathFinal As String
        Dim strLinea As String
        Dim NombreInstalacion As String
        Dim nombreArchivo As String

        dtPlusFestivo = ws.CargarPlusFestivo(FiltroFecha, Instalaciones, My.Settings.Password)
        str.AppendLine("CENTRO;CODIGO_PRODUCTOR_A3;NOMBRE;PLUS_FESTIVO")
        For i As Integer = 0 To dtPlusFestivo.Rows.Count - 1


            strLinea = dtPlusFestivo.Rows.Item(i).Item("CENTRO").ToString & ";" &
                dtPlusFestivo.Rows.Item(i).Item("CODIGO_PRODUCTOR_A3").ToString & ";" &
                dtPlusFestivo.Rows.Item(i).Item("NOMBRE").ToString & ";" & dtPlusFestivo.Rows.Item(i).Item("PLUS_FESTIVO")

            str.AppendLine(strLinea)
        Next
        NombreInstalacion = ObtenerNombreInstalaciones(Instalaciones)

        nombreArchivo = FiltroFecha & " _ " & NombreInstalacion & " _ " & "PLUS FESTIVO" & ".csv"

        pathFinal = "c:\temp\" & nombreArchivo

        file = New System.IO.StreamWriter(pathFinal, False, System.Text.Encoding.UTF8)
        file.WriteLine(str.ToString())
        file.Flush()

        file.Dispose()


    End Sub

    ''' <summary>
    ''' Writes the 11-column travel-expense CSV for the installations, one line per service row;
    ''' unlike GenerarCSV_VariablesDesplazamiento it includes EMPRESA and no pay variables.
    ''' </summary>
    Public Sub GenerarCSV_GastosDesplazamiento(FiltroFecha As String, Instalaciones As String)
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient
        Dim dtGastosDesplazamiento As DataTable

        Dim str As New System.Text.StringBuilder()
        Dim file As System.IO.StreamWriter
        Dim pathFinal As String
        Dim strLinea As String
        Dim NombreInstalacion As String
        Dim nombreArchivo As String

        dtGastosDesplazamiento = ws.CargarGastosDesplazamiento(FiltroFecha, Instalaciones, My.Settings.Password)
        str.AppendLine("CENTRO;EMPRESA;CODIGO_TRABAJADOR;NOMBRE;290 - DIETA COMPLETA (Importe);291 - MEDIA DIETA (Importe);292 - KILOMETRAJE (Unidades);293 - PARKING (Importe);294 - BUS/TAXI (Importe);295 - COMBUSTIBLE (Importe);296 - PEAJE (Importe)")
        For i As Integer = 0 To dtGastosDesplazamiento.Rows.Count - 1
            strLinea = dtGastosDesplazamiento.Rows.Item(i).Item("CENTRO").ToString & ";" &
                dtGastosDesplazamiento.Rows.Item(i).Item("EMPRESA").ToString & ";" &
                dtGastosDesplazamiento.Rows.Item(i).Item("CODIGOTRABAJADOR").ToString & ";" &
                dtGastosDesplazamiento.Rows.Item(i).Item("NOMBRE").ToString & ";" &
                dtGastosDesplazamiento.Rows.Item(i).Item("DIETA_COMPLETA") & ";" &
                dtGastosDesplazamiento.Rows.Item(i).Item("MEDIA_DIETA") & ";" &
                dtGastosDesplazamiento.Rows.Item(i).Item("KILOMETROS") & ";" &
                dtGastosDesplazamiento.Rows.Item(i).Item("PARKING") & ";" &
                dtGastosDesplazamiento.Rows.Item(i).Item("BUSTAXI") & ";" &
                dtGastosDesplazamiento.Rows.Item(i).Item("COMBUSTIBLE") & ";" &
                dtGastosDesplazamiento.Rows.Item(i).Item("PEAJE")

            str.AppendLine(strLinea)
        Next
        NombreInstalacion = ObtenerNombreInstalaciones(Instalaciones)

        nombreArchivo = FiltroFecha & " _ " & NombreInstalacion & "_ " & "GASTOS DESPLAZAMIENTO" & ".csv"

        pathFinal = "c:\temp\" & nombreArchivo

        file = New System.IO.StreamWriter(pathFinal, False, System.Text.Encoding.UTF8)
        file.WriteLine(str.ToString())
        file.Flush()

        file.Dispose()


    End Sub

    Public Sub GenerarCSV_GastosDesplazamientoTodos(FiltroFecha As String, Instalaciones As String)
        Dim ws As New WebServiceEnvioUnico.WebService1SoapClient
        Dim dtGastosDesplazamiento As DataTable

        Dim str As New System.Text.StringBuilder()
        Dim file As System.IO.StreamWriter
        Dim pathFinal As String
        Dim strLinea As String
        Dim nombreArchivo As String

        dtGastosDesplazamiento = ws.CargarGastosDesplazamientoTodos(FiltroFecha, My.Settings.Password)
        str.AppendLine("CENTRO;EMPRESA;CODIGO_TRABAJADOR;NOMBRE;290 - DIETA COMPLETA (Importe);291 - MEDIA DIETA (Importe);292 - KILOMETRAJE (Unidades);293 - PARKING (Importe);294 - BUS/TAXI (Importe);295 - COMBUSTIBLE (Importe);296 - PEAJE (Importe)")
        For i As Integer = 0 To dtGastosDesplazamiento.Rows.Count - 1
            strLinea = dtGastosDesplazamiento.Rows.Item(i).Item("CENTRO").ToString & ";" &
                dtGastosDesplazamiento.Rows.Item(i).Item("EMPRESA").ToString & ";" &
                dtGastosDesplazamiento.Rows.Item(i).Item("CODIGOTRABAJADOR").ToString & ";" &
                dtGastosDesplazamiento.Rows.Item(i).Item("NOMBRE").ToString & ";" &
                dtGastosDesplazamiento.Rows.Item(i).Item("DIETA_COMPLETA") & ";" &
                dtGastosDesplazamiento.Rows.Item(i).Item("MEDIA_DIETA") & ";" &
                dtGastosDesplazamiento.Rows.Item(i).Item("KILOMETROS") & ";" &
                dtGastosDesplazamiento.Rows.Item(i).Item("PARKING") & ";" &
                dtGastosDesplazamiento.Rows.Item(i).Item("BUSTAXI") & ";" &
                dtGastosDesplazamiento.Rows.Item(i).Item("COMBUSTIBLE") & ";" &
                dtGastosDesplazamiento.Rows.Item(i).Item("PEAJE")

            str.AppendLine(strLinea)
        Next


        ' No installation lookup happens here, so this export does not depend on
        ' ObtenerNombreInstalaciones.
        nombreArchivo = FiltroFecha & " _ TODOS_ " & "GASTOS DESPLAZAMIENTO" & ".csv"

        pathFinal = "c:\temp\" & nombreArchivo

        file = New System.IO.StreamWriter(pathFinal, False, System.Text.Encoding.UTF8)
        file.WriteLine(str.ToString())
        file.Flush()

        file.Dispose()


    End Sub

#End Region

    ' 2020/05/29 - Objeto para poder capturar la respuesta en json y parsearla luego
    Public Class HorariosVariables_DTO
        ''' <summary>
        ''' Property names must match the JSON keys of GetVariablesInstalaciones; Json.NET matches
        ''' them case-insensitively by default and leaves missing keys at their defaults, Nothing
        ''' for strings and 0 for numbers.
        ''' </summary>
        Public Property CENTRO As String
        Public Property CODIGO_PRODUCTOR_A3 As String
        Public Property NOMBRE As String
        Public Property PLUS_TRANSPORTE As Integer
        Public Property NOCTURNIDAD As Double
        Public Property HORAS_EXTRA_NORMALES As Double
        Public Property HORAS_EXTRA_FESTIVAS As Double
        Public Property AADD As Double
        Public Property AADD_10 As Double
        Public Property PADEL As Double
        Public Property PADEL_10 As Double
        Public Property PT As Double
        Public Property CURSOS As Double
        Public Property FORMADOR As Double
        Public Property PLUS_FESTIVO As Double
        Public Property HORAS_EXTRA_FORMADOR As Double
    End Class

End Module
