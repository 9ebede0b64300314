''' <summary>
''' Shows one producer's agreed-hours entries for one month in three grids: each single entry,
''' totals per activity and totals per day. Callers must set the producer code and the month through
''' the two setter methods before the form loads, because the Load handler reads both fields. Each
''' loader builds an Oracle query filtered by those fields and sends it through the web service's
''' ObtenerTabla. It then copies the returned rows into its grid as strings.
''' </summary>
Public Class frmDetallePactados

    Private CodProductor As String
    ''' <summary>
    ''' Compared against TO_CHAR(FECHA,'MMYYYY'), so it must be a two-digit month followed by a
    ''' four-digit year, e.g. "032024" for March 2024.
    ''' </summary>
    Private FiltroFecha As String
    Public Sub EstablecerCodProductor(Codigo As String)
        CodProductor = Codigo
    End Sub
    Public Sub EstablecerMes(Mes As String)
        FiltroFecha = Mes
    End Sub

    Private Sub frmDetallePactados_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        CargarGridDetallePactados()
        CargarGridResumenActividades()
        CargarGridResumenDia()
    End Sub

    Private Sub CargarGridDetallePactados()
        Dim Txt As String
        Dim Resultado As DataTable
        Dim Fila As String()

        Dim Servicio As New WebServiceEnvioUnico.WebService1SoapClient


        ' Quotes in both filter values are doubled so they stay inside the SQL literals. HORAS is
        ' truncated, not rounded, to two decimals, so 3.456 shows as 3.45. An entry whose activity
        ' has no name row falls back to the raw ACTIVIDAD column.
        Txt = "SELECT C.FECHA,NVL(A.NOMBRE,C.ACTIVIDAD) ACTIVIDAD,TRUNC(HORAS,2) HORAS,TOTAL IMPORTE" &
       " FROM HORARIOS.CUADRO_PROMEDIOS_DETALLE C" &
       " LEFT Join HORARIOS.ACTIVIDAD A ON (A.ACTIVIDAD_ID=C.ACTIVIDAD_ID)" &
       " WHERE CODIGO_PRODUCTOR ='" & Replace(CodProductor, "'", "''") & "' AND TO_CHAR(FECHA,'MMYYYY')='" & Replace(FiltroFecha, "'", "''") & "'" &
       " ORDER BY C.FECHA "

        Resultado = Servicio.ObtenerTabla(Txt, My.Settings.Password)

        ' Clearing first means loading the grid again replaces its rows instead of appending to
        ' them.
        grid_PreciosPactados.Rows.Clear()
        For Recorrido = 0 To Resultado.Rows.Count - 1
            Fila = New String() {Resultado.Rows(Recorrido).Item("FECHA"),
                                            Resultado.Rows(Recorrido).Item("ACTIVIDAD").ToString,
                                            Resultado.Rows(Recorrido).Item("HORAS").ToString,
                                            Resultado.Rows(Recorrido).Item("IMPORTE").ToString}
            grid_PreciosPactados.Rows.Add(Fila)
        Next

    End Sub

    Private Sub CargarGridResumenActividades()
        Dim Txt As String
        Dim Resultado As DataTable
        Dim Fila As String()

        Dim Servicio As New WebServiceEnvioUnico.WebService1SoapClient


        ' Grouping on the same NVL expression as the select keeps an activity with no name row as
        ' its own group under its raw code.
        Txt = "SELECT NVL(A.NOMBRE,C.ACTIVIDAD) ACTIVIDAD,SUM(HORAS) HORAS, SUM(TOTAL) IMPORTE " &
                " FROM HORARIOS.CUADRO_PROMEDIOS_DETALLE C" &
                " LEFT Join HORARIOS.ACTIVIDAD A ON (A.ACTIVIDAD_ID=C.ACTIVIDAD_ID)" &
                " WHERE CODIGO_PRODUCTOR ='" & Replace(CodProductor, "'", "''") & "' AND TO_CHAR(FECHA,'MMYYYY')='" & Replace(FiltroFecha, "'", "''") & "'" &
                " GROUP BY NVL(A.NOMBRE,C.ACTIVIDAD) ORDER BY 1"

        Resultado = Servicio.ObtenerTabla(Txt, My.Settings.Password)

        grid_PactadosPorActividad.Rows.Clear()
        For Recorrido = 0 To Resultado.Rows.Count - 1
            Fila = New String() {Resultado.Rows(Recorrido).Item("ACTIVIDAD").ToString,
                                            Resultado.Rows(Recorrido).Item("HORAS").ToString,
                                            Resultado.Rows(Recorrido).Item("IMPORTE").ToString}
            grid_PactadosPorActividad.Rows.Add(Fila)
        Next
    End Sub

    Private Sub CargarGridResumenDia()
        Dim Txt As String
        Dim Resultado As DataTable
        Dim Fila As String()

        Dim Servicio As New WebServiceEnvioUnico.WebService1SoapClient


        ' TRUNC drops the time of day, so entries at 08:00 and 14:00 on the same date with 3.5 and
        ' 4 hours merge into one row of 7.5.
        Txt = "SELECT TRUNC(C.FECHA) FECHA, SUM(HORAS) HORAS,SUM(TOTAL) IMPORTE" &
       " FROM HORARIOS.CUADRO_PROMEDIOS_DETALLE C" &
       " LEFT Join HORARIOS.ACTIVIDAD A ON (A.ACTIVIDAD_ID=C.ACTIVIDAD_ID)" &
       " WHERE CODIGO_PRODUCTOR ='" & Replace(CodProductor, "'", "''") & "' AND TO_CHAR(FECHA,'MMYYYY')='" & Replace(FiltroFecha, "'", "''") & "'" &
       " GROUP BY TRUNC(C.FECHA) ORDER BY TRUNC(C.FECHA) "

        Resultado = Servicio.ObtenerTabla(Txt, My.Settings.Password)

        Grid_PactadosDia.Rows.Clear()
        For Recorrido = 0 To Resultado.Rows.Count - 1
            Fila = New String() {Resultado.Rows(Recorrido).Item("FECHA"),
                                     Resultado.Rows(Recorrido).Item("HORAS").ToString,
                                     Resultado.Rows(Recorrido).Item("IMPORTE").ToString}

            Grid_PactadosDia.Rows.Add(Fila)
        Next

    End Sub


End Class
