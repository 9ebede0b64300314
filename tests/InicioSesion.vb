' El inicio, el acceso y la ventana principal.
<Collection("Formularios")>
Public Class InicioSesion

    Public Sub New()
        ' Each test reloads the database, so the user inserted by
        ' SinInstalacionesNiPermisosSoloQuedaFicherosNominas is gone for the next test.
        ReiniciarBD()
    End Sub

    ''' <summary>
    ''' Fills the private text boxes and calls the accept handler directly, returning the form so
    ''' the caller can read its label and state.
    ''' </summary>
    Private Function Entrar(Usuario As String, Contraseña As String, Dlg As Dialogos) As frmLogin
        Dim Login As New frmLogin
        Login.Show()
        CType(Campo(Login, "userTextBox"), TextBox).Text = Usuario
        CType(Campo(Login, "passTextBox"), TextBox).Text = Contraseña
        Pulsar(Login, "acptButton_Click")
        Return Login
    End Function

    <Fact>
    Public Sub ElProgramaArrancaEnElFormularioDeAcceso()
        Dim Tipo = GetType(frmLogin).Assembly.GetType("EnvioUnico.My.MyApplication")
        ' True lets Activator use the non-public constructor; OnCreateMainForm is the step that
        ' sets MainForm, which is then read through its non-public property.
        Dim Inicio = Activator.CreateInstance(Tipo, True)
        Llamar(Inicio, "OnCreateMainForm")
        Assert.IsType(Of frmLogin)(Tipo.GetProperty("MainForm", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(Inicio))
    End Sub

    <Fact>
    Public Sub SinNombreOConContraseñaMalaNoEntra()
        Using Dlg As New Dialogos
            Dim Login = Entrar("", "", Dlg)
            Dim Aviso = CType(Campo(Login, "textLabel"), Label)
            Assert.Equal("Nombre y contraseña necesarios", Aviso.Text)

            Login = Entrar("nominas", "mala", Dlg)
            Aviso = CType(Campo(Login, "textLabel"), Label)
            Assert.Equal("Nombre o contraseña incorrecto", Aviso.Text)
            ' After a wrong password both boxes stay enabled and the form stays visible for
            ' another try.
            Assert.True(CType(Campo(Login, "userTextBox"), TextBox).Enabled)
            Assert.True(CType(Campo(Login, "passTextBox"), TextBox).Enabled)
            Assert.True(Login.Visible)
            Login.Close()
        End Using
    End Sub

    <Fact>
    Public Sub ElUsuarioCorrectoAbreSusHorasTrabajadores()
        Dim Abierta As Trabajadores = Nothing
        Dim Instalaciones As String() = Nothing
        Using Dlg As New Dialogos
            ' The window is shown modally after login, and Dialogos hands it here and then closes
            ' it, so its combo items are copied now while it is open.
            Dlg.AlAbrir = Sub(F)
                              Abierta = TryCast(F, Trabajadores)
                              Instalaciones = CType(Campo(F, "cbo_Instalacion"), ComboBox).Items.Cast(Of String)().ToArray()
                          End Sub
            Dim Login = Entrar("nominas", "nominas2026", Dlg)
            ' The login form is hidden, or was never given a handle.
            Assert.False(Login.IsHandleCreated AndAlso Login.Visible)
        End Using
        Assert.NotNull(Abierta)
        Assert.Equal("Horas Trabajadores", Abierta.Text)
        Assert.Equal({"OVIEDO", "GIJON", "LISBOA"}, Instalaciones)
        ' Campo reads fields of the already closed window; user 1 ends on installation 5.
        Assert.Equal(1, Campo(Abierta, "CodUsuario"))
        Assert.Equal(5, Campo(Abierta, "CodInstalacion"))
    End Sub

    <Fact>
    Public Sub LaVentanaPrincipalCargaInstalacionesMesesYPermisos()
        Dim Ventana As New Trabajadores
        Ventana.EstablecerUsuario(1)
        Ventana.Show()
        Assert.Equal("OVIEDO", CType(Campo(Ventana, "cbo_Instalacion"), ComboBox).Text)
        Dim Mes = CType(Campo(Ventana, "cbo_Mes"), ComboBox)
        Assert.Equal(12, Mes.Items.Count)
        Assert.Equal("ENERO", Mes.Items(0))
        ' Items start at ENERO with index 0, so the current month is Month(Now) - 1.
        Assert.Equal(Month(Now) - 1, Mes.SelectedIndex)
        Assert.Equal(CStr(Year(Now)), CType(Campo(Ventana, "cbo_Anho"), ComboBox).Text)
        Assert.Equal({"Todos", "Deportes", "Recepción"}, CType(Campo(Ventana, "cbo_Grupo"), ComboBox).Items.Cast(Of String)().ToArray())
        Assert.True(CType(Campo(Ventana, "cmd_EliminarPropuesta"), Button).Visible)
        Assert.True(CType(Campo(Ventana, "cmd_GastosDesplazamiento"), Button).Visible)
        Assert.True(CType(Campo(Ventana, "cmd_Nominas"), Button).Visible)
        Ventana.Close()
    End Sub

    <Fact>
    Public Sub SinInstalacionesNiPermisosSoloQuedaFicherosNominas()
        ' The new user 2 is the one without installations or permissions that this test checks.
        Sql("INSERT INTO usuarios VALUES (2, 'consulta', 'x', 3, 2)")
        Using Dlg As New Dialogos
            Dim Ventana As New Trabajadores
            Ventana.EstablecerUsuario(2)
            Ventana.Show()
            ' Dialogos answers the warning box that opens during Show, which would otherwise block
            ' the test.
            Assert.Equal({"No existen instalaciones para el usuario"}, Dlg.Mensajes)
            Assert.Equal(0, CType(Campo(Ventana, "cbo_Instalacion"), ComboBox).Items.Count)
            Assert.False(CType(Campo(Ventana, "cmd_EliminarPropuesta"), Button).Visible)
            Assert.False(CType(Campo(Ventana, "cmd_GastosDesplazamiento"), Button).Visible)
            ' Only the payroll files button stays visible.
            Assert.True(CType(Campo(Ventana, "cmd_Nominas"), Button).Visible)
            Ventana.Close()
        End Using
    End Sub
End Class
