''' <summary>
''' Holds one header record of a contract process as plain properties over private backing fields,
''' with no validation or logic. Process id and date, status, delegation, DNI, validity date,
''' proposal and validation users and dates, sub-company and worker code are all readable and
''' writable. The company code can only be read from outside the class.
''' </summary>
Public Class Rh_cnt_cab
    Private codigo_proceso_id As Long
    ''' <summary>
    ''' Dates start as Nothing, i.e. DateTime.MinValue, which is the value ObtenerFechaOracle turns
    ''' into SQL NULL, so unset dates stay distinguishable.
    ''' </summary>
    Private codigo_fecha_id As Date = Nothing
    ''' <summary>
    ''' The company code defaults to "001" and only this class can change it, since the property
    ''' setter is private; nothing shown in the class calls that setter.
    ''' </summary>
    Private codigo_empresa_v As String = "001"
    Private proceso_cnt_v As String = ""
    ''' <summary>
    ''' Text fields start as empty strings, so the getters return Nothing only if a caller assigns
    ''' it.
    ''' </summary>
    Private status_v As String = ""
    Private delegacion_v As String = ""
    Private dni_v As String = ""
    Private fecha_validez_v As Date = Nothing
    Private usuario_propuesta_v As String = ""
    Private usuario_fecha_propuesta_v As Date = Nothing
    Private usuario_validacion_v As String = ""
    Private usuario_fecha_validacion_v As Date = Nothing
    Private subempresa_v As String = ""
    Private codigo_trabajador_v As String = ""
    Private centroTrabaja As String

    Public Property Codigo_proceso As Long
        Get
            Return codigo_proceso_id
        End Get
        Set(Value As Long)
            codigo_proceso_id = Value
        End Set
    End Property

    Public Property Codigo_fecha As Date
        Get
            Return codigo_fecha_id
        End Get
        Set(value As Date)
            codigo_fecha_id = value
        End Set
    End Property

    Public Property Proceso_cnt As String
        Get
            Return proceso_cnt_v
        End Get
        Set(value As String)
            proceso_cnt_v = value
        End Set
    End Property

    Public Property Codigo_empresa As String
        Get
            Return codigo_empresa_v
            End Get
        Private Set(value As String)
            codigo_empresa_v = value
        End Set
    End Property

    Public Property Status As String
        Get
            Return status_v
        End Get
        Set(value As String)
            status_v = value
        End Set
    End Property

    Public Property Delegacion As String
        Get
            Return delegacion_v
        End Get
        Set(value As String)
            delegacion_v = value
        End Set
    End Property

    Public Property Dni As String
        Get
            Return dni_v
        End Get
        Set(value As String)
            dni_v = value
        End Set
    End Property

    Public Property Fecha_Validez As Date
        Get
            Return fecha_validez_v
        End Get
        Set(value As Date)
            fecha_validez_v = value
        End Set
    End Property

    Public Property Usuario_propuesta As String
        Get
            Return usuario_propuesta_v
        End Get
        Set(value As String)
            usuario_propuesta_v = value
        End Set
    End Property

    Public Property Usuario_fecha_propuesta As Date
        Get
            Return usuario_fecha_propuesta_v
        End Get
        Set(value As Date)
            usuario_fecha_propuesta_v = value
        End Set
    End Property

    Public Property Usuario_validacion As String
        Get
            Return usuario_validacion_v
        End Get
        Set(value As String)
            usuario_validacion_v = value
        End Set
    End Property

    Public Property Usuario_fecha_validacion As Date
        Get
            Return usuario_fecha_validacion_v
        End Get
        Set(value As Date)
            usuario_fecha_validacion_v = value
        End Set
    End Property

    Public Property Subempresa As String
        Get
            Return subempresa_v
        End Get
        Set(value As String)
            subempresa_v = value
        End Set
    End Property

    ''' <summary>
    ''' The worker code is stored independently of Dni, and the class does not keep the two
    ''' consistent.
    ''' </summary>
    Public Property Codigo_trabajador As String
        Get
            Return codigo_trabajador_v
        End Get
        Set(value As String)
            codigo_trabajador_v = value
        End Set
    End Property
End Class
