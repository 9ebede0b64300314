' STAND-IN (sustituto) de la API REST «Horarios», que no se puede tener aquí. Contesta la única ruta
' que usa el programa (AccesoBD.enviarComandoGet):
'   GET api/Horarios/GetVariablesInstalaciones/{MMYYYY}/{empresa}/{instalaciones}
' con la lista JSON de HorariosVariables_DTO, leída de HORARIOS.VARIABLES_MES (las variables de cada
' trabajador por mes) en el PostgreSQL del sustituto. {instalaciones} es el texto SQL del programa
' («= 5», «IN (5,10)»): de él solo se toman los códigos, como parámetros.
' Uso: ApiHorarios.exe http://127.0.0.1:55480/ "Host=127.0.0.1;Port=55432;Username=postgres;Database=enviounico"
Imports System.Net
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json
Imports Npgsql

Module Programa

    Private ReadOnly Ruta As New Regex("^/api/Horarios/GetVariablesInstalaciones/(\d{6})/(\d+)/(.+)$", RegexOptions.IgnoreCase)

    Sub Main(ByVal Args As String())
        Dim Oyente As New HttpListener
        Oyente.Prefixes.Add(Args(0))
        Oyente.Start()
        Do
            Dim Contexto As HttpListenerContext = Oyente.GetContext()
            Dim Respuesta As HttpListenerResponse = Contexto.Response
            Try
                Dim m As Match = Ruta.Match(Uri.UnescapeDataString(Contexto.Request.Url.AbsolutePath))
                If Contexto.Request.HttpMethod <> "GET" OrElse Not m.Success Then
                    Respuesta.StatusCode = 404
                Else
                    Dim Centros As Integer() = Regex.Matches(m.Groups(3).Value, "\d+").Cast(Of Match)().Select(Function(c) CInt(c.Value)).ToArray()
                    Escribir(Respuesta, JsonConvert.SerializeObject(Variables(Args(1), m.Groups(1).Value, CInt(m.Groups(2).Value), Centros)))
                End If
            Catch ex As Exception
                Respuesta.StatusCode = 500
                Escribir(Respuesta, JsonConvert.SerializeObject(ex.Message))
            End Try
            Respuesta.Close()
        Loop
    End Sub

    Private Sub Escribir(Respuesta As HttpListenerResponse, Json As String)
        Dim Datos As Byte() = Text.Encoding.UTF8.GetBytes(Json)
        Respuesta.ContentType = "application/json; charset=utf-8"
        Respuesta.ContentLength64 = Datos.Length
        Respuesta.OutputStream.Write(Datos, 0, Datos.Length)
    End Sub

    ' Las variables del mes, de la empresa y de esas instalaciones, una fila por trabajador.
    Private Function Variables(Conexion As String, Mes As String, Empresa As Integer, Centros As Integer()) As List(Of Dictionary(Of String, Object))
        Dim Lista As New List(Of Dictionary(Of String, Object))
        ' Sin reserva de conexiones: la base de datos se puede crear de nuevo mientras la API sigue en marcha.
        Using Con As New NpgsqlConnection(New NpgsqlConnectionStringBuilder(Conexion) With {.Pooling = False}.ConnectionString)
            Con.Open()
            Dim Cmd As New NpgsqlCommand("SELECT centro, codigo_productor_a3, nombre, plus_transporte, nocturnidad, horas_extra_normales, horas_extra_festivas,
                    aadd, aadd_10, padel, padel_10, pt, cursos, formador, plus_festivo, horas_extra_formador
                FROM horarios.variables_mes WHERE mes = @mes AND empresa = @empresa AND centro_id = ANY(@centros)
                ORDER BY codigo_productor_a3", Con)
            Cmd.Parameters.AddWithValue("mes", Mes)
            Cmd.Parameters.AddWithValue("empresa", Empresa)
            Cmd.Parameters.AddWithValue("centros", Centros)
            Using Lector = Cmd.ExecuteReader()
                While Lector.Read()
                    Dim Fila As New Dictionary(Of String, Object)
                    For i As Integer = 0 To Lector.FieldCount - 1
                        Fila(Lector.GetName(i).ToUpperInvariant()) = If(Lector.IsDBNull(i), Nothing, Lector.GetValue(i))
                    Next
                    Lista.Add(Fila)
                End While
            End Using
        End Using
        Return Lista
    End Function
End Module
