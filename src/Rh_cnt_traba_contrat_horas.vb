''' <summary>
''' Describes one proposed contract-hours line: full-time hours, contract hours, a percentage, a
''' part-time flag, a weekly schedule, notes, and proposal and validation data. Each property simply
''' reads or writes its own backing field, so the class computes nothing. Porc_horas is not derived
''' from Horas_contrato and Horas_jornada_completa, and Tiempo_parcial is not inferred from them, so
''' callers must keep these values consistent.
''' </summary>
Public Class Rh_cnt_traba_contrat_horas
    Private codigo_proceso_id As Long
    Private codigo_fecha_id As Date = Nothing
    ''' <summary>
    ''' Unlike Rh_cnt_cab, this company code has a public setter, so the "001" default can be
    ''' overwritten.
    ''' </summary>
    Private codigo_empresa_v As String = "001"
    Private codigo_subempresa_v As String = ""
    Private dni_v As String = ""
    Private fecha_validez_v As Date = Nothing
    ''' <summary>
    ''' Hours and percentage start at 0.0 and accept any Double, with no range check.
    ''' </summary>
    Private horas_jornada_completa_v As Double = 0.0
    Private horas_contrato_v As Double = 0.0
    Private porc_horas_v As Double = 0.0
    ''' <summary>
    ''' Each instance creates its own Rh_horario_trabajador, so Horario is Nothing only if a caller
    ''' assigns Nothing through the setter.
    ''' </summary>
    Private horario_v As New Rh_horario_trabajador
    Private tiempo_parcial_v As Boolean = False
    Private observaciones_v As String = ""
    Private usuario_propuesta_v As String = ""
    Private usuario_fecha_propuesta_v As Date = Nothing
    ''' <summary>
    ''' Backs Usuario_validacion despite its spelling; the field is private, so renaming it touches
    ''' only this class.
    ''' </summary>
    Private usuario_valicacion_v As String = ""
    ''' <summary>
    ''' Backs the Usuario_fecha_validacion property.
    ''' </summary>
    Private fecha_validacion_v As Date = Nothing
    ''' <summary>
    ''' Status starts as "10" here, whereas Rh_cnt_cab starts with an empty status.
    ''' </summary>
    Private status_v As String = "10"

    Public Property Codigo_proceso As Long
        Get
            Return codigo_proceso_id
        End Get
        Set(value As Long)
            codigo_proceso_id = value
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

    Public Property Codigo_subempresa As String
        Get
            Return codigo_subempresa_v
        End Get
        Set(value As String)
            codigo_subempresa_v = value
        End Set
    End Property

    Public Property Codigo_empresa As String
        Get
            Return codigo_empresa_v
        End Get
        Set(value As String)
            codigo_empresa_v = value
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

    Public Property Horas_jornada_completa As Double
        Get
            Return horas_jornada_completa_v
        End Get
        Set(value As Double)
            horas_jornada_completa_v = value
        End Set
    End Property

    Public Property Horas_contrato As Double
        Get
            Return horas_contrato_v
        End Get
        Set(value As Double)
            horas_contrato_v = value
        End Set
    End Property

    Public Property Porc_horas As Double
        Get
            Return porc_horas_v
        End Get
        Set(value As Double)
            porc_horas_v = value
        End Set
    End Property

    ''' <summary>
    ''' The setter replaces the whole schedule object, so edits made through a reference obtained
    ''' earlier no longer affect this record.
    ''' </summary>
    Public Property Horario As Rh_horario_trabajador
        Get
            Return horario_v
        End Get
        Set(value As Rh_horario_trabajador)
            horario_v = value
        End Set
    End Property

    Public Property Tiempo_parcial As Boolean
        Get
            Return tiempo_parcial_v
        End Get
        Set(value As Boolean)
            tiempo_parcial_v = value
        End Set
    End Property

    Public Property Observaciones As String
        Get
            Return observaciones_v
        End Get
        Set(value As String)
            observaciones_v = value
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
            Return usuario_valicacion_v
        End Get
        Set(value As String)
            usuario_valicacion_v = value
        End Set
    End Property

    Public Property Usuario_fecha_validacion As Date
        Get
            Return fecha_validacion_v
        End Get
        Set(value As Date)
            fecha_validacion_v = value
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
End Class
