' STAND-IN (sustituto): acceso a la base de datos del sustituto del servicio web remoto.
' El servicio real ejecuta el SQL de Oracle del programa; aquí se ejecuta en un PostgreSQL local
' con orafce. Solo se reescribe lo que ni PostgreSQL ni orafce aceptan.
Imports System.Configuration
Imports System.Text.RegularExpressions
Imports Npgsql

Namespace WebServiceEnvioUnico

    Friend NotInheritable Class BaseDatos

        Private Sub New()
        End Sub

        ' La conexión sale del ajuste ConexionSustituto de app.config (127.0.0.1); la variable de
        ' entorno ENVIOUNICO_BD la sustituye (las pruebas la usan).
        Friend Shared Function Abrir() As NpgsqlConnection
            Dim Cadena As String = Environment.GetEnvironmentVariable("ENVIOUNICO_BD")
            If String.IsNullOrEmpty(Cadena) Then Cadena = ConfigurationManager.AppSettings("ConexionSustituto")
            Dim Conexion As New NpgsqlConnection(Cadena)
            Conexion.Open()
            Return Conexion
        End Function

        Friend Shared Function Comando(Conexion As NpgsqlConnection, Sql As String, ParamArray Parametros() As Object) As NpgsqlCommand
            Dim Cmd As New NpgsqlCommand(Sql, Conexion)
            For i As Integer = 0 To Parametros.Length - 1
                Cmd.Parameters.AddWithValue("p" & i, If(Parametros(i), DBNull.Value))
            Next
            Return Cmd
        End Function

        ' Consulta con parámetros @p0, @p1...; las columnas vuelven en mayúsculas, como en Oracle.
        Friend Shared Function Tabla(Sql As String, ParamArray Parametros() As Object) As DataTable
            Dim Dt As New DataTable
            Using Conexion = Abrir(), Adaptador As New NpgsqlDataAdapter(Comando(Conexion, Sql, Parametros))
                Adaptador.Fill(Dt)
            End Using
            For Each Columna As DataColumn In Dt.Columns
                Columna.ColumnName = Columna.ColumnName.ToUpperInvariant()
            Next
            Return Dt
        End Function

        Friend Shared Function Ejecutar(Sql As String, ParamArray Parametros() As Object) As Integer
            Using Conexion = Abrir(), Cmd = Comando(Conexion, Sql, Parametros)
                Return Cmd.ExecuteNonQuery()
            End Using
        End Function

        ' Reescribe la sintaxis solo de Oracle que PostgreSQL y orafce no aceptan.
        Friend Shared Function Traducir(Sql As String) As String
            Const Op As RegexOptions = RegexOptions.IgnoreCase
            Sql = Regex.Replace(Sql, "\b(\w+)@HORARIOS\b", "HORARIOS.$1", Op)
            Sql = Regex.Replace(Sql, "\b(\w+)@REAL\b", "$1", Op)
            Sql = Regex.Replace(Sql, "^\s*DELETE\s+(?!FROM\b)", "DELETE FROM ", Op)
            Sql = Regex.Replace(Sql, "\bSYSDATE\b(?!\s*\()", "LOCALTIMESTAMP(0)", Op)
            ' Texto DDMMYYYY comparado con una fecha: '01032026' pasa a ser una fecha.
            Sql = Regex.Replace(Sql, "((?:TRUNC\([^()]*\)|[\w.]*FECHA\w*)\s*(?:>=|<=|<>|=|<|>)\s*)'(\d{8})'", "$1TO_DATE('$2','DDMMYYYY')", Op)
            Return AliasSubconsultas(Sql)
        End Function

        ' Oracle admite una subconsulta en FROM sin alias; PostgreSQL 15 no.
        Private Shared Function AliasSubconsultas(Sql As String) As String
            Dim Desde As Regex = New Regex("\bFROM\s*\(", RegexOptions.IgnoreCase)
            Dim Siguiente As Regex = New Regex("\G\s*(\)|$|(WHERE|GROUP|ORDER|UNION|HAVING|MINUS|INNER|LEFT|RIGHT|JOIN|CROSS|FULL)\b)", RegexOptions.IgnoreCase)
            Dim Numero As Integer = 0
            Dim m As Match = Desde.Match(Sql)
            While m.Success
                Dim Nivel As Integer = 0
                Dim Fin As Integer = -1
                For i As Integer = m.Index + m.Length - 1 To Sql.Length - 1
                    If Sql(i) = "("c Then Nivel += 1
                    If Sql(i) = ")"c Then Nivel -= 1
                    If Nivel = 0 Then Fin = i : Exit For
                Next
                If Fin < 0 Then Exit While
                If Siguiente.IsMatch(Sql, Fin + 1) Then
                    Numero += 1
                    Sql = Sql.Insert(Fin + 1, " SQ" & Numero)
                End If
                m = Desde.Match(Sql, m.Index + m.Length)
            End While
            Return Sql
        End Function
    End Class
End Namespace
