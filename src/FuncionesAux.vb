Imports System.Globalization
Imports System.Net.Mail
Imports System.Text
Imports EnvioUnico.WebServiceEnvioUnico
Imports System.ServiceModel
Module FuncionesAux
    Public Lista As String

    ''' <summary>
    ''' Sends one UTF-8 HTML message from a fixed sender through a fixed SMTP server on port 25 with
    ''' SSL. Destinatario may hold several comma-separated addresses, which
    ''' MailAddressCollection.Add accepts.
    ''' </summary>
    Public Sub EnvioMail(Destinatario As String, Asunto As String, Cuerpo As String)

        Dim mail As MailMessage = New MailMessage()

        Dim cliente As SmtpClient = New SmtpClient()
        mail.From = New MailAddress("no-reply@correo.example", "Control de Accesos", Encoding.UTF8)
        mail.To.Add(Destinatario)

        mail.SubjectEncoding = Encoding.UTF8
        mail.Subject = Asunto
        mail.Body = Cuerpo
        mail.BodyEncoding = Encoding.UTF8
        mail.IsBodyHtml = True
        mail.Priority = MailPriority.Normal

        cliente.Credentials =
        New System.Net.NetworkCredential("Correo remitente", "Contraseña del correo remitente")
        cliente.Port = 25 'Puerto remoto
        cliente.Host = "203.0.113.10" 'Servidor SMTP
        cliente.EnableSsl = True
        ' Send is synchronous, and nothing here catches an SmtpException, so it reaches the
        ' caller.
        cliente.Send(mail)
    End Sub

    ''' <summary>
    ''' Returns the Monday of the date's week and keeps the time of day. Weeks run Monday to Sunday,
    ''' so a Wednesday goes back 2 days and a Sunday goes back 6.
    ''' </summary>
    Function GetFirstDayOfWeek(ByVal currentDate As DateTime) _
    As DateTime
        'DayOfWeek specifies the day of the week.
        Dim culture As CultureInfo = CultureInfo.InvariantCulture
        Dim currentDayOfWeek As DayOfWeek = culture.Calendar.GetDayOfWeek(currentDate)

        'Calculate the date of the Monday of the same week.
        Dim dayDiff(6) As Integer
        ' The array is indexed by the DayOfWeek value, which runs from Sunday as 0 to Saturday as
        ' 6.
        dayDiff(DayOfWeek.Sunday) = 6
        dayDiff(DayOfWeek.Monday) = 0
        dayDiff(DayOfWeek.Tuesday) = 1
        dayDiff(DayOfWeek.Wednesday) = 2
        dayDiff(DayOfWeek.Thursday) = 3
        dayDiff(DayOfWeek.Friday) = 4
        dayDiff(DayOfWeek.Saturday) = 5
        Dim toSubtract As TimeSpan = New TimeSpan(dayDiff(currentDayOfWeek), 0, 0, 0)
        Return (currentDate.Subtract(toSubtract))
    End Function

    ''' <summary>
    ''' Builds an Oracle TO_DATE expression for the date part only, padded with spaces for
    ''' concatenation. Month and day are not zero-padded, and TO_DATE with 'YYYY/MM/DD' still parses
    ''' them.
    ''' </summary>
    Public Function SQLValorDate(fecha As DateTime) As String
        '' La funcion retorna el formato del valor date para sql oracle
        '' dentro de la instrucsion usar: " what between " & DostringsigVigor & " and " & aqui

        Dim strFecha As String
        Dim valor As String
        Dim valor1 As String

        strFecha = ""
        valor = Year(fecha)
        valor1 = Month(fecha)
        valor = valor & "/" & valor1
        valor1 = fecha.Day
        valor = valor & "/" & valor1
        strFecha = valor
        strFecha = " TO_DATE('" & strFecha & "', 'YYYY/MM/DD') "

        SQLValorDate = strFecha
    End Function

    ''' <summary>
    ''' Reads the weekly hours of the employment record whose FECHA_INICIO to FECHA_FIN period
    ''' contains fecha, through the HORARIOS database link. A null value becomes 0.
    ''' </summary>
    Public Function obtenerHorasDeContrato(trabajadorId As Long, fecha As DateTime) As Double
        Dim WS = New WebServiceEnvioUnico.WebService1SoapClient()
        Dim SSQL As String

        SSQL = " select " &
               "  nvl(TL.HORAS_SEMANALES,0) HORAS_SEMANALES " &
               " From TRABAJADOR_LABORAL@HORARIOS TL " &
               " where TL.TRABAJADOR_ID = " & trabajadorId & " And  " &
               SQLValorDate(fecha) & " between TL.FECHA_INICIO and TL.FECHA_FIN"

        ' The service's text is converted to Double implicitly, so a non-numeric result raises
        ' InvalidCastException.
        obtenerHorasDeContrato = WS.DevolverString(SSQL, My.Settings.Password)

    End Function


    Function ObtenerPrimerDiaSemana(Fecha As DateTime) As String
        Return FuncionesAux.GetFirstDayOfWeek(Fecha).ToShortDateString()
    End Function

    Function ObtenerUltimoDiaSemana(Fecha As DateTime) As String
        ' The Monday plus 6 days gives the Sunday, returned as a current-culture short date
        ' string.
        Return DateAdd(DateInterval.Day, 6, GetFirstDayOfWeek(Fecha)).ToShortDateString()
    End Function

    Function ObtenerPrimerDiaMes(Fecha As DateTime) As DateTime
        Return New Date(Year(Fecha), Month(Fecha), 1)
    End Function
    Function ObtenerUltimoDiaMes(Fecha As DateTime) As DateTime
        Dim FechaUltimoDia As DateTime
        Dim FechaPrimerDia As DateTime = New Date(Year(Fecha), Month(Fecha), 1)
        FechaUltimoDia = DateAdd(DateInterval.Month, 1, FechaPrimerDia)
        ' Stepping back one day from the first of the next month gives every month's length, for
        ' example 29 for a leap-year February.
        FechaUltimoDia = DateAdd(DateInterval.Day, -1, FechaUltimoDia)
        Return FechaUltimoDia
    End Function

    Function PermisoParaEliminarPropuesta(CodUsuario As Integer) As Boolean
        Dim WS As New WebService1SoapClient
        Dim SSQL As String

        SSQL = "SELECT CODUSUARIO FROM USUARIO_ELIMINAR_PROPUESTA WHERE CODUSUARIO=" & CodUsuario

        ' Permission is granted whenever the returned text is anything but "0".
        If WS.DevolverString(SSQL, My.Settings.Password) <> "0" Then Return True
        Return False
    End Function

    Function PermisoDatos(CodUsuario As Integer) As Boolean
        Dim WS As New WebService1SoapClient
        Dim SSQL As String
        Dim Acceso As Integer

        SSQL = "SELECT ACCESO FROM USUARIOS WHERE CODUSUARIO = " & CodUsuario & " "

        Acceso = WS.DevolverString(SSQL, My.Settings.Password)

        ' Only ACCESO values 24 and 9 grant access.
        If Acceso = "24" Or Acceso = "9" Then Return True
        Return False
    End Function


    ''' <summary>
    ''' XORs each character code with the key character at the same position, repeating the key as
    ''' needed. Each result becomes two hex digits, so the output is twice as long as the input.
    ''' </summary>
    Public Function Encripta(ByVal Pass As String) As String
        '//Encripta Caracteres
        '//Sólo respeta letras [A-Z,a-z] y números [0-9]

        Dim Key As String
        Dim i As Integer
        Dim Pass_Encripta As String
        Dim sPass_C, sPass_K As String

        Key = "CLAVE_CIFRADO"
        i = 0
        Pass_Encripta = ""
        While i < Len(Pass)
            sPass_C = Mid(Pass, i + 1, 1)
            sPass_K = Mid(Key, ((i) Mod (Len(Key))) + 1, 1)
            ' The leading "0" pads single-digit results, so a XOR of 5 becomes "05" and every
            ' character stays two digits wide for DesEncripta.
            Pass_Encripta = Pass_Encripta + Right("0" & Hex(Asc(sPass_K) Xor Asc(sPass_C)), 2)
            i = i + 1
        End While
        Encripta = Pass_Encripta
    End Function

    ''' <summary>
    ''' Reverses Encripta. Here i walks the text two digits at a time while j counts characters, so
    ''' each pair meets the same key character that produced it.
    ''' </summary>
    Public Function DesEncripta(ByVal Pass As String) As String
        '//DesEncripta: Retorna Caracteres de Datos Encriptados con Encripta
        '//Puedes Guardar Datos Encriptados en Archivos ASCII y luego
        '//usar Encripta y DesEncripta para leer los datos reales del archivo.
        '//Sólo respeta letras [A-Z,a-z] y números [0-9]

        Dim Key, sPass_C, sPass_K As String
        Dim i, j As Integer
        Dim Pass_DesEncripta As String

        Key = "CLAVE_CIFRADO"
        j = 1
        i = 1
        Pass_DesEncripta = ""
        While i <= Len(Pass)
            sPass_C = Mid(Pass, i, 2)
            sPass_K = Mid(Key, ((j - 1) Mod (Len(Key))) + 1, 1)
            ' The "&h" prefix makes Val read the pair as hexadecimal, and Chr turns the XOR result
            ' back into a character.
            Pass_DesEncripta = Pass_DesEncripta + Chr(Asc(sPass_K) Xor Val("&h" & sPass_C))
            i = i + 2
            j = j + 1
        End While
        DesEncripta = Pass_DesEncripta
    End Function

End Module
