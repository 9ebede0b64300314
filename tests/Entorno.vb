' Ayudas de las pruebas: la base de datos propia de las pruebas, el acceso a los miembros privados
' de los formularios y la respuesta a los cuadros de mensaje.
Imports System.Diagnostics
Imports System.Reflection
Imports Npgsql

Public Module Entorno
    Public Const Puerto As Integer = 55433
    Public ReadOnly CarpetaBD As String = "/tmp/enviounico-pruebas-bd"
    Public ReadOnly Cadena As String = "Host=127.0.0.1;Port=" & Puerto & ";Username=postgres;Database=enviounico"
    ' test.sh arranca aquí el sustituto de la API «Horarios» de las pruebas.
    Public Const UrlApi As String = "http://127.0.0.1:55481"

    Public Function Raiz() As String
        Dim Dir As String = Path.GetDirectoryName(GetType(Entorno).Assembly.Location)
        While Not File.Exists(Path.Combine(Dir, "stubs", "bd.sh"))
            Dir = Path.GetDirectoryName(Dir.TrimEnd("/"c))
        End While
        Return Dir
    End Function

    ' Arranca (la primera vez) el PostgreSQL de las pruebas y carga de nuevo el esquema y la muestra.
    Public Sub ReiniciarBD(Optional ConMuestra As Boolean = True)
        Environment.SetEnvironmentVariable("ENVIOUNICO_BD", Cadena)
        Dim Ajustes = GetType(frmLogin).Assembly.GetType("EnvioUnico.My.MySettings")
        CType(Ajustes.GetProperty("Default").GetValue(Nothing), Configuration.ApplicationSettingsBase)("UrlApiHorarios") = UrlApi
        Dim Info As New ProcessStartInfo("bash", String.Format("""{0}"" {1} {2} {3}", Path.Combine(Raiz(), "stubs", "bd.sh"), Puerto, CarpetaBD, If(ConMuestra, "", "sin-muestra"))) With {.UseShellExecute = False, .RedirectStandardError = True}
        Using P = Process.Start(Info)
            Dim Err As String = P.StandardError.ReadToEnd()
            P.WaitForExit()
            If P.ExitCode <> 0 Then Throw New Exception("bd.sh: " & Err)
        End Using
        NpgsqlConnection.ClearAllPools()
    End Sub

    Public Function Sql(Consulta As String) As Integer
        Using Con As New NpgsqlConnection(Cadena)
            Con.Open()
            Return New NpgsqlCommand(Consulta, Con).ExecuteNonQuery()
        End Using
    End Function

    Public Function Valor(Consulta As String) As Object
        Using Con As New NpgsqlConnection(Cadena)
            Con.Open()
            Return New NpgsqlCommand(Consulta, Con).ExecuteScalar()
        End Using
    End Function

    ' Un miembro Friend WithEvents X es el campo _X.
    Public Function Campo(Objeto As Object, Nombre As String) As Object
        Const Todos As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public
        Dim F As FieldInfo = If(Objeto.GetType().GetField("_" & Nombre, Todos), Objeto.GetType().GetField(Nombre, Todos))
        Return F.GetValue(Objeto)
    End Function

    Public Function Llamar(Objeto As Object, Metodo As String, ParamArray Argumentos() As Object) As Object
        Return Invocar(Objeto.GetType().GetMethod(Metodo, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public), Objeto, Argumentos)
    End Function

    ' Un procedimiento de un módulo del programa (AccesoBD, Funciones...), que es Friend.
    Public Function Modulo(Nombre As String, Metodo As String, ParamArray Argumentos() As Object) As Object
        Return Invocar(GetType(frmLogin).Assembly.GetType("EnvioUnico." & Nombre).GetMethod(Metodo, BindingFlags.Static Or BindingFlags.NonPublic Or BindingFlags.Public), Nothing, Argumentos)
    End Function

    Private Function Invocar(M As MethodInfo, Objeto As Object, Argumentos() As Object) As Object
        Try
            Return M.Invoke(Objeto, Argumentos)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    Public Sub Pulsar(Formulario As Form, Manejador As String)
        Llamar(Formulario, Manejador, Formulario, EventArgs.Empty)
    End Sub
End Module

' Mientras está activo, contesta cada ventana modal que se abre (cuadros de mensaje y formularios
' de detalle) y guarda su texto. Respuesta elige el botón de los cuadros de mensaje; AlAbrir recibe
' cualquier otro formulario modal antes de cerrarlo.
Public Class Dialogos
    Implements IDisposable

    Public ReadOnly Mensajes As New List(Of String)
    Public Respuesta As DialogResult = DialogResult.OK
    Public AlAbrir As Action(Of Form)
    Private ReadOnly Reloj As New Timer With {.Interval = 100}
    Private ReadOnly Vistos As New HashSet(Of Form)

    Public Sub New()
        AddHandler Reloj.Tick, AddressOf Revisar
        Reloj.Start()
    End Sub

    Private Sub Revisar(sender As Object, e As EventArgs)
        For Each F As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If Not F.Modal OrElse Vistos.Contains(F) Then Continue For
            Vistos.Add(F)
            If F.GetType().Name = "MessageBoxForm" Then
                Mensajes.Add(CStr(F.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(F)))
                F.DialogResult = Respuesta
            Else
                If AlAbrir IsNot Nothing Then AlAbrir(F)
                F.Close()
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Reloj.Stop()
        Reloj.Dispose()
    End Sub
End Class
