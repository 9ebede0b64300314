''' <summary>
''' Stores a weekly timetable as seven pairs, one per day from Monday to Sunday. Each pair holds a
''' Boolean saying whether the day is worked and a Double with its hours, and each property is a
''' direct getter and setter over its field.
''' </summary>
Public Class Rh_horario_trabajador
    ''' <summary>
    ''' Every day starts as not worked with 0.0 hours, so a fresh instance describes an empty week.
    ''' </summary>
    Private lunes_v As Boolean = False
    ''' <summary>
    ''' Flags and hours are independent: nothing prevents hours on a day marked False, or a True day
    ''' with 0 hours. There is also no weekly total, so code that needs one must sum the seven hour
    ''' fields itself.
    ''' </summary>
    Private horas_lunes_v As Double = 0.0
    Private martes_v As Boolean = False
    Private horas_martes_v As Double = 0.0
    Private miercoles_v As Boolean = False
    Private horas_miercoles_v As Double = 0.0
    Private jueves_v As Boolean = False
    Private horas_jueves_v As Double = 0.0
    Private viernes_v As Boolean = False
    Private horas_viernes_v As Double = 0.0
    Private sabado_v As Boolean = False
    Private horas_sabado_v As Double = 0.0
    ''' <summary>
    ''' Sunday comes last, matching the Monday=1 to Sunday=7 numbering in ObtenerHorasFiniquito and
    ''' the Monday-to-Sunday weeks built by ObtenerRangoSemanal.
    ''' </summary>
    Private domingo_v As Boolean = False
    Private horas_domingo_v As Double = 0.0

    Public Property Lunes As Boolean
        Get
            Return lunes_v
        End Get
        Set(value As Boolean)
            lunes_v = value
        End Set
    End Property

    Public Property Horas_Lunes As Double
        Get
            Return horas_lunes_v
        End Get
        Set(value As Double)
            horas_lunes_v = value
        End Set
    End Property

    Public Property Martes As Boolean
        Get
            Return martes_v
        End Get
        Set(value As Boolean)
            martes_v = value
        End Set
    End Property

    Public Property Horas_Martes As Double
        Get
            Return horas_martes_v
        End Get
        Set(value As Double)
            horas_martes_v = value
        End Set
    End Property

    Public Property Miercoles As Boolean
        Get
            Return miercoles_v
        End Get
        Set(value As Boolean)
            miercoles_v = value
        End Set
    End Property

    Public Property Horas_Miercoles As Double
        Get
            Return horas_miercoles_v
        End Get
        Set(value As Double)
            horas_miercoles_v = value
        End Set
    End Property

    Public Property Jueves As Boolean
        Get
            Return jueves_v
        End Get
        Set(value As Boolean)
            jueves_v = value
        End Set
    End Property

    Public Property Horas_Jueves As Double
        Get
            Return horas_jueves_v
        End Get
        Set(value As Double)
            horas_jueves_v = value
        End Set
    End Property

    Public Property Viernes As Boolean
        Get
            Return viernes_v
        End Get
        Set(value As Boolean)
            viernes_v = value
        End Set
    End Property

    Public Property Horas_Viernes As Double
        Get
            Return horas_viernes_v
        End Get
        Set(value As Double)
            horas_viernes_v = value
        End Set
    End Property

    Public Property Sabado As Boolean
        Get
            Return sabado_v
        End Get
        Set(value As Boolean)
            sabado_v = value
        End Set
    End Property

    Public Property Horas_Sabado As Double
        Get
            Return horas_sabado_v
        End Get
        Set(value As Double)
            horas_sabado_v = value
        End Set
    End Property

    Public Property Domingo As Boolean
        Get
            Return domingo_v
        End Get
        Set(value As Boolean)
            domingo_v = value
        End Set
    End Property

    Public Property Horas_Domingo As Double
        Get
            Return horas_domingo_v
        End Get
        Set(value As Double)
            horas_domingo_v = value
        End Set
    End Property
End Class
