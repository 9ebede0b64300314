' STAND-IN (sustituto) del cliente del servicio web SOAP remoto WebService1 (Oracle detrás).
' El servicio no se puede tener aquí: esta clase, compilada con el programa, hace su trabajo sobre
' un PostgreSQL local (ver BaseDatos.vb). Cada operación dice qué tablas lee y qué regla aplica.

Namespace WebServiceEnvioUnico

    Public Class WebService1SoapClient

        Private Const Pendiente3 As String = "Pendiente: issue «Actualizar: the month's refresh and its six tabs»"
        Private Const Pendiente4 As String = "Pendiente: issue «Validar, Eliminar Propuesta and the Envío Único detail window»"
        Private Const Pendiente6 As String = "Pendiente: issue «Payroll files: Ficheros Nóminas, Gastos Desplazamiento Todos and Plus Festivo»"

#Region "SQL del programa"
        ' Ejecuta una consulta del programa y devuelve sus filas.
        Public Function ObtenerTabla(ByVal Sql As String, ByVal Pass As String) As DataTable
            Return BaseDatos.Tabla(BaseDatos.Traducir(Sql))
        End Function

        ' Primera columna de la primera fila; "0" si no hay fila o es NULL.
        Public Function DevolverString(ByVal Sql As String, ByVal Pass As String) As String
            Dim Dt As DataTable = ObtenerTabla(Sql, Pass)
            If Dt.Rows.Count = 0 OrElse Dt.Columns.Count = 0 OrElse IsDBNull(Dt.Rows(0)(0)) Then Return "0"
            Return Dt.Rows(0)(0).ToString()
        End Function

        ' Ejecuta una instrucción del programa; devuelve el número de filas afectadas.
        Public Function InsercionUpdate(ByVal Sql As String, ByVal Pass As String) As String
            Return BaseDatos.Ejecutar(BaseDatos.Traducir(Sql)).ToString()
        End Function
#End Region

#Region "Usuarios e instalaciones"
        ' Como un cliente generado: la petición y la respuesta van en consultarUsuarioRequest y
        ' consultarUsuarioResponse; Usuario vuelve por referencia.
        Public Function consultarUsuario(ByVal CodInstalacion As Integer, ByVal nombre As String, ByVal contraseña As String, ByRef Usuario As Integer, ByVal Pass As String) As Boolean
            Dim Peticion As New consultarUsuarioRequest(CodInstalacion, nombre, contraseña, Usuario, Pass)
            Dim Respuesta As consultarUsuarioResponse = consultarUsuarioServicio(Peticion)
            Usuario = Respuesta.Usuario
            Return Respuesta.consultarUsuarioResult
        End Function

        ' USUARIOS: el nombre y la contraseña dan el CODUSUARIO del usuario.
        Private Function consultarUsuarioServicio(ByVal Peticion As consultarUsuarioRequest) As consultarUsuarioResponse
            Dim Dt As DataTable = BaseDatos.Tabla("SELECT CODUSUARIO FROM USUARIOS WHERE USUARIO = @p0 AND PASSWORD = @p1", If(Peticion.nombre, ""), If(Peticion.contraseña, ""))
            If Dt.Rows.Count = 0 Then Return New consultarUsuarioResponse(False, Peticion.nombre, Peticion.contraseña, 0)
            Return New consultarUsuarioResponse(True, Peticion.nombre, Peticion.contraseña, CInt(Dt.Rows(0)(0)))
        End Function

        ' USUARIOS_INSTALACIONES e INSTALACIONES: el ALIAS de cada instalación del usuario.
        Public Function CargarInstalaciones(ByVal CodUsuario As Integer, ByVal Pass As String) As String()
            Dim Dt As DataTable = BaseDatos.Tabla("SELECT I.ALIAS FROM USUARIOS_INSTALACIONES U INNER JOIN INSTALACIONES I ON (I.CODINSTALACION = U.CODINSTALACION) WHERE U.CODUSUARIO = @p0 ORDER BY I.CODINSTALACION", CodUsuario)
            Return Dt.Rows.Cast(Of DataRow)().Select(Function(f) f(0).ToString()).ToArray()
        End Function

        ' Perfil del usuario (USUARIOS.PERFIL).
        Public Function ObtenerPerfilUsuario(ByVal CodUsuario As String, ByVal Pass As String) As String
            Throw New NotImplementedException(Pendiente4)
        End Function
#End Region

