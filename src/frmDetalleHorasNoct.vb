Imports EnvioUnico.WebServiceEnvioUnico

''' <summary>
''' Lists nightly hours per day for one producer and month, with the installation alias of each
''' worker's centre; the setters must run before Load builds the query.
''' </summary>
Public Class frmDetalleHorasNoct
    Dim CodProductor, FiltroFecha As String

    Sub EstablecerCodProductor(ByVal Codigo As String)
        CodProductor = Codigo
    End Sub

    Sub EstablecerMes(ByVal MesyAno As String)
        FiltroFecha = MesyAno
    End Sub

    Private Sub frmDetalleHorasNoct_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        CargarGridDetalleNocturnidad()
    End Sub

    Private Sub CargarGridDetalleNocturnidad()
        Dim Ws As New WebService1SoapClient
        ' The @HORARIOS tables are read over an Oracle database link, and FECHA comes back already
        ' formatted as DD/MM/YYYY text, while the month filter still uses MMYYYY.
        Dim str As String = "SELECT TO_CHAR(N.FECHA,'DD/MM/YYYY') FECHA,I.ALIAS,HORAS FROM HORAS_NOCTURNIDAD_DETALLE@HORARIOS N
                    INNER JOIN TRABAJADOR@HORARIOS T ON (T.TRABAJADOR_ID=N.TRABAJADOR_ID)
                    INNER JOIN INSTALACIONES I ON (I.CODINSTALACION=T.CENTRO_ID)
                    WHERE
                        N.CODIGO_PRODUCTOR='" & Replace(CodProductor, "'", "''") & "' AND TO_CHAR(FECHA,'MMYYYY')='" & Replace(FiltroFecha, "'", "''") & "'
                    ORDER BY FECHA"

        Dim DT As DataTable = Ws.ObtenerTabla(str, My.Settings.Password)

        Dim RowDatos() As String
        Grid_Datos.Rows.Clear()

        For i As Integer = 0 To DT.Rows.Count - 1
            ' Grid columns run alias, date, hours, unlike the query's column order.
            RowDatos = {DT.Rows(i)("ALIAS"), DT.Rows(i)("FECHA"), DT.Rows(i)("HORAS").ToString}
            Grid_Datos.Rows.Add(RowDatos)
        Next
    End Sub

End Class
