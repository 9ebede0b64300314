Imports System.Net

Public Class frmLogin

    Private Usuario As Integer

    ''' <summary>
    ''' Shared across the class and replaced each time a frmLogin is constructed.
    ''' </summary>
    Public Shared WebService As WebServiceEnvioUnico.WebService1SoapClient

    Public Sub New()
        InitializeComponent()
        ' Sets the protocol process-wide before the client is created, so its calls use TLS 1.2.
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
        WebService = New WebServiceEnvioUnico.WebService1SoapClient
    End Sub

    Private Sub acptButton_Click(sender As Object, e As EventArgs) Handles acptButton.Click

        Dim resultado As Boolean

        userTextBox.Enabled = False
        passTextBox.Enabled = False
        textLabel.Text = Nothing


        ' In Visual Basic, an empty string also compares equal to Nothing, so a blank user name is
        ' caught here.
        If userTextBox.Text = Nothing Then
            textLabel.Visible = True
            textLabel.Text = "Nombre y contraseña necesarios"
        Else
            textLabel.Visible = True
            textLabel.Text = "Cargando"

            resultado = WebService.consultarUsuario(My.Settings.CodigoInstalacion, userTextBox.Text, passTextBox.Text, Usuario, My.Settings.Password)


            ' On success, the installation code and the Usuario value are handed to Trabajadores.
            If resultado = True Then
                Dim form As New Trabajadores
                form.EstablecerInstalacion(My.Settings.CodigoInstalacion)
                form.EstablecerUsuario(Usuario)

                ' The login stays hidden while Trabajadores runs modally, and closes when that
                ' form returns.
                Visible = False
                form.ShowDialog()
                Me.Close()
            Else
                textLabel.Visible = True
                textLabel.Text = "Nombre o contraseña incorrecto"
            End If
        End If


        ' Runs in both branches, letting the user retry after a failed or empty login.
        userTextBox.Enabled = True
        passTextBox.Enabled = True

    End Sub

End Class