#Region "Actualizar"
        Public Sub ActualizarDelGestorHorarios(ByVal Mes As String, ByVal Año As String, ByVal Instalacion As Integer, ByVal CodUsuario As Integer, ByVal Pass As String)
            Throw New NotImplementedException(Pendiente3)
        End Sub

        Public Function ObtenerVacaciones(ByVal FiltroFecha As String, ByVal Instalaciones As String, ByVal Pass As String) As DataTable
            Throw New NotImplementedException(Pendiente3)
        End Function

        Public Function CrearTablaEnvioUnico(ByVal FiltroFecha As String, ByVal Instalaciones As String, ByVal Pass As String) As DataTable
            Throw New NotImplementedException(Pendiente3)
        End Function

        Public Function ObtenerDatosEnvioUnico(ByVal FiltroFecha As String, ByVal Instalaciones As String, ByVal FiltroDepartamento As String, ByVal Pass As String) As DataTable
            Throw New NotImplementedException(Pendiente3)
        End Function

        Public Function CargarGridPactados(ByVal FiltroFecha As String, ByVal Instalaciones As String, ByVal Pass As String) As DataTable
            Throw New NotImplementedException(Pendiente3)
        End Function

        Public Function ColoreaGridPactados(ByVal FiltroFecha As String, ByVal Instalaciones As String, ByVal Pass As String) As DataTable
            Throw New NotImplementedException(Pendiente3)
        End Function

        Public Function CargarDiasTrabajados(ByVal FiltroFecha As String, ByVal Instalaciones As String, ByVal Pass As String) As DataTable
            Throw New NotImplementedException(Pendiente3)
        End Function

        Public Function CargarHorasNocturnidad(ByVal Mes As String, ByVal Año As String, ByVal Instalaciones As String, ByVal Pass As String, ByVal Idioma As String) As DataTable
            Throw New NotImplementedException(Pendiente3)
        End Function

        Public Function ObtenerAltas(ByVal FechaInicio As Date, ByVal FechaFin As Date, ByVal Centro As Integer, ByVal Pass As String) As DataTable
            Throw New NotImplementedException(Pendiente3)
        End Function

        Public Function ObtenerBajas(ByVal FechaInicio As Date, ByVal FechaFin As Date, ByVal Centro As Integer, ByVal Pass As String) As DataTable
            Throw New NotImplementedException(Pendiente3)
        End Function
#End Region

#Region "Propuestas"
        Public Function ObtenerIdPropuesta(ByVal Pass As String) As Long
            Throw New NotImplementedException(Pendiente4)
        End Function

        Public Function guardarDatosContratoVariacion(ByVal Instalacion As Integer, ByVal FechaInicioVariacion As Date, ByVal FechaFinVariacion As Date, ByVal Pass As String,
                                                      ByVal Empresa As String, ByVal Delegacion As String, ByVal Dni As String, ByVal FechaPagado As String,
                                                      ByVal UsuarioPropuesta As String, ByVal UsuarioFechaPropuesta As String, ByVal Subempresa As String, ByVal CodigoTrabajador As String,
                                                      ByVal HorasJornadaCompleta As String, ByVal HorasContrato As String, ByVal PorcHoras As String,
                                                      ByVal HorasLunes As String, ByVal HorasMartes As String, ByVal HorasMiercoles As String, ByVal HorasJueves As String,
                                                      ByVal HorasViernes As String, ByVal HorasSabado As String, ByVal HorasDomingo As String, ByVal Observaciones As String,
                                                      ByVal FechaInicioIncrementoSalarial As String, ByVal FechaFinIncrementoSalarial As String, ByVal TiempoParcial As Boolean) As Long
            Throw New NotImplementedException(Pendiente4)
        End Function
#End Region

#Region "Ficheros de nóminas"
        Public Function CargarGastosDesplazamiento(ByVal FiltroFecha As String, ByVal Instalaciones As String, ByVal Pass As String) As DataTable
            Throw New NotImplementedException(Pendiente6)
        End Function

        Public Function CargarGastosDesplazamientoTodos(ByVal FiltroFecha As String, ByVal Pass As String) As DataTable
            Throw New NotImplementedException(Pendiente6)
        End Function

        Public Function CargarPlusFestivo(ByVal FiltroFecha As String, ByVal Instalaciones As String, ByVal Pass As String) As DataTable
            Throw New NotImplementedException(Pendiente6)
        End Function
#End Region

    End Class
End Namespace
