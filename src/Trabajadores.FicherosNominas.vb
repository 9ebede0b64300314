' Builds the monthly payroll export data for the installation chosen in cbo_Instalacion and the
' month and year chosen in the combos. Month and year are joined as a month key that the SQL
' compares against TO_CHAR(FECHA,'MMYYYY'). CargarGridFestivos fills gridFestivos from two summary
' queries, and the button handlers write semicolon-separated CSV files through AccesoBD or
' directly to c:\temp\ with a UTF-8 byte order mark. cmd_Nominas_Click runs the three generators
' in a fixed order. cmd_Pactados_CSV sets the class field FiltroFecha, and cmd_PorcJorn_CSV later
' reads it to name its two files, so that order matters.
Imports System.IO
Imports System.Text

Partial Public Class Trabajadores
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Value type grouping a worker's identity, birth date, social security number, training level,
    ''' nationality and address as strings, plus a numeric worker id.
    ''' </summary>
    Structure DatosTrabajador
        Dim Codigo_Trabajador As String
        Dim Nombre As String
        Dim NIF As String
        Dim FecNacim As String
        Dim Num_SS As String
        Dim Nivel_Formativo As String
        Dim Cod_Nivel As String
        Dim Nacionalidad As String
        Dim CodNacionalidad As String
        Dim Municipio As String
        Dim CodPostal As String
        Dim Pais As String
        Dim CodPais As String
        Dim idTrabajador As Long
    End Structure

    ''' <summary>
    ''' Value type grouping a company's tax id, representative, registered address, contribution
    ''' regime and economic activity fields, all held as strings.
    ''' </summary>
    Structure DatosEmpresa
        Dim Cif As String
        Dim Representate As String
        Dim Nif As String
        Dim EnConcepto As String
        Dim Razon_Social As String
        Dim Domicilio_social As String
        Dim Pais As String
        Dim Cod_Pais As String
        Dim Municipio As String
        Dim Provincia As String
        Dim CodPostal As String
        Dim Regimen_Cot As String
        Dim Codigo_Proveedor As String
        Dim Digito_Control As String
        Dim Numero_cotizacion As String
        Dim Actividad_Economica As String
        Dim CodActividadEconomica As String
    End Structure

    ''' <summary>
    ''' Value type grouping the address fields of a work centre as strings.
    ''' </summary>
    Structure DatosCentroTrabajo
        Dim Pais As String
        Dim CodPais As String
        Dim Municipio As String
        Dim CodPostal As String
        Dim Direccion As String
        Dim Provincia As String
    End Structure

    ''' <summary>
    ''' Instalaciones is pasted straight after "CENTRO_ID ", so it must carry its own operator, such
    ''' as an IN list. Fecha is the month key matched against TO_CHAR(FECHA,'MMYYYY'). The grid is
    ''' filled in two passes, overtime first and holiday bonus second, so a worker found by both
    ''' queries gets two rows.
    ''' </summary>
    Private Sub CargarGridFestivos(Instalaciones As String, Fecha As String)


        Dim mes As String = ObtenerMesCombo()
        Dim Anho As String = ObtenerAnhoCombo()
        ' If the combos give "03" and "2024", FechaJC is "032024" and PrimerDiaMes is "01032024".
        Dim FechaJC As String = mes & Anho
        Dim PrimerDiaMes As String = "01" & FechaJC

        Dim Sql As String
        ' Sums hours and amount per worker for concept 209 in the month. Worker code '0' and null
        ' codes are excluded. Only workers with a labour record at the given centres whose end
        ' date is on or after the first day of the month are kept.
        Sql = "SELECT CODIGO_TRABAJADOR, SUM(HORAS) HORAS, SUM(IMPORTE) HORAS_EXTRA FROM TRABAJADOR_HORAS_EXTRA
                    WHERE
                        TO_CHAR(FECHA,'MMYYYY')='" & Fecha & "' AND 
                        CONCEPTO_LIBRA IN ('209') AND CODIGO_TRABAJADOR <> '0' AND NOT CODIGO_TRABAJADOR IS NULL
                        AND CODIGO_TRABAJADOR IN (SELECT CODIGO_PRODUCTOR  FROM HORARIOS.TRABAJADOR_LABORAL WHERE CENTRO_ID  " & Instalaciones & " AND NOT CODIGO_PRODUCTOR IS NULL AND TRUNC(FECHA_FIN)>='" & PrimerDiaMes & "' )
                    GROUP BY CODIGO_TRABAJADOR
                    ORDER BY CODIGO_TRABAJADOR"

        ' The query runs through WebService with the password from the application settings, and
        ' the result comes back as a DataTable.
        Dim Tabla As DataTable = WebService.ObtenerTabla(Sql, My.Settings.Password)
        Dim DNI As String

        ' Clearing once before both passes makes each call replace the grid contents instead of
        ' appending to them.
        gridFestivos.Rows.Clear()

        Dim Porcentaje As Double
        Dim MontoTotal As Double
        Dim Horas As Double
        Dim Media As Double


        For i As Integer = 0 To Tabla.Rows.Count - 1 Step 1

            ' Each row makes further database calls: the DNI from the worker code, then the name
            ' from the DNI, and the percentage for the month key FechaJC.
            DNI = AccesoBD.ObtenerDNITrabajadorBD(Tabla.Rows(i).Item("CODIGO_TRABAJADOR").ToString)
            Porcentaje = AccesoBD.ObtenerPorcetajeJC(Tabla.Rows(i).Item("CODIGO_TRABAJADOR").ToString, FechaJC)

            ' The amount goes through ToString before CDbl, so the text is parsed with the current
            ' culture.
            MontoTotal = CDbl(Tabla.Rows(i).Item("HORAS_EXTRA").ToString())
            Horas = CDbl(Tabla.Rows(i).Item("HORAS"))
            ' Two decimals, as in the holiday-bonus loop below: 100 over 8 hours is 12.5.
            Media = CDbl(Math.Round(Tabla.Rows(i).Item("HORAS_EXTRA") / Tabla.Rows(i).Item("HORAS"), 2))

            ' Grid columns are code, name, hours, average, holiday amount, overtime amount and
            ' percentage. Overtime rows put 0 in the holiday column, and the numeric values are
            ' turned into strings to fit the String array.
            Dim fila() As String = {Tabla.Rows(i).Item("CODIGO_TRABAJADOR").ToString(), AccesoBD.ObtenerNombreTrabajadorBD(DNI), Horas.ToString, Media.ToString, 0, MontoTotal.ToString, Porcentaje}
            gridFestivos.Rows.Add(fila)

        Next

        ' Same worker filter as the first query, but the sum covers concept CH03 from the
        ' agreed-prices table and is named PLUS_FESTIVO.
        Sql = "SELECT CODIGO_TRABAJADOR, SUM(HORAS) HORAS,SUM(IMPORTE) PLUS_FESTIVO FROM TRABAJADORES_PRECIOS_PACTADOS
                    WHERE
                        TO_CHAR(FECHA,'MMYYYY')='" & Fecha & "' AND CODIGO_TRABAJADOR <> '0' AND NOT CODIGO_TRABAJADOR IS NULL AND 
                        CONCEPTO_LIBRA IN ('CH03')
                        AND CODIGO_TRABAJADOR IN (SELECT CODIGO_PRODUCTOR  FROM HORARIOS.TRABAJADOR_LABORAL WHERE CENTRO_ID  " & Instalaciones & " AND NOT CODIGO_PRODUCTOR IS NULL AND TRUNC(FECHA_FIN)>='" & PrimerDiaMes & "' )
                    GROUP BY CODIGO_TRABAJADOR
                    ORDER BY CODIGO_TRABAJADOR"

        ' Tabla is reused, and the overtime rows already in the grid stay because the grid is not
        ' cleared again.
        Tabla = WebService.ObtenerTabla(Sql, My.Settings.Password)

        For i As Integer = 0 To Tabla.Rows.Count - 1 Step 1

            DNI = AccesoBD.ObtenerDNITrabajadorBD(Tabla.Rows(i).Item("CODIGO_TRABAJADOR").ToString)
            Porcentaje = AccesoBD.ObtenerPorcetajeJC(Tabla.Rows(i).Item("CODIGO_TRABAJADOR").ToString, FechaJC)

            MontoTotal = CDbl(Tabla.Rows(i).Item("PLUS_FESTIVO").ToString())
            Horas = CDbl(Tabla.Rows(i).Item("HORAS"))
            Media = CDbl(Math.Round(Tabla.Rows(i).Item("PLUS_FESTIVO") / Tabla.Rows(i).Item("HORAS"), 2))

            ' Mirrors the first pass: the holiday amount goes in the fifth column and 0 goes in
            ' the overtime column.
            Dim fila() As String = {Tabla.Rows(i).Item("CODIGO_TRABAJADOR").ToString(), AccesoBD.ObtenerNombreTrabajadorBD(DNI), Horas.ToString, Media.ToString, MontoTotal.ToString, 0, Porcentaje}

            gridFestivos.Rows.Add(fila)

        Next


    End Sub

    ''' <summary>
    ''' Does nothing when Grid_Extra has no current row. Otherwise the worker code and month key are
    ''' passed to the detail form before ShowDialog, which blocks until the form closes and is then
    ''' disposed.
    ''' </summary>
    Private Sub Cmd_DetalleHorasExtra_Click(sender As Object, e As EventArgs) Handles cmd_DetalleHorasExtra.Click
        If Grid_Extra.CurrentRow Is Nothing Then Exit Sub
        Dim Detalle As DetalleHorasExtra = New DetalleHorasExtra
        Dim FechaJC As String = ObtenerMesCombo() & ObtenerAnhoCombo()

        ' Column 0 of the selected row in Grid_Extra holds the worker code.
        Detalle.EstablecerCodProductor(CStr(Grid_Extra.CurrentRow.Cells(0).Value))
        Detalle.EstablecerMes(FechaJC)
        Detalle.ShowDialog()
        Detalle.Dispose()
        Detalle = Nothing

    End Sub

    ''' <summary>
    ''' Only tab index 1 acts, recolouring the agreed-prices grid each time that tab is selected.
    ''' Tabs 0 and 2 do nothing.
    ''' </summary>
    Private Sub TabControl1_Selected(sender As Object, e As TabControlEventArgs) Handles TabControl1.Selected

        Select Case TabControl1.SelectedIndex

            Case 0

            Case 1
                ColoreaGridPactados()
            Case 2

        End Select

    End Sub

    ''' <summary>
    ''' Looks up the company flagged EU = 1 for the selected installation, expands the installation
    ''' code into its installation list, and passes month key, company code and list to AccesoBD to
    ''' write the variables file. The company query result must parse as an integer for CInt.
    ''' </summary>
    Private Sub cmd_Variables_CSV()
        Dim fechaJC As String

        fechaJC = ObtenerMesCombo() & ObtenerAnhoCombo()

        Dim Sql As String
        Sql = "SELECT CODEMPRESA FROM EMPRESAS WHERE EU = 1 AND CODINSTALACION = " & Funciones.ObtenerCodigoCentro(cbo_Instalacion.Text) & " "
        Dim EmpresaBD As Integer = CInt(WebService.DevolverString(Sql, My.Settings.Password))
        ' Assigns the class-level CodInstalacion field, unlike the click handlers below, which use
        ' a local variable.
        CodInstalacion = CInt(Funciones.ObtenerCodigoCentro(cbo_Instalacion.Text))
        Dim Instalaciones As String = ObtenerInstalaciones(CodInstalacion)
        AccesoBD.GenerarCSV_VariablesDesplazamiento(fechaJC, CStr(EmpresaBD), Instalaciones)

    End Sub

    ''' <summary>
    ''' Writes the travel-expenses CSV for the selected installations and month through AccesoBD.
    ''' The success message follows the call directly and does not inspect any result.
    ''' </summary>
    Private Sub GastosDesplazamiento_boton_Click(sender As Object, e As EventArgs) Handles cmd_GastosDesplazamiento.Click
        Dim fechaJC As String
        fechaJC = ObtenerMesCombo() & ObtenerAnhoCombo()
        Dim codInstalacion As Integer
        codInstalacion = CInt(Funciones.ObtenerCodigoCentro(cbo_Instalacion.Text))
        Dim Instalaciones As String = ObtenerInstalaciones(codInstalacion)

        AccesoBD.GenerarCSV_GastosDesplazamientoTodos(fechaJC, Instalaciones)
        MsgBox("El archivo GastosDesplazamiento.CSV ha sido generado con éxito.", MsgBoxStyle.OkOnly, "Proceso completo")
    End Sub

    ''' <summary>
    ''' Same flow as the travel-expenses handler, but writes the holiday-bonus CSV.
    ''' </summary>
    Private Sub cmd_PlusFestivo_Click(sender As Object, e As EventArgs) Handles cmd_PlusFestivo.Click
        Dim fechaJC As String
        fechaJC = ObtenerMesCombo() & ObtenerAnhoCombo()
        Dim codInstalacion As Integer
        codInstalacion = CInt(Funciones.ObtenerCodigoCentro(cbo_Instalacion.Text))
        Dim Instalaciones As String = ObtenerInstalaciones(codInstalacion)

        AccesoBD.GenerarCSV_PlusFestivo(fechaJC, Instalaciones)
        MsgBox("El archivo Plus_Festivo.CSV ha sido generado con éxito.", MsgBoxStyle.OkOnly, "Proceso completo")
    End Sub

    ''' <summary>
    ''' Exports only the Grid_Datos rows painted green. For each one it builds a line of the 304
    ''' file (working-day pattern with hours or percentage per weekday) and a line of the 204 file
    ''' (agreed hours). File names use FiltroFecha, which cmd_Pactados_CSV sets earlier in
    ''' cmd_Nominas_Click.
    ''' </summary>
    Private Sub cmd_PorcJorn_CSV()

        Dim fichero As StreamWriter
        Dim rutaEUPorcJorn As String
        Dim nombreEUPorcJorn As String
        Dim rutaEnvioUnico204 As String
        Dim nombreEnvioUnico204 As String
        Dim sLineaPlana As New StringBuilder
        Dim sLineaPlana_HorasPactadas As New StringBuilder


        ' The header has 22 fields, and the data line built for each row must keep the same order.
        sLineaPlana.AppendLine("Cód. Empresa;Cód. Trabajador;Nom. Trabajador;Respetar festivos;Fecha inicio;" _
            & "Fecha Fin;Tipo de Jornada;Lunes;Martes;Miércoles;Jueves;Viernes;Sábado;Domingo;" _
            & "Mes Anterior;Horas o porcentaje Lunes;Horas o porcentaje Martes;Horas o porcentaje Miercoles;" _
            & "Horas o porcentaje Jueves;Horas o porcentaje Viernes;Horas o porcentaje Sábado;" _
            & "Horas o porcentaje Domingo")
        sLineaPlana_HorasPactadas.AppendLine("Cód. Empresa;Cód. Trabajador;Nom. Trabajador;Fecha;" _
            & "Horas Pactadas Acción;Horas Jornada Acción;Reducción Jornada;" _
            & "Horas Pactadas Inicial con colectivo de reducción;Horas Jornada Inicial con colectivo de  reducción")
        Dim archivo As String = ""
        Dim archivo_HorasPactadas As String = ""

        Dim iCodEmpresa As Integer
        Dim iCodTrab As String
        Dim NomTrab As String
        Dim respFest As String
        Dim porcJorn As String
        Dim tipoJorn As String
        Dim FechaFITemp As Date
        Dim FechaUltimoDiaCuadro As Date
        Dim PrimerDiaTrabajado As String
        Dim AnhoBaja As Integer
        Dim FechaFin_Dt As Date
        Dim FechaFin As String
        Dim lunes As String
        Dim martes As String
        Dim miercoles As String
        Dim jueves As String
        Dim viernes As String
        Dim sabado As String
        Dim domingo As String
        Dim InicioMensualJornadaReducida As String
        Dim Comparativa As String
        Dim totalMensualHorasPorctAnterior As String

        Dim totalContratadoReduccion As Double

        Dim NombreInstalaciones As String

        Dim lunesEU As String
        Dim martesEU As String
        Dim miercolesEU As String
        Dim juevesEU As String
        Dim viernesEU As String
        Dim sabadoEU As String
        Dim domingoEU As String


        For Each fila As DataGridViewRow In Grid_Datos.Rows

            ' The green background is the selection marker. Rows in any other colour are skipped
            ' entirely.
            If fila.DefaultCellStyle.BackColor = Color.Green Then

                Dim sSql As String
                Dim sCodConvenio As String

                ' The query does not depend on the row, so every exported line gets the same
                ' company code, fetched again for each row.
                sSql = "SELECT CODEMPRESA FROM EMPRESAS WHERE EU = 1 AND CODINSTALACION = " & Funciones.ObtenerCodigoCentro(cbo_Instalacion.Text) & " "
                iCodEmpresa = CInt(WebService.DevolverString(sSql, My.Settings.Password))
                iCodTrab = CStr(fila.Cells("CODIGO_PRODUCTOR").Value)
                NomTrab = fila.Cells("TRABAJADOR").Value
                respFest = "Si"
                porcJorn = fila.Cells("PORCENTAJE").Value

                ' Exactly 100 after parsing marks a full day. Any other value, such as 50, marks a
                ' reduced day.
                If CDbl(porcJorn) = 100 Then tipoJorn = "Jornada completa" Else tipoJorn = "Jornada reducida"
                ' First day of the selected month, parsed from "01/MM/YYYY" text by CDate, which
                ' follows the current culture's date order.
                FechaFITemp = CDate("01/" & ObtenerMesCombo() & "/" & ObtenerAnhoCombo())
                FechaUltimoDiaCuadro = FuncionesAux.ObtenerUltimoDiaMes(FechaFITemp)
                PrimerDiaTrabajado = AccesoBD.ObtenerDiaSemana(CDate(fila.Cells("FECHA_INICIO").Value))
                ' A leaving date in year 1, the minimum DateTime value, counts as no leaving date.
                ' The file then gets an empty end date, and the hours lookup uses the last day of
                ' the month.
                AnhoBaja = Year(CDate(fila.Cells("FECHA_BAJA").Value))
                If AnhoBaja = 1 Then
                    FechaFin = ""
                    FechaFin_Dt = FechaUltimoDiaCuadro
                Else
                    FechaFin = fila.Cells("FECHA_BAJA").Value
                    FechaFin_Dt = CDate(fila.Cells("FECHA_BAJA").Value)
                End If
                ' Every day starts as a working day, and exactly two are then switched to weekly
                ' rest.
                lunes = "Laborable"
                martes = "Laborable"
                miercoles = "Laborable"
                jueves = "Laborable"
                viernes = "Laborable"
                sabado = "Laborable"
                domingo = "Laborable"

                ' When the worker started after the first of the month on a day other than Monday,
                ' the rest days are the two days before the start weekday. A Thursday start rests
                ' on Tuesday and Wednesday. In every other case, including any unmatched day text,
                ' Saturday and Sunday are rest days. And evaluates both sides.
                If fila.Cells("FECHA_INICIO").Value > FechaFITemp _
                    And PrimerDiaTrabajado <> "LUNES" Then

                    Select Case PrimerDiaTrabajado
                        Case "MARTES"
                            lunes = "Descanso Semanal"
                            domingo = "Descanso Semanal"
                        Case "MIÉRCOLES"
                            lunes = "Descanso Semanal"
                            martes = "Descanso Semanal"
                        Case "JUEVES"
                            martes = "Descanso Semanal"
                            miercoles = "Descanso Semanal"
                        Case "VIERNES"
                            miercoles = "Descanso Semanal"
                            jueves = "Descanso Semanal"
                        Case "SÁBADO"
                            jueves = "Descanso Semanal"
                            viernes = "Descanso Semanal"
                        Case "DOMINGO"
                            viernes = "Descanso Semanal"
                            sabado = "Descanso Semanal"
                        Case Else
                            sabado = "Descanso Semanal"
                            domingo = "Descanso Semanal"
                    End Select
                Else
                    sabado = "Descanso Semanal"
                    domingo = "Descanso Semanal"
                End If


                'OBTención Convenio
                Dim sSql_Convenio As String
                ' Takes the contract row with the latest start on or before FechaUltimoDiaCuadro
                ' for each worker, matched by the A3 code. Quotes in the code are doubled. LIKE
                ' treats any % or _ in the code as wildcards.
                sSql_Convenio = " SELECT CONVENIO_ID 
                                         FROM HORARIOS.TRABAJADOR_LABORAL TL INNER JOIN HORARIOS.TRABAJADOR T ON (T.TRABAJADOR_ID = TL.TRABAJADOR_ID)
                                         WHERE (T.TRABAJADOR_ID,FECHA_INICIO) IN (
                                            SELECT TRABAJADOR_ID,MAX(FECHA_INICIO) FROM HORARIOS.TRABAJADOR_LABORAL
                                            WHERE FECHA_INICIO  <= " & Funciones.ObtenerFechaOracle(FechaUltimoDiaCuadro) & "
                                            GROUP BY TRABAJADOR_ID ) 
                                         AND T.CODIGO_PRODUCTOR_A3 LIKE '" & Replace(iCodTrab, "'", "''") & "'"
                ' The agreement id comes back as text and is only compared against "132302" below.
                ' An empty result falls into the Case Else branches.
                sCodConvenio = WebService.DevolverString(sSql_Convenio, My.Settings.Password)
                'FIN OBTenciÓn Convenio

                If porcJorn = 100 Then

                    ' Full days get 7,50 hours per working day under agreement 132302 and 7,80
                    ' under any other, with 0 on rest days. The comma decimal is written into the
                    ' CSV as literal text.
                    Select Case sCodConvenio

                        Case "132302"
                            If lunes = "Laborable" Then
                                lunesEU = "7,50"
                            Else
                                lunesEU = "0"
                            End If
                            If martes = "Laborable" Then
                                martesEU = "7,50"
                            Else
                                martesEU = "0"
                            End If
                            If miercoles = "Laborable" Then
                                miercolesEU = "7,50"
                            Else
                                miercolesEU = "0"
                            End If
                            If jueves = "Laborable" Then
                                juevesEU = "7,50"
                            Else
                                juevesEU = "0"
                            End If
                            If viernes = "Laborable" Then
                                viernesEU = "7,50"
                            Else
                                viernesEU = "0"
                            End If
                            If sabado = "Laborable" Then
                                sabadoEU = "7,50"
                            Else
                                sabadoEU = "0"
                            End If
                            If domingo = "Laborable" Then
                                domingoEU = "7,50"
                            Else
                                domingoEU = "0"
                            End If

                        Case Else

                            If lunes = "Laborable" Then
                                lunesEU = "7,80"
                            Else
                                lunesEU = "0"
                            End If
                            If martes = "Laborable" Then
                                martesEU = "7,80"
                            Else
                                martesEU = "0"
                            End If
                            If miercoles = "Laborable" Then
                                miercolesEU = "7,80"
                            Else
                                miercolesEU = "0"
                            End If
                            If jueves = "Laborable" Then
                                juevesEU = "7,80"
                            Else
                                juevesEU = "0"
                            End If
                            If viernes = "Laborable" Then
                                viernesEU = "7,80"
                            Else
                                viernesEU = "0"
                            End If
                            If sabado = "Laborable" Then
                                sabadoEU = "7,80"
                            Else
                                sabadoEU = "0"
                            End If
                            If domingo = "Laborable" Then
                                domingoEU = "7,80"
                            Else
                                domingoEU = "0"
                            End If

                    End Select
                Else

                    ' Reduced days get the percentage text as it is on each working day and 0 on
                    ' rest days. This is why the header says "Horas o porcentaje".
                    If lunes = "Laborable" Then
                        lunesEU = porcJorn
                    Else
                        lunesEU = "0"
                    End If
                    If martes = "Laborable" Then
                        martesEU = porcJorn
                    Else
                        martesEU = "0"
                    End If
                    If miercoles = "Laborable" Then
                        miercolesEU = porcJorn
                    Else
                        miercolesEU = "0"
                    End If
                    If jueves = "Laborable" Then
                        juevesEU = porcJorn
                    Else
                        juevesEU = "0"
                    End If
                    If viernes = "Laborable" Then
                        viernesEU = porcJorn
                    Else
                        viernesEU = "0"
                    End If
                    If sabado = "Laborable" Then
                        sabadoEU = porcJorn
                    Else
                        sabadoEU = "0"
                    End If
                    If domingo = "Laborable" Then
                        domingoEU = porcJorn
                    Else
                        domingoEU = "0"
                    End If

                End If


                ' The start date written is the later of the worker's start and the first of the
                ' month. A start of 15 March in March gives 15 March, and a January start gives 1
                ' March. CStr formats the date with the current culture.
                If CDate(fila.Cells("FECHA_INICIO").Value) > FechaFITemp Then
                    InicioMensualJornadaReducida = CStr(fila.Cells("FECHA_INICIO").Value)
                Else
                    InicioMensualJornadaReducida = CStr(FechaFITemp)
                End If


                ' EU Trabajadores porcentaje de jornadas
                If Not IsNothing(iCodTrab) Then
                    ' The fields follow the 22-column header. The "Mes Anterior" column takes the
                    ' row's HORAS cell.
                    archivo = iCodEmpresa & ";" & iCodTrab & ";" & NomTrab _
                    & ";" & respFest & ";" & InicioMensualJornadaReducida & ";" & FechaFin _
                    & ";" & tipoJorn _
                    & ";" & lunes & ";" & martes & ";" & miercoles _
                    & ";" & jueves & ";" & viernes & ";" & sabado & ";" & domingo _
                    & ";" & fila.Cells("HORAS").Value _
                    & ";" & lunesEU & ";" & martesEU _
                    & ";" & miercolesEU & ";" & juevesEU & ";" & viernesEU _
                    & ";" & sabadoEU & ";" & domingoEU
                    sLineaPlana.AppendLine(archivo)
                End If

                'Horas pactadas y horas de jornada
                Comparativa = CStr(fila.Cells("COMPARATIVA").Value)
                ' The last three fields of the 204 file are always written empty.
                totalMensualHorasPorctAnterior = ""
                ' When the leaving date equals the start date, contract hours are fixed at 7,5 or
                ' 7,8 depending on the agreement. CDbl parses the comma text with the current
                ' culture, so it gives 7.5 only where the comma is the decimal separator.
                If CDate(fila.Cells("FECHA_BAJA").Value) = CDate(fila.Cells("FECHA_INICIO").Value) Then

                    Select Case sCodConvenio

                        Case "132302"
                            totalContratadoReduccion = CDbl("7,5")
                        Case Else
                            totalContratadoReduccion = CDbl("7,8")

                    End Select

                Else
                    ' The variable is passed to AccesoBD.ObtenerHorasContrato with the worker code
                    ' and end date. The 204 line then writes whatever totalContratadoReduccion
                    ' holds after the call.
                    AccesoBD.ObtenerHorasContrato(iCodTrab, totalContratadoReduccion, FechaFin_Dt)
                End If

                If Not IsNothing(iCodTrab) Then
                    ' Nine fields, matching the header of the 204 file.
                    archivo_HorasPactadas = iCodEmpresa & ";" & iCodTrab & ";" & NomTrab _
                    & ";" & InicioMensualJornadaReducida & ";" & Comparativa _
                    & ";" & totalContratadoReduccion & ";" & totalMensualHorasPorctAnterior _
                    & ";" & totalMensualHorasPorctAnterior & ";" & totalMensualHorasPorctAnterior
                    sLineaPlana_HorasPactadas.AppendLine(archivo_HorasPactadas)
                End If

            End If

        Next


        ' The installation names feed both file names, so the files for different installations do
        ' not share a name.
        NombreInstalaciones = AccesoBD.ObtenerNombreInstalaciones(ObtenerInstalaciones(CInt(Funciones.ObtenerCodigoCentro(cbo_Instalacion.Text))))


        ' With FiltroFecha "032024", the name is "032024 _ <installation names> _ 304.csv".
        nombreEUPorcJorn = FiltroFecha & " _ " & NombreInstalaciones & " _ " & "304.csv"
        rutaEUPorcJorn = "c:\temp\" & nombreEUPorcJorn

        ' UTF8Encoding(True) writes a byte order mark so readers can detect UTF-8 for the accented
        ' headers. Passing False to StreamWriter overwrites any existing file of that name.
        Dim utf8WithBom As New System.Text.UTF8Encoding(True)
        fichero = New StreamWriter(rutaEUPorcJorn, False, utf8WithBom)
        fichero.WriteLine(sLineaPlana.ToString)
        fichero.Flush()
        fichero.Dispose()


        ' Same naming pattern as the 304 file, ending in 204.csv. It reuses the same encoding and
        ' overwrite behaviour.
        nombreEnvioUnico204 = FiltroFecha & " _ " & NombreInstalaciones & " _ " & "204.csv"
        rutaEnvioUnico204 = "c:\temp\" & nombreEnvioUnico204

        fichero = New StreamWriter(rutaEnvioUnico204, False, utf8WithBom)
        fichero.WriteLine(sLineaPlana_HorasPactadas.ToString)
        fichero.Flush()
        fichero.Dispose()


    End Sub

    ''' <summary>
    ''' Exports every row of grid_PreciosPactados with its agreed-price columns. Red rows
    ''' additionally get the month's summed TOTAL from the averages table and are flagged "Si".
    ''' </summary>
    Private Sub cmd_Pactados_CSV()

        Dim fichero As StreamWriter
        Dim rutaEnvioUnico As String
        Dim nombreEnvioUnico As String


        Dim sLineaPlana As New StringBuilder

        sLineaPlana.AppendLine("Código;Nombre;AADD;Padel;Cursos;PT;Plus Formador;Regularizacion;Importe;Todo pactado")

        Dim archivo As String = ""


        Dim codigo As String
        Dim nombre As String
        Dim AADD As String
        Dim padel As String
        Dim cursos As String
        Dim pt As String
        Dim formador As String
        Dim regularizacion As String
        Dim pactado As String
        Dim total As String
        Dim NombreInstalaciones As String

        ' Sets the class field that later file names read.
        FiltroFecha = ObtenerMesCombo() & ObtenerAnhoCombo()
        ' Cell values go through CStr, so each column is written as its text form.
        For Each fila As DataGridViewRow In grid_PreciosPactados.Rows


            codigo = CStr(fila.Cells("CODIGO").Value)
            nombre = CStr(fila.Cells("NOMBRE").Value)
            AADD = CStr(fila.Cells("AADD").Value)
            padel = CStr(fila.Cells("PADEL").Value)
            cursos = CStr(fila.Cells("CURSOS").Value)
            pt = CStr(fila.Cells("PT").Value)
            formador = CStr(fila.Cells("FORMADOR").Value)
            regularizacion = CStr(fila.Cells("REGULARIZACION").Value)

            ' A red background marks a fully agreed worker. Other rows get an empty total and
            ' "No".
            If fila.DefaultCellStyle.BackColor = Color.Red Then
                pactado = "Si"

                Dim sSql As String

                ' Quotes in the code are doubled. Grouping by the single filtered code gives at
                ' most one sum row.
                sSql = "SELECT  SUM(TOTAL) FROM HORARIOS.CUADRO_PROMEDIOS_DETALLE CPD
                            WHERE CODIGO_PRODUCTOR = '" & Replace(codigo, "'", "''") & "' AND TO_CHAR(FECHA,'MMYYYY')='" & FiltroFecha & "'
                            GROUP BY CODIGO_PRODUCTOR"
                total = WebService.DevolverString(sSql, My.Settings.Password)


            Else
                total = ""
                pactado = "No"
            End If

            ' Rows whose code converts to Nothing are left out of the file.
            If Not IsNothing(codigo) Then
                archivo = codigo & ";" & nombre & ";" _
                    & AADD _
                    & ";" & padel _
                    & ";" & cursos _
                    & ";" & pt _
                    & ";" & formador _
                    & ";" & regularizacion _
                    & ";" & total _
                    & ";" & pactado
                sLineaPlana.AppendLine(archivo)
            End If

        Next

        NombreInstalaciones = AccesoBD.ObtenerNombreInstalaciones(ObtenerInstalaciones(CInt(Funciones.ObtenerCodigoCentro(cbo_Instalacion.Text))))


        ' The file is named "<month key> _ <installation names> _ PRECIOS PACTADOS.csv" and is
        ' written to c:\temp\.
        nombreEnvioUnico = FiltroFecha & " _ " & NombreInstalaciones & " _ " & "PRECIOS PACTADOS.csv"
        rutaEnvioUnico = "c:\temp\" & nombreEnvioUnico

        Dim utf8WithBom As New System.Text.UTF8Encoding(True)
        fichero = New StreamWriter(rutaEnvioUnico, False, utf8WithBom)
        fichero.WriteLine(sLineaPlana.ToString)
        fichero.Flush()
        fichero.Dispose()

    End Sub

    ''' <summary>
    ''' After a Yes, the three generators run in this order. cmd_Pactados_CSV must run before
    ''' cmd_PorcJorn_CSV because it sets the FiltroFecha used in the 304 and 204 file names. Any
    ''' other answer only shows a cancel message.
    ''' </summary>
    Private Sub cmd_Nominas_Click(sender As Object, e As EventArgs) Handles cmd_Nominas.Click
        Dim Resp As MsgBoxResult
        Resp = MsgBox("Comprueba que tienes la carpeta C:/temp/ en tu ordenador. " & vbNewLine & "¿Quieres continuar?", MsgBoxStyle.YesNo, "Generar los ficheros")

        If Resp = MsgBoxResult.Yes Then

            cmd_Variables_CSV()         'EU Trabajadores Variables
            cmd_Pactados_CSV()          'EU Trabajadores Precios Pactados
            cmd_PorcJorn_CSV()          'EU Trabajadores porcentaje de jornadas
            ' The message is shown once all three calls return, without checking that the files
            ' exist.
            MsgBox("Ficheros generados en la carpeta C:/temp/ ", MsgBoxStyle.OkOnly, "Proceso completo")

        Else
            MsgBox("Cancelado")
        End If
    End Sub

End Class
