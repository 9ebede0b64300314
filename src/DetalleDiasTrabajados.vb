''' <summary>
''' Lists the days one producer worked in one month, each with its consecutive-day count, fetched
''' through the web service. Both setters must run before the form loads, since Load builds the
''' query from their fields.
''' </summary>
Public Class DetalleDiasTrabajados
    Dim CodProductor As String
    Dim FiltroFecha As String

    Sub EstablecerCodProductor(ByVal Codigo As String)
        CodProductor = Codigo
    End Sub

    Sub EstablecerMes(ByVal Mes As String)
        FiltroFecha = Mes
    End Sub

    Private Sub DetalleDiasTrabajados_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        CargarGridDetalleDiasTrabajados()
    End Sub


    Private Sub CargarGridDetalleDiasTrabajados()

        Dim Ws As New WebServiceEnvioUnico.WebService1SoapClient
        ' FiltroFecha is matched against TO_CHAR(FECHA,'MMYYYY'), so it must hold two month digits
        ' then four year digits; GROUP BY collapses repeated rows for the same day and count.
        Dim str As String = "SELECT CODIGO_PRODUCTOR,TRUNC(FECHA) FECHA, DIA_SEGUIDO DIAS_TRABAJADOS FROM TRABAJADORES_DIAS_EFECTIVOS 
                    WHERE CODIGO_PRODUCTOR = '" & Replace(CodProductor, "'", "''") & "' AND TO_CHAR(FECHA,'MMYYYY')= '" & Replace(FiltroFecha, "'", "''") & "'
                    GROUP BY CODIGO_PRODUCTOR, TRUNC(FECHA), DIA_SEGUIDO
                    ORDER BY TRUNC(FECHA)"

        Dim DT As DataTable = Ws.ObtenerTabla(str, My.Settings.Password)

        Dim RowDatos() As String
        grid_DiasTrabajados.Rows.Clear()
        For i As Integer = 0 To DT.Rows.Count - 1
            RowDatos = {DT.Rows(i)("FECHA"), DT.Rows(i)("DIAS_TRABAJADOS").ToString}
            grid_DiasTrabajados.Rows.Add(RowDatos)
        Next
    End Sub


End Class
