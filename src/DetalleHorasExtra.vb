''' <summary>
''' Shows, per day of one month, the overtime hours that one producer's workers logged in the
''' HORARIOS planning tables, read through the web service. Callers set the producer code and month
''' with the setters before showing the form; Load then runs one query and fills the grid.
''' </summary>
Public Class DetalleHorasExtra
    Dim CodProductor As String
    Dim FiltroFecha As String

    Sub EstablecerCodProductor(ByVal Codigo As String)
        CodProductor = Codigo
    End Sub

    Sub EstablecerMes(ByVal Mes As String)
        FiltroFecha = Mes
    End Sub

    Private Sub DetalleHorasExtra_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        CargarDetalleHoras()
    End Sub

    Private Sub CargarDetalleHoras()

        Dim Ws As New WebServiceEnvioUnico.WebService1SoapClient
        Dim str As String
        ' The inner query turns each planning entry's DURACION into hours, so 90 becomes 1.5. It
        ' skips entries without a worker or producer code, and the outer query sums them per day.
        str = "SELECT TRUNC(FECHA) FECHA, SUM(HORAS_EXTRA) HORAS_EXTRA,SUM(PRECIO_EXTRA) PRECIO_EXTRA FROM 
                    (   
                        SELECT T.CODIGO_PRODUCTOR,FECHA,ROUND(DURACION/60,2) HORAS_EXTRA, ROUND((DURACION/60) * NVL(A.PRECIO_HORA,0),2) PRECIO_EXTRA,T.CENTRO_ID 
                        FROM HORARIOS.PLANIFICACION_SALA P   
                        INNER JOIN HORARIOS.TRABAJADOR T ON (T.TRABAJADOR_ID = P.TRABAJADOR3_ID)   
                        INNER JOIN HORARIOS.TRABAJADOR_ACTIVIDAD A ON (A.TRABAJADOR_ID=P.TRABAJADOR3_ID AND A.ACTIVIDAD_ID=P.ACTIVIDAD_ID)   
                        WHERE     
                            CODIGO_PRODUCTOR ='" & Replace(CodProductor, "'", "''") & "' AND TO_CHAR(FECHA,'MMYYYY')='" & Replace(FiltroFecha, "'", "''") & "' AND
                            NOT TRABAJADOR3_ID IS NULL AND TRABAJADOR3_ID <> 0 AND T.CODIGO_PRODUCTOR <> '0' AND NOT T.CODIGO_PRODUCTOR IS NULL)
                     GROUP BY CODIGO_PRODUCTOR,TRUNC(FECHA) ORDER BY TRUNC(FECHA)"

        Dim DT As DataTable = Ws.ObtenerTabla(str, My.Settings.Password)


        Dim RowDatos() As String
        ' Clearing first keeps rows from piling up if the load runs again.
        grid_HorasExtra.Rows.Clear()
        For i As Integer = 0 To DT.Rows.Count - 1
            RowDatos = {DT.Rows(i)("FECHA"), DT.Rows(i)("HORAS_EXTRA")}
            grid_HorasExtra.Rows.Add(RowDatos)
        Next
    End Sub

End Class
