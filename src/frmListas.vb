''' <summary>
''' Shows a picker grid of active workers that have a producer code, limited to installations whose
''' alias starts with the centro text and to names containing the filter text, and hands the chosen
''' code and name back to the caller. The caller sets the centro and filter before showing the form.
''' Loading and every filter change rebuild the SQL in CargarLista and then fill the grid in
''' RellenarGrid from a table returned by a web service. Picking a row hides the form so the getters
''' can be read afterward, and closing with no code chosen leaves code "0".
''' </summary>
Public Class frmListas
    Private Consulta, Listado, CodigoSeleccionado, TextoSeleccionado, Filtro, Centro As String

    Public Sub SeleccionListado(List As Byte)
        Listado = CType(List, String)
    End Sub

    Public Sub EstablecerCentro(Texto As String)
        Centro = Texto
    End Sub

    Public Sub EstablecerFiltro(Texto As String)
        ' Changing the text fires txt_Filtro_TextChanged, which queries at once, so
        ' EstablecerCentro should be called first for the centro to be part of that query.
        txt_Filtro.Text = Trim(Texto)
    End Sub


    Public Sub EstablecerCodigoFamilia(Codigo As String)
        Filtro = Codigo
    End Sub

    Public Function DevolverCodigo() As String
        Return CodigoSeleccionado
    End Function

    Public Function DevolverTextoSeleccionado() As String
        Return TextoSeleccionado
    End Function

    Private Sub frmListas_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If String.IsNullOrEmpty(Listado) Then
            Listado = Lista
        End If
        CargarLista()
        RellenarGrid(Consulta)
    End Sub

    Private Sub CargarLista()
        DataGrid.Rows.Clear()

        ' Lista is set to 1 here, so the Select always builds the worker query.
        Lista = 1

        Select Case Lista
        'TRABAJADORES
            Case 1
                ' Single quotes are doubled so the values stay inside their literals. For centro
                ' ABC and filter o'neil, the conditions become ALIAS LIKE 'ABC%' and UPPER(NOMBRE)
                ' LIKE '%O''NEIL%'. NVL turns a null JORNADA_COMPLETA into 0.
                Consulta = "SELECT CODIGO_PRODUCTOR,NOMBRE,NVL(JORNADA_COMPLETA,0) " &
                           "FROM HORARIOS.TRABAJADOR T " &
                           "WHERE ACTIVO=1 AND NOT CODIGO_PRODUCTOR IS NULL " &
                           "AND T.CENTRO_ID IN (SELECT CODINSTALACION FROM SIDECU1.INSTALACIONES " &
                           "WHERE ALIAS LIKE '" & Replace(Centro, "'", "''") & "%') " &
                           "AND UPPER(NOMBRE) LIKE '%" & UCase(Replace(txt_Filtro.Text, "'", "''")) & "%'"
                ' Headers are set by index, so the grid needs at least three columns to match the
                ' three selected fields.
                DataGrid.Columns(0).HeaderText = "Codigo"
                DataGrid.Columns(1).HeaderText = "Nombre"
                DataGrid.Columns(2).HeaderText = "Jornada"

            Case Else
                Consulta = " "
        End Select
    End Sub

    Private Sub RellenarGrid(Consulta As String)


        Dim valor As String()
        Dim cn As New WebServiceEnvioUnico.WebService1SoapClient
        ' A new client is made on each call; the web service runs the SQL text with the stored
        ' password and returns a DataTable.
        Dim datos As DataTable = cn.ObtenerTabla(Consulta, My.Settings.Password)

        DataGrid.Rows.Clear()

        For fila As Integer = 0 To datos.Rows.Count - 1
            ' Fields are read by position, so the grid's column order must match the SELECT order.
            valor = {datos.Rows(fila)(0), datos.Rows(fila)(1), datos.Rows(fila)(2).ToString}
            DataGrid.Rows.Add(valor)

        Next


    End Sub

    Private Sub cmd_Seleccionar_Click(sender As Object, e As EventArgs) Handles cmd_Seleccionar.Click
        ' An empty code cell becomes "0", the same value the closing handler uses when nothing was
        ' chosen.
        CodigoSeleccionado = Convert.ToString(DataGrid.CurrentRow.Cells(0).Value)
        If String.IsNullOrEmpty(CodigoSeleccionado) Or CodigoSeleccionado = "" Then
            CodigoSeleccionado = "0"
        End If
        TextoSeleccionado = Convert.ToString(DataGrid.CurrentRow.Cells(1).Value)
        ' Hiding instead of closing keeps the picked values in the instance; for a form shown with
        ' ShowDialog, hiding also ends the dialog.
        Me.Visible = False
    End Sub

    Private Sub DataGrid_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGrid.CellContentClick
        ' Clicking cell content picks the row directly, without the "0" substitution the button
        ' applies.
        CodigoSeleccionado = Convert.ToString(DataGrid.CurrentRow.Cells(0).Value)
        TextoSeleccionado = Convert.ToString(DataGrid.CurrentRow.Cells(1).Value)
        Me.Visible = False
    End Sub

    Private Sub cmd_Cancelar_Click(sender As Object, e As EventArgs) Handles cmd_Cancelar.Click
        Me.Close()
    End Sub

    Private Sub txt_Filtro_TextChanged(sender As Object, e As EventArgs) Handles txt_Filtro.TextChanged
        CargarLista()
        RellenarGrid(Consulta)
    End Sub

    Private Sub frmListas_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Runs on every close, including Cancel. A code already picked is kept; otherwise code "0"
        ' and a single-space text are returned.
        If CodigoSeleccionado = "" Or String.IsNullOrEmpty(CodigoSeleccionado) Then
            CodigoSeleccionado = "0"
            TextoSeleccionado = " "
        End If

    End Sub
End Class
