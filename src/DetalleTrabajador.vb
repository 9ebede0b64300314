Imports System.ServiceModel.Channels
Imports EnvioUnico.WebServiceEnvioUnico

Public Class DetalleTrabajador
    Private CodUsuario As Integer
    Private CodInstalacion As Integer
    Private CodProductor As String
    Private FiltroFecha As String
    Private PorcentajeJC As String
    Private _Tipo As String

    Public Sub EstablecerUsuario(Usuario As Integer)
        CodUsuario = Usuario
    End Sub
    Public Sub EstablecerInstalacion(Instalacion As Integer)
        CodInstalacion = Instalacion
    End Sub

    ''' <summary>
    ''' Stores the worker code, date filter and load type, then reloads the grid at once through
    ''' Actualizar.
    ''' </summary>
    Public Sub EstablecerTrabajador(Productor As String, Nombre As String, Fecha As String, Tipo As String)
        CodProductor = Productor
        FiltroFecha = Fecha
        _Tipo = Tipo
        Actualizar()
    End Sub

    ''' <summary>
    ''' Keeps the percentage as text, formatted by Double.ToString with the current culture's
    ''' decimal separator.
    ''' </summary>
    Public Sub EstablecerPorcentajeJC(Porcentaje As Double)
        PorcentajeJC = Porcentaje.ToString
    End Sub


    Private Sub Actualizar()
        Dim sSQL As String
        Dim CadValidador As String
        Dim CadValidacion As String
        Dim dt As DataTable
        Dim xLinea As String()
        Dim tHoras As Double
        Dim i As Integer
        Dim Valida As Boolean
        Dim [Error] As Boolean
        Dim Horas As Double
        Dim WS As New WebServiceEnvioUnico.WebService1SoapClient
        Dim FechaInicio As Date
        Dim FechaFin As Date

        ' ObtenerRangoSemanal fills FechaInicio and FechaFin from the FiltroFecha text, and both
        ' bound the query below.
        Funciones.ObtenerRangoSemanal(FiltroFecha, FechaInicio, FechaFin)

        ' For the "Anterior" type only the start date is replaced, so FechaFin still ends the
        ' range.
        If _Tipo = "Anterior" Then FechaInicio = Funciones.ObtenerLunesAnteriorAl24(FechaInicio)

        ' Selects the worker's weekly records whose whole span lies inside the range, comparing
        ' truncated dates. HORAS sums the contract and three INT columns, with NULL counted as 0,
        ' and weeks totalling 0 are skipped. Apostrophes in CodProductor are doubled so the
        ' literal stays intact.
        sSQL = "SELECT I.CODINSTALACION,I.ALIAS CENTRO,H.CODIGO_PRODUCTOR,H.FECHA_INICIO,H.FECHA_FIN,(NVL(HORAS_CONTRATO,0) + NVL(HORAS_INT1,0) + NVL(HORAS_INT2,0) + NVL(HORAS_INT3,0)) HORAS, NVL(HORAS_EXTRA,0) HORAS_EXTRA 
                   From HORARIOS.TRABAJADOR_HORAS_SEMANALES H
                   INNER JOIN INSTALACIONES I ON (H.CENTRO_ID=I.CODINSTALACION) 
                   WHERE 
                     NOT H.CODIGO_PRODUCTOR IS NULL AND H.CODIGO_PRODUCTOR <> 0 AND H.CODIGO_PRODUCTOR = '" & Replace(CodProductor, "'", "''") & "' AND 
                     NVL(HORAS_CONTRATO,0) + NVL(HORAS_INT1,0) + NVL(HORAS_INT2,0) + NVL(HORAS_INT3,0) > 0 And 
                     TRUNC(H.FECHA_INICIO) >=  TO_DATE('" & FechaInicio.ToString("dd/MM/yyyy") & "','DD/MM/YYYY') AND
                     TRUNC(H.FECHA_FIN) <= TO_DATE('" & FechaFin.ToString("dd/MM/yyyy") & "','DD/MM/YYYY') 
                   ORDER BY FECHA_INICIO"
        dt = WS.ObtenerTabla(sSQL, My.Settings.Password)

        ' Clearing first keeps grid row i in step with table row i, which the red colouring below
        ' relies on.
        Grid_Datos.Rows.Clear()


        tHoras = 0
        CadValidador = "0"
        CadValidacion = ""
        Horas = 0
        For i = 0 To dt.Rows.Count - 1
            ' CadValidador and Horas are read as results of this call. A validator code of "0"
            ' means the week is not validated; otherwise Horas holds the validated hours.
            Funciones.ObtenerDatosValidacionHorariosBD(dt.Rows(i)("CODINSTALACION"), CodProductor, dt.Rows(i)("FECHA_INICIO"), dt.Rows(i)("FECHA_FIN"), CadValidador, CadValidacion, Horas)

            [Error] = False
            If CadValidador = "0" Then
                Valida = False
                CadValidador = ""
            Else
                Valida = True
                CadValidador = AccesoBD.ObtenerNombreUsuarioBD(CadValidador)
                ' A validation stands only if it matches the current total. For example, a week
                ' now summing 40 hours against 37.5 validated hours is shown as unvalidated,
                ' coloured red and reported through ErrorValidacionHorarioBD.
                If Horas <> dt.Rows(i)("HORAS") Then
                    Valida = False
                    [Error] = True
                    Funciones.ErrorValidacionHorarioBD(dt.Rows(i)("CODINSTALACION"), CodProductor, dt.Rows(i)("FECHA_INICIO"), dt.Rows(i)("FECHA_FIN"))
                End If

            End If


            ' Valida fills two cells, the eighth and the last, while the save handler writes a row
            ' only when its VALIDADO and VALIDADO_ANT cells differ.
            xLinea = New String() {dt.Rows(i)("CODINSTALACION"), CodProductor, dt.Rows(i)("CENTRO"), dt.Rows(i)("FECHA_INICIO"), dt.Rows(i)("FECHA_FIN"), dt.Rows(i)("HORAS").ToString, dt.Rows(i)("HORAS_EXTRA").ToString, Valida, CadValidacion, CadValidador, Valida}

            Grid_Datos.Rows.Add(xLinea)
            If [Error] Then Grid_Datos.Rows(i).DefaultCellStyle.BackColor = Color.Red
            tHoras += dt.Rows(i)("HORAS")
        Next
    End Sub

    Private Sub cmd_Grabar_Click(sender As Object, e As EventArgs) Handles cmd_Grabar.Click
        Dim i As Integer

        For i = 0 To Grid_Datos.Rows.Count - 1
            ' Only rows whose flag the user changed are written, together with the current user's
            ' code and the row's hours.
            If Grid_Datos.Rows(i).Cells("VALIDADO").Value <> Grid_Datos.Rows(i).Cells("VALIDADO_ANT").Value Then
                AccesoBD.ActualizarValidadoPropuestaBD(Grid_Datos.Rows(i).Cells("CODIGO_PRODUCTOR").Value, Grid_Datos.Rows(i).Cells("CENTRO_ID").Value, Grid_Datos.Rows(i).Cells("FechaInicio").Value, Grid_Datos.Rows(i).Cells("FechaFin").Value, AccesoBD.gnCODUSUARIO, Grid_Datos.Rows(i).Cells("HORAS").Value, Grid_Datos.Rows(i).Cells("VALIDADO").Value)
            End If
        Next

        MsgBox("Validaciones grabadas correctamente", MsgBoxStyle.Information)
        ' Reloading rebuilds every row from the database after saving.
        Actualizar()

    End Sub
End Class
