' Los ficheros de nóminas: Ficheros Nóminas, Gastos Desplazamiento Todos y Plus Festivo.
<Collection("Formularios")>
Public Class FicherosNominas

    ''' <summary>
    ''' Two month digits then four year digits. The generated file names start with this, and Fecha
    ''' below splits it back into 01/month/year.
    ''' </summary>
    Private ReadOnly Mes As String = Format(Now, "MMyyyy")

    Public Sub New()
        ReiniciarBD()
        ' Empties c:/temp so files from an earlier test cannot satisfy the file lists and counts
        ' asserted below; GetFiles throws if the folder does not exist.
        For Each Fichero In Directory.GetFiles("c:/temp")
            File.Delete(Fichero)
        Next
    End Sub

    Private Shared Function Leer(Nombre As String) As String()
        ' Blank lines are dropped, so a trailing empty line does not change the row counts.
        Return File.ReadAllLines(Path.Combine("c:/temp", Nombre)).Where(Function(l) l <> "").ToArray()
    End Function

    ' Actualizar y validar 1001 y 1003 en OVIEDO, como antes de pedir los ficheros.
    Private Shared Function Preparar(Dlg As Dialogos) As Trabajadores
        Dim Ventana = Actualizar.Abrir()
        Pulsar(Ventana, "cmd_Actualizar_Click")
        ' Runs after the first update, which fills Grid_Datos. The placeholder new row is skipped,
        ' and only 1001 and 1003 get ENVIAR ticked before sending.
        For Each Fila As DataGridViewRow In CType(Campo(Ventana, "Grid_Datos"), DataGridView).Rows
            If Not Fila.IsNewRow AndAlso {"1001", "1003"}.Contains(CStr(Fila.Cells(0).Value)) Then Fila.Cells("ENVIAR").Value = True
        Next
        Pulsar(Ventana, "cmd_Enviar_Click")
        ' A second update reloads the tabs after sending, so the files are built from the
        ' refreshed state.
        Pulsar(Ventana, "cmd_Actualizar_Click")
        Return Ventana
    End Function

    <Fact>
    Public Sub FicherosNominasEscribeLosCuatroFicheros()
        ' Yes answers the confirmation box that cmd_Nominas_Click shows before writing anything.
        Using Dlg As New Dialogos With {.Respuesta = DialogResult.Yes}
            Dim Ventana = Preparar(Dlg)
            Pulsar(Ventana, "cmd_Nominas_Click")
            Assert.Equal("Ficheros generados en la carpeta C:/temp/ ", Dlg.Mensajes.Last())
            Ventana.Close()
        End Using
        Dim Fecha = "01/" & Mes.Substring(0, 2) & "/" & Mes.Substring(2)

        Dim Variables = Leer(Mes & " _ OVIEDO _ VARIABLESDESPLAZAMIENTO.csv")
        Assert.StartsWith("CENTRO;CODIGO_PRODUCTOR_A3;NOMBRE;FECHA;182 - PLUS TRANSPORTE", Variables(0))
        ' 1002 appears here although only 1001 and 1003 were ticked, while the 304 and 204 files
        ' below hold just those two; amounts use a decimal comma.
        Assert.Equal({"OVIEDO;1001;GARCIA LOPEZ, MARIA;" & Fecha & ";20;4,5;;;6;;;;;;8;1,5;;;25;12,5;60;0;0;0;3,2",
                      "OVIEDO;1002;FERNANDEZ DIAZ, JUAN;" & Fecha & ";20;4;4;4;;;;;;;;;;;;;;;;;",
                      "OVIEDO;1003;MENENDEZ ALVAREZ, LUCIA;" & Fecha & ";;;;;;;;;;;;;;;0;0;0;6;8,5;0;0"}, Variables.Skip(1))

        Dim Pactados = Leer(Mes & " _ OVIEDO _ PRECIOS PACTADOS.csv")
        Assert.Equal("Código;Nombre;AADD;Padel;Cursos;PT;Plus Formador;Regularizacion;Importe;Todo pactado", Pactados(0))
        Assert.Equal("1001;GARCIA LOPEZ, MARIA;60;0;0;0;0;14;;No", Pactados(1))
        ' For 1003 the Padel column and Importe both equal the sum from cuadro_promedios_detalle
        ' and the last field is Si; the decimal's ToString must match the file's formatting.
        Assert.Equal("1003;MENENDEZ ALVAREZ, LUCIA;0;" & Valor("SELECT sum(total) FROM cuadro_promedios_detalle WHERE codigo_productor = '1003'").ToString() & ";0;0;0;0;" & Valor("SELECT sum(total) FROM cuadro_promedios_detalle WHERE codigo_productor = '1003'").ToString() & ";Si", Pactados(2))
        ' A header and two rows, so 1002 has no line in this file.
        Assert.Equal(3, Pactados.Length)

        Dim Jornadas = Leer(Mes & " _ OVIEDO _ 304.csv")
        Assert.StartsWith("Cód. Empresa;Cód. Trabajador;Nom. Trabajador;Respetar festivos;Fecha inicio;", Jornadas(0))
        Assert.Equal({"11;1001;GARCIA LOPEZ, MARIA;Si;" & Fecha & ";;Jornada reducida;Laborable;Laborable;Laborable;Laborable;Laborable;Descanso Semanal;Descanso Semanal;76,92;89,74;89,74;89,74;89,74;89,74;0;0",
                      "11;1003;MENENDEZ ALVAREZ, LUCIA;Si;" & Fecha & ";;Jornada reducida;Laborable;Laborable;Laborable;Laborable;Laborable;Descanso Semanal;Descanso Semanal;100;48,72;48,72;48,72;48,72;48,72;0;0"}, Jornadas.Skip(1))
        Dim Horas = Leer(Mes & " _ OVIEDO _ 204.csv")
        Assert.Equal({"11;1001;GARCIA LOPEZ, MARIA;" & Fecha & ";35;39;;;", "11;1003;MENENDEZ ALVAREZ, LUCIA;" & Fecha & ";19;39;;;"}, Horas.Skip(1))
    End Sub

    <Fact>
    Public Sub FicherosNominasSinFilasTodoPactadoLlevanElMes()
        ' Sin Actualizar no hay ninguna fila roja en Precios Pactados: los nombres llevan igualmente el mes.
        Using Dlg As New Dialogos With {.Respuesta = DialogResult.Yes}
            Dim Ventana = Actualizar.Abrir()
            Pulsar(Ventana, "cmd_Nominas_Click")
            Ventana.Close()
        End Using
        ' Exactly these four names, sorted, must be the whole content of c:/temp.
        Assert.Equal({" _ OVIEDO _ 204.csv", " _ OVIEDO _ 304.csv", " _ OVIEDO _ PRECIOS PACTADOS.csv", " _ OVIEDO _ VARIABLESDESPLAZAMIENTO.csv"}.Select(Function(f) Mes & f),
                     Directory.GetFiles("c:/temp").Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
    End Sub

    <Fact>
    Public Sub SinLaApiDeHorariosNoSeEscribenLasVariables()
        ' The settings object is changed at run time, and ReiniciarBD in the next test's
        ' constructor puts UrlApi back.
        Dim Ajustes = CType(GetType(frmLogin).Assembly.GetType("EnvioUnico.My.MySettings").GetProperty("Default").GetValue(Nothing), Configuration.ApplicationSettingsBase)
        Using Dlg As New Dialogos With {.Respuesta = DialogResult.Yes}
            Dim Ventana = Actualizar.Abrir()
            ' Una ruta que la API no tiene (404) y un puerto donde nadie escucha.
            For Each Url In {UrlApi & "/otra/", "http://127.0.0.1:9/"}
                Ajustes("UrlApiHorarios") = Url
                Pulsar(Ventana, "cmd_Nominas_Click")
                ' Each failing URL still ends with the success message, and the error arrives as a
                ' separate box.
                Assert.Equal("Ficheros generados en la carpeta C:/temp/ ", Dlg.Mensajes.Last())
            Next
            Ventana.Close()
            ' One message starting with Error for each URL tried.
            Assert.Equal(2, Dlg.Mensajes.Where(Function(m) m.StartsWith("Error")).Count())
        End Using
        Assert.Empty(Directory.GetFiles("c:/temp", "*VARIABLES*"))
        ' The other three files are still written, and the second run leaves the count at three.
        Assert.Equal(3, Directory.GetFiles("c:/temp").Length)
    End Sub

    <Fact>
    Public Sub FicherosNominasCanceladoNoEscribeNada()
        Using Dlg As New Dialogos With {.Respuesta = DialogResult.No}
            Dim Ventana = Actualizar.Abrir()
            Pulsar(Ventana, "cmd_Actualizar_Click")
            Pulsar(Ventana, "cmd_Nominas_Click")
            ' Answering No to the first box gives Cancelado and nothing else: exactly these two
            ' messages, in this order.
            Assert.Equal({"Comprueba que tienes la carpeta C:/temp/ en tu ordenador. " & vbNewLine & "¿Quieres continuar?", "Cancelado"}, Dlg.Mensajes)
            Ventana.Close()
        End Using
        Assert.Empty(Directory.GetFiles("c:/temp"))
    End Sub

    <Fact>
    Public Sub GastosDesplazamientoTodosEscribeLosDeTodasLasInstalaciones()
        Using Dlg As New Dialogos
            Dim Ventana = Actualizar.Abrir()
            Pulsar(Ventana, "GastosDesplazamiento_boton_Click")
            Assert.Equal({"El archivo GastosDesplazamiento.CSV ha sido generado con éxito."}, Dlg.Mensajes)
            Ventana.Close()
        End Using
        ' Unlike the other files, this one covers every installation, GIJON with company 12
        ' included, and has no line for 1002.
        Assert.Equal({"CENTRO;EMPRESA;CODIGO_TRABAJADOR;NOMBRE;290 - DIETA COMPLETA (Importe);291 - MEDIA DIETA (Importe);292 - KILOMETRAJE (Unidades);293 - PARKING (Importe);294 - BUS/TAXI (Importe);295 - COMBUSTIBLE (Importe);296 - PEAJE (Importe)",
                      "GIJON;12;2002;RODRIGUEZ GONZALEZ, ELENA;0;0;0;5;0;30;0",
                      "OVIEDO;11;1001;GARCIA LOPEZ, MARIA;25;12,5;60;0;0;0;3,2",
                      "OVIEDO;11;1003;MENENDEZ ALVAREZ, LUCIA;0;0;0;6;8,5;0;0"}, Leer(Mes & " _ TODOS_ GASTOS DESPLAZAMIENTO.csv"))
    End Sub

    <Fact>
    Public Sub PlusFestivoEscribeElPlusDeCadaTrabajador()
        Using Dlg As New Dialogos
            Dim Ventana = Actualizar.Abrir()
            Pulsar(Ventana, "cmd_PlusFestivo_Click")
            Ventana.Close()
        End Using
        ' Only 1001 has a plus line.
        Assert.Equal({"CENTRO;CODIGO_PRODUCTOR_A3;NOMBRE;PLUS_FESTIVO", "OVIEDO;1001;GARCIA LOPEZ, MARIA;40"}, Leer(Mes & " _ OVIEDO _ PLUS FESTIVO.csv"))
    End Sub

    <Fact>
    Public Sub LaApiDeHorariosContestaPorUnaParejaDeInstalaciones()
        Using Cliente As New Net.WebClient()
            ' Calls the stub API directly, with the month, company code 11 and an IN list of
            ' installations as path segments.
            Dim Pareja = Cliente.DownloadString(UrlApi & "/api/Horarios/GetVariablesInstalaciones/" & Mes & "/11/IN (5,10)")
            Dim Lista = Newtonsoft.Json.Linq.JArray.Parse(Pareja)
            Assert.Equal({"1001", "1002"}, Lista.Select(Function(v) v("CODIGO_PRODUCTOR_A3").ToString()).ToArray())
            Assert.Equal(4.5D, CDec(Lista(0)("NOCTURNIDAD")))
            ' Company 12 must get an empty JSON array for the same pair.
            Assert.Equal("[]", Cliente.DownloadString(UrlApi & "/api/Horarios/GetVariablesInstalaciones/" & Mes & "/12/IN (5,10)"))
        End Using
    End Sub
End Class
