Partial Class Trabajadores
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Trabajadores))
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle14 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle15 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle16 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle17 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle18 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle19 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle20 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle21 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle22 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cbo_Instalacion = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cmd_Actualizar = New System.Windows.Forms.Button()
        Me.cmd_Enviar = New System.Windows.Forms.Button()
        Me.cbo_Mes = New System.Windows.Forms.ComboBox()
        Me.version = New System.Windows.Forms.Label()
        Me.cmd_ActualizardeGestor = New System.Windows.Forms.Button()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabEnvioUnico = New System.Windows.Forms.TabPage()
        Me.cmd_EliminarPropuesta = New System.Windows.Forms.Button()
        Me.cmd_VerDetalleEnvioUnico = New System.Windows.Forms.Button()
        Me.lbl_TotalHoras = New System.Windows.Forms.Label()
        Me.Grid_Datos = New System.Windows.Forms.DataGridView()
        Me.CODIGO_PRODUCTOR = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.FECHA_INICIO = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.FECHA_BAJA = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TRABAJADOR = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.HORAS = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COMPARATIVA = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PORCENTAJE = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PORC_ERTE = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.REDUC = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ENVIAR = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.DNI = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.NUMPROPUESTA = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CAMBIO_MES_ANTERIOR = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TabPreciosPactados = New System.Windows.Forms.TabPage()
        Me.cmd_DetallePrecioPactado = New System.Windows.Forms.Button()
        Me.grid_PreciosPactados = New System.Windows.Forms.DataGridView()
        Me.CODIGO = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.NOMBRE = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.AADD = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PADEL = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CURSOS = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PT = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.FORMADOR = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.REGULARIZACION = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COMERCIAL = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TabDiasTrabajados = New System.Windows.Forms.TabPage()
        Me.cmd_VerDetalleDiasTrabajados = New System.Windows.Forms.Button()
        Me.grid_DiasTrabajados = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn7 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TabHExtraNocturnidad = New System.Windows.Forms.TabPage()
        Me.cmd_DetalleHorasExtra = New System.Windows.Forms.Button()
        Me.Grid_Extra = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn8 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CENTRO = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.HORAS_EXTRA = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.IMP_EXTRA = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COEFICIENTE = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CONCEPTOLIBRA = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TabHNocturnidad = New System.Windows.Forms.TabPage()
        Me.cmd_VerDetalleHNocturnidad = New System.Windows.Forms.Button()
        Me.Grid_Nocturnidad = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn9 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn10 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn12 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.gridFestivos = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn11 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn13 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn14 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PRECIO_HORA = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PLUS_FESTIVO = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.HORA_EXTRA_FESTIVA = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.COEFICIENTE_EXT = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cmd_Vacaciones = New System.Windows.Forms.Button()
        Me.cbo_Grupo = New System.Windows.Forms.ComboBox()
        Me.cbo_Anho = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmd_GastosDesplazamiento = New System.Windows.Forms.Button()
        Me.cmd_Variables = New System.Windows.Forms.Button()
        Me.cmd_PlusFestivo = New System.Windows.Forms.Button()
        Me.cmd_PorcJorn = New System.Windows.Forms.Button()
        Me.cmd_Pactados = New System.Windows.Forms.Button()
        Me.cmd_Nominas = New System.Windows.Forms.Button()
        Me.TabControl1.SuspendLayout()
        Me.TabEnvioUnico.SuspendLayout()
        CType(Me.Grid_Datos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPreciosPactados.SuspendLayout()
        CType(Me.grid_PreciosPactados, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabDiasTrabajados.SuspendLayout()
        CType(Me.grid_DiasTrabajados, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabHExtraNocturnidad.SuspendLayout()
        CType(Me.Grid_Extra, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabHNocturnidad.SuspendLayout()
        CType(Me.Grid_Nocturnidad, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage1.SuspendLayout()
        CType(Me.gridFestivos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(43, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(64, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Instalacion: "
        '
        'cbo_Instalacion
        '
        Me.cbo_Instalacion.FormattingEnabled = True
        Me.cbo_Instalacion.Location = New System.Drawing.Point(108, 6)
        Me.cbo_Instalacion.Name = "cbo_Instalacion"
        Me.cbo_Instalacion.Size = New System.Drawing.Size(450, 21)
        Me.cbo_Instalacion.TabIndex = 2
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(67, 39)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(30, 13)
        Me.Label3.TabIndex = 30
        Me.Label3.Text = "Mes:"
        '
        'cmd_Actualizar
        '
        Me.cmd_Actualizar.Image = CType(resources.GetObject("cmd_Actualizar.Image"), System.Drawing.Image)
        Me.cmd_Actualizar.Location = New System.Drawing.Point(1186, 98)
        Me.cmd_Actualizar.Name = "cmd_Actualizar"
        Me.cmd_Actualizar.Size = New System.Drawing.Size(94, 46)
        Me.cmd_Actualizar.TabIndex = 33
        Me.cmd_Actualizar.Tag = "Actualizar Grid Datos"
        Me.cmd_Actualizar.UseVisualStyleBackColor = True
        '
        'cmd_Enviar
        '
        Me.cmd_Enviar.Image = CType(resources.GetObject("cmd_Enviar.Image"), System.Drawing.Image)
        Me.cmd_Enviar.Location = New System.Drawing.Point(1186, 150)
        Me.cmd_Enviar.Name = "cmd_Enviar"
        Me.cmd_Enviar.Size = New System.Drawing.Size(94, 41)
        Me.cmd_Enviar.TabIndex = 35
        Me.cmd_Enviar.Text = "Validar"
        Me.cmd_Enviar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmd_Enviar.UseVisualStyleBackColor = True
        '
        'cbo_Mes
        '
        Me.cbo_Mes.FormattingEnabled = True
        Me.cbo_Mes.Location = New System.Drawing.Point(108, 33)
        Me.cbo_Mes.Name = "cbo_Mes"
        Me.cbo_Mes.Size = New System.Drawing.Size(163, 21)
        Me.cbo_Mes.TabIndex = 36
        '
        'version
        '
        Me.version.AutoSize = True
        Me.version.Location = New System.Drawing.Point(1186, 681)
        Me.version.Name = "version"
        Me.version.Size = New System.Drawing.Size(48, 13)
        Me.version.TabIndex = 37
        Me.version.Text = "Version: "
        '
        'cmd_ActualizardeGestor
        '
        Me.cmd_ActualizardeGestor.Location = New System.Drawing.Point(1189, 577)
        Me.cmd_ActualizardeGestor.Name = "cmd_ActualizardeGestor"
        Me.cmd_ActualizardeGestor.Size = New System.Drawing.Size(94, 50)
        Me.cmd_ActualizardeGestor.TabIndex = 38
        Me.cmd_ActualizardeGestor.Text = "Actualizar Datos Gestor Horarios"
        Me.cmd_ActualizardeGestor.UseVisualStyleBackColor = True
        Me.cmd_ActualizardeGestor.Visible = False
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabEnvioUnico)
        Me.TabControl1.Controls.Add(Me.TabPreciosPactados)
        Me.TabControl1.Controls.Add(Me.TabDiasTrabajados)
        Me.TabControl1.Controls.Add(Me.TabHExtraNocturnidad)
        Me.TabControl1.Controls.Add(Me.TabHNocturnidad)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Location = New System.Drawing.Point(12, 60)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(1168, 746)
        Me.TabControl1.TabIndex = 39
        '
        'TabEnvioUnico
        '
        Me.TabEnvioUnico.Controls.Add(Me.cmd_EliminarPropuesta)
        Me.TabEnvioUnico.Controls.Add(Me.cmd_VerDetalleEnvioUnico)
        Me.TabEnvioUnico.Controls.Add(Me.lbl_TotalHoras)
        Me.TabEnvioUnico.Controls.Add(Me.Grid_Datos)
        Me.TabEnvioUnico.Location = New System.Drawing.Point(4, 22)
        Me.TabEnvioUnico.Name = "TabEnvioUnico"
        Me.TabEnvioUnico.Padding = New System.Windows.Forms.Padding(3)
        Me.TabEnvioUnico.Size = New System.Drawing.Size(1160, 720)
        Me.TabEnvioUnico.TabIndex = 1
        Me.TabEnvioUnico.Text = "Envío Único"
        Me.TabEnvioUnico.UseVisualStyleBackColor = True
        '
        'cmd_EliminarPropuesta
        '
        Me.cmd_EliminarPropuesta.Location = New System.Drawing.Point(1084, 85)
        Me.cmd_EliminarPropuesta.Name = "cmd_EliminarPropuesta"
        Me.cmd_EliminarPropuesta.Size = New System.Drawing.Size(64, 41)
        Me.cmd_EliminarPropuesta.TabIndex = 37
        Me.cmd_EliminarPropuesta.Text = "Eliminar Propuesta"
        Me.cmd_EliminarPropuesta.UseVisualStyleBackColor = True
        Me.cmd_EliminarPropuesta.Visible = False
        '
        'cmd_VerDetalleEnvioUnico
        '
        Me.cmd_VerDetalleEnvioUnico.Location = New System.Drawing.Point(1084, 38)
        Me.cmd_VerDetalleEnvioUnico.Name = "cmd_VerDetalleEnvioUnico"
        Me.cmd_VerDetalleEnvioUnico.Size = New System.Drawing.Size(64, 41)
        Me.cmd_VerDetalleEnvioUnico.TabIndex = 36
        Me.cmd_VerDetalleEnvioUnico.Text = "Ver Detalle"
        Me.cmd_VerDetalleEnvioUnico.UseVisualStyleBackColor = True
        '
        'lbl_TotalHoras
        '
        Me.lbl_TotalHoras.AutoSize = True
        Me.lbl_TotalHoras.Location = New System.Drawing.Point(802, 704)
        Me.lbl_TotalHoras.Name = "lbl_TotalHoras"
        Me.lbl_TotalHoras.Size = New System.Drawing.Size(13, 13)
        Me.lbl_TotalHoras.TabIndex = 35
        Me.lbl_TotalHoras.Text = "0"
        '
        'Grid_Datos
        '
        Me.Grid_Datos.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.Grid_Datos.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.CODIGO_PRODUCTOR, Me.FECHA_INICIO, Me.FECHA_BAJA, Me.TRABAJADOR, Me.HORAS, Me.COMPARATIVA, Me.PORCENTAJE, Me.PORC_ERTE, Me.REDUC, Me.ENVIAR, Me.DNI, Me.NUMPROPUESTA, Me.CAMBIO_MES_ANTERIOR})
        Me.Grid_Datos.Location = New System.Drawing.Point(2, 6)
        Me.Grid_Datos.Name = "Grid_Datos"
        Me.Grid_Datos.RowHeadersWidth = 51
        Me.Grid_Datos.Size = New System.Drawing.Size(1065, 695)
        Me.Grid_Datos.TabIndex = 33
        '
        'CODIGO_PRODUCTOR
        '
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopCenter
        Me.CODIGO_PRODUCTOR.DefaultCellStyle = DataGridViewCellStyle7
        Me.CODIGO_PRODUCTOR.HeaderText = "CODIGO"
        Me.CODIGO_PRODUCTOR.MinimumWidth = 6
        Me.CODIGO_PRODUCTOR.Name = "CODIGO_PRODUCTOR"
        Me.CODIGO_PRODUCTOR.Width = 125
        '
        'FECHA_INICIO
        '
        Me.FECHA_INICIO.HeaderText = "FEC.INICIO"
        Me.FECHA_INICIO.MinimumWidth = 6
        Me.FECHA_INICIO.Name = "FECHA_INICIO"
        Me.FECHA_INICIO.Width = 125
        '
        'FECHA_BAJA
        '
        Me.FECHA_BAJA.HeaderText = "FEC. BAJA"
        Me.FECHA_BAJA.MinimumWidth = 6
        Me.FECHA_BAJA.Name = "FECHA_BAJA"
        Me.FECHA_BAJA.ReadOnly = True
        Me.FECHA_BAJA.Width = 125
        '
        'TRABAJADOR
        '
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopCenter
        Me.TRABAJADOR.DefaultCellStyle = DataGridViewCellStyle8
        Me.TRABAJADOR.HeaderText = "TRABAJADOR"
        Me.TRABAJADOR.MinimumWidth = 6
        Me.TRABAJADOR.Name = "TRABAJADOR"
        Me.TRABAJADOR.Width = 330
        '
        'HORAS
        '
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopCenter
        Me.HORAS.DefaultCellStyle = DataGridViewCellStyle9
        Me.HORAS.HeaderText = "% CONT"
        Me.HORAS.MinimumWidth = 6
        Me.HORAS.Name = "HORAS"
        Me.HORAS.Width = 60
        '
        'COMPARATIVA
        '
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopCenter
        Me.COMPARATIVA.DefaultCellStyle = DataGridViewCellStyle10
        Me.COMPARATIVA.HeaderText = "H.PROP"
        Me.COMPARATIVA.MinimumWidth = 6
        Me.COMPARATIVA.Name = "COMPARATIVA"
        Me.COMPARATIVA.Width = 60
        '
        'PORCENTAJE
        '
        DataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopCenter
        Me.PORCENTAJE.DefaultCellStyle = DataGridViewCellStyle11
        Me.PORCENTAJE.HeaderText = "% JOR."
        Me.PORCENTAJE.MinimumWidth = 6
        Me.PORCENTAJE.Name = "PORCENTAJE"
        Me.PORCENTAJE.Width = 70
        '
        'PORC_ERTE
        '
        Me.PORC_ERTE.HeaderText = "% REDUC ANT"
        Me.PORC_ERTE.Name = "PORC_ERTE"
        Me.PORC_ERTE.Visible = False
        Me.PORC_ERTE.Width = 70
        '
        'REDUC
        '
        Me.REDUC.HeaderText = "% REDUC"
        Me.REDUC.Name = "REDUC"
        Me.REDUC.Visible = False
        '
        'ENVIAR
        '
        Me.ENVIAR.FalseValue = "False"
        Me.ENVIAR.HeaderText = "VALIDADO"
        Me.ENVIAR.IndeterminateValue = "False"
        Me.ENVIAR.MinimumWidth = 6
        Me.ENVIAR.Name = "ENVIAR"
        Me.ENVIAR.TrueValue = "True"
        Me.ENVIAR.Width = 125
        '
        'DNI
        '
        Me.DNI.HeaderText = "DNI"
        Me.DNI.MinimumWidth = 6
        Me.DNI.Name = "DNI"
        Me.DNI.Visible = False
        Me.DNI.Width = 125
        '
        'NUMPROPUESTA
        '
        Me.NUMPROPUESTA.HeaderText = "PROPUESTA"
        Me.NUMPROPUESTA.MinimumWidth = 6
        Me.NUMPROPUESTA.Name = "NUMPROPUESTA"
        Me.NUMPROPUESTA.Visible = False
        Me.NUMPROPUESTA.Width = 125
        '
        'CAMBIO_MES_ANTERIOR
        '
        Me.CAMBIO_MES_ANTERIOR.HeaderText = "CAMBIO_MES_ANTERIOR"
        Me.CAMBIO_MES_ANTERIOR.Name = "CAMBIO_MES_ANTERIOR"
        Me.CAMBIO_MES_ANTERIOR.Visible = False
        '
        'TabPreciosPactados
        '
        Me.TabPreciosPactados.Controls.Add(Me.cmd_DetallePrecioPactado)
        Me.TabPreciosPactados.Controls.Add(Me.grid_PreciosPactados)
        Me.TabPreciosPactados.Location = New System.Drawing.Point(4, 22)
        Me.TabPreciosPactados.Name = "TabPreciosPactados"
        Me.TabPreciosPactados.Size = New System.Drawing.Size(1160, 720)
        Me.TabPreciosPactados.TabIndex = 2
        Me.TabPreciosPactados.Text = "Precios Pactados"
        Me.TabPreciosPactados.UseVisualStyleBackColor = True
        '
        'cmd_DetallePrecioPactado
        '
        Me.cmd_DetallePrecioPactado.Location = New System.Drawing.Point(1100, 28)
        Me.cmd_DetallePrecioPactado.Name = "cmd_DetallePrecioPactado"
        Me.cmd_DetallePrecioPactado.Size = New System.Drawing.Size(48, 61)
        Me.cmd_DetallePrecioPactado.TabIndex = 35
        Me.cmd_DetallePrecioPactado.Text = "Ver Detalle"
        Me.cmd_DetallePrecioPactado.UseVisualStyleBackColor = True
        '
        'grid_PreciosPactados
        '
        Me.grid_PreciosPactados.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grid_PreciosPactados.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.CODIGO, Me.NOMBRE, Me.AADD, Me.PADEL, Me.CURSOS, Me.PT, Me.FORMADOR, Me.REGULARIZACION, Me.COMERCIAL})
        Me.grid_PreciosPactados.Location = New System.Drawing.Point(15, 33)
        Me.grid_PreciosPactados.Name = "grid_PreciosPactados"
        Me.grid_PreciosPactados.RowHeadersWidth = 51
        Me.grid_PreciosPactados.Size = New System.Drawing.Size(1079, 691)
        Me.grid_PreciosPactados.TabIndex = 34
        '
        'CODIGO
        '
        Me.CODIGO.HeaderText = "CÓDIGO"
        Me.CODIGO.Name = "CODIGO"
        Me.CODIGO.Width = 175
        '
        'NOMBRE
        '
        Me.NOMBRE.HeaderText = "NOMBRE"
        Me.NOMBRE.Name = "NOMBRE"
        Me.NOMBRE.Width = 300
        '
        'AADD
        '
        Me.AADD.HeaderText = "AADD"
        Me.AADD.Name = "AADD"
        Me.AADD.Width = 80
        '
        'PADEL
        '
        Me.PADEL.HeaderText = "PADEL"
        Me.PADEL.Name = "PADEL"
        Me.PADEL.Width = 80
        '
        'CURSOS
        '
        Me.CURSOS.HeaderText = "CURSOS"
        Me.CURSOS.Name = "CURSOS"
        Me.CURSOS.Width = 80
        '
        'PT
        '
        Me.PT.HeaderText = "PT"
        Me.PT.Name = "PT"
        Me.PT.Width = 80
        '
        'FORMADOR
        '
        Me.FORMADOR.HeaderText = "FORMADOR"
        Me.FORMADOR.Name = "FORMADOR"
        '
        'REGULARIZACION
        '
        Me.REGULARIZACION.HeaderText = "REGULARIZACION"
        Me.REGULARIZACION.Name = "REGULARIZACION"
        Me.REGULARIZACION.ReadOnly = True
        Me.REGULARIZACION.Width = 110
        '
        'COMERCIAL
        '
        Me.COMERCIAL.HeaderText = "COMERCIAL"
        Me.COMERCIAL.Name = "COMERCIAL"
        Me.COMERCIAL.Visible = False
        '
        'TabDiasTrabajados
        '
        Me.TabDiasTrabajados.Controls.Add(Me.cmd_VerDetalleDiasTrabajados)
        Me.TabDiasTrabajados.Controls.Add(Me.grid_DiasTrabajados)
        Me.TabDiasTrabajados.Location = New System.Drawing.Point(4, 22)
        Me.TabDiasTrabajados.Name = "TabDiasTrabajados"
        Me.TabDiasTrabajados.Size = New System.Drawing.Size(1160, 720)
        Me.TabDiasTrabajados.TabIndex = 3
        Me.TabDiasTrabajados.Text = "Días Trabajados"
        Me.TabDiasTrabajados.UseVisualStyleBackColor = True
        '
        'cmd_VerDetalleDiasTrabajados
        '
        Me.cmd_VerDetalleDiasTrabajados.Location = New System.Drawing.Point(674, 23)
        Me.cmd_VerDetalleDiasTrabajados.Name = "cmd_VerDetalleDiasTrabajados"
        Me.cmd_VerDetalleDiasTrabajados.Size = New System.Drawing.Size(75, 23)
        Me.cmd_VerDetalleDiasTrabajados.TabIndex = 36
        Me.cmd_VerDetalleDiasTrabajados.Text = "Ver Detalle"
        Me.cmd_VerDetalleDiasTrabajados.UseVisualStyleBackColor = True
        '
        'grid_DiasTrabajados
        '
        Me.grid_DiasTrabajados.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grid_DiasTrabajados.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn2, Me.DataGridViewTextBoxColumn6, Me.DataGridViewTextBoxColumn7})
        Me.grid_DiasTrabajados.Location = New System.Drawing.Point(23, 14)
        Me.grid_DiasTrabajados.Name = "grid_DiasTrabajados"
        Me.grid_DiasTrabajados.RowHeadersWidth = 51
        Me.grid_DiasTrabajados.Size = New System.Drawing.Size(629, 692)
        Me.grid_DiasTrabajados.TabIndex = 35
        '
        'DataGridViewTextBoxColumn2
        '
        DataGridViewCellStyle12.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopCenter
        Me.DataGridViewTextBoxColumn2.DefaultCellStyle = DataGridViewCellStyle12
        Me.DataGridViewTextBoxColumn2.HeaderText = "CODIGO"
        Me.DataGridViewTextBoxColumn2.MinimumWidth = 6
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.Width = 125
        '
        'DataGridViewTextBoxColumn6
        '
        DataGridViewCellStyle13.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopCenter
        Me.DataGridViewTextBoxColumn6.DefaultCellStyle = DataGridViewCellStyle13
        Me.DataGridViewTextBoxColumn6.HeaderText = "TRABAJADOR"
        Me.DataGridViewTextBoxColumn6.MinimumWidth = 6
        Me.DataGridViewTextBoxColumn6.Name = "DataGridViewTextBoxColumn6"
        Me.DataGridViewTextBoxColumn6.Width = 330
        '
        'DataGridViewTextBoxColumn7
        '
        DataGridViewCellStyle14.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopCenter
        Me.DataGridViewTextBoxColumn7.DefaultCellStyle = DataGridViewCellStyle14
        Me.DataGridViewTextBoxColumn7.HeaderText = "DÍAS"
        Me.DataGridViewTextBoxColumn7.MinimumWidth = 6
        Me.DataGridViewTextBoxColumn7.Name = "DataGridViewTextBoxColumn7"
        Me.DataGridViewTextBoxColumn7.Width = 60
        '
        'TabHExtraNocturnidad
        '
        Me.TabHExtraNocturnidad.Controls.Add(Me.cmd_DetalleHorasExtra)
        Me.TabHExtraNocturnidad.Controls.Add(Me.Grid_Extra)
        Me.TabHExtraNocturnidad.Location = New System.Drawing.Point(4, 22)
        Me.TabHExtraNocturnidad.Name = "TabHExtraNocturnidad"
        Me.TabHExtraNocturnidad.Padding = New System.Windows.Forms.Padding(3)
        Me.TabHExtraNocturnidad.Size = New System.Drawing.Size(1160, 720)
        Me.TabHExtraNocturnidad.TabIndex = 4
        Me.TabHExtraNocturnidad.Text = "Horas Extra"
        Me.TabHExtraNocturnidad.UseVisualStyleBackColor = True
        '
        'cmd_DetalleHorasExtra
        '
        Me.cmd_DetalleHorasExtra.Location = New System.Drawing.Point(1100, 23)
        Me.cmd_DetalleHorasExtra.Margin = New System.Windows.Forms.Padding(2)
        Me.cmd_DetalleHorasExtra.Name = "cmd_DetalleHorasExtra"
        Me.cmd_DetalleHorasExtra.Size = New System.Drawing.Size(56, 46)
        Me.cmd_DetalleHorasExtra.TabIndex = 36
        Me.cmd_DetalleHorasExtra.Text = "Ver Detalle"
        Me.cmd_DetalleHorasExtra.UseVisualStyleBackColor = True
        '
        'Grid_Extra
        '
        Me.Grid_Extra.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.Grid_Extra.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn1, Me.DataGridViewTextBoxColumn8, Me.CENTRO, Me.HORAS_EXTRA, Me.IMP_EXTRA, Me.COEFICIENTE, Me.CONCEPTOLIBRA})
        Me.Grid_Extra.Location = New System.Drawing.Point(3, 6)
        Me.Grid_Extra.Name = "Grid_Extra"
        Me.Grid_Extra.RowHeadersWidth = 51
        Me.Grid_Extra.Size = New System.Drawing.Size(1090, 708)
        Me.Grid_Extra.TabIndex = 35
        '
        'DataGridViewTextBoxColumn1
        '
        DataGridViewCellStyle15.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopCenter
        Me.DataGridViewTextBoxColumn1.DefaultCellStyle = DataGridViewCellStyle15
        Me.DataGridViewTextBoxColumn1.HeaderText = "CODIGO"
        Me.DataGridViewTextBoxColumn1.MinimumWidth = 6
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        '
        'DataGridViewTextBoxColumn8
        '
        DataGridViewCellStyle16.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopCenter
        Me.DataGridViewTextBoxColumn8.DefaultCellStyle = DataGridViewCellStyle16
        Me.DataGridViewTextBoxColumn8.HeaderText = "TRABAJADOR"
        Me.DataGridViewTextBoxColumn8.MinimumWidth = 6
        Me.DataGridViewTextBoxColumn8.Name = "DataGridViewTextBoxColumn8"
        Me.DataGridViewTextBoxColumn8.Width = 330
        '
        'CENTRO
        '
        DataGridViewCellStyle17.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopCenter
        Me.CENTRO.DefaultCellStyle = DataGridViewCellStyle17
        Me.CENTRO.HeaderText = "CENTRO"
        Me.CENTRO.MinimumWidth = 6
        Me.CENTRO.Name = "CENTRO"
        Me.CENTRO.Width = 200
        '
        'HORAS_EXTRA
        '
        Me.HORAS_EXTRA.HeaderText = "H. EXTRA"
        Me.HORAS_EXTRA.MinimumWidth = 6
        Me.HORAS_EXTRA.Name = "HORAS_EXTRA"
        Me.HORAS_EXTRA.Width = 90
        '
        'IMP_EXTRA
        '
        DataGridViewCellStyle18.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopCenter
        Me.IMP_EXTRA.DefaultCellStyle = DataGridViewCellStyle18
        Me.IMP_EXTRA.HeaderText = "IMP. EXTRA"
        Me.IMP_EXTRA.MinimumWidth = 6
        Me.IMP_EXTRA.Name = "IMP_EXTRA"
        Me.IMP_EXTRA.Width = 95
        '
        'COEFICIENTE
        '
        Me.COEFICIENTE.HeaderText = "COEFICIENTE"
        Me.COEFICIENTE.MinimumWidth = 6
        Me.COEFICIENTE.Name = "COEFICIENTE"
        Me.COEFICIENTE.ReadOnly = True
        Me.COEFICIENTE.Width = 95
        '
        'CONCEPTOLIBRA
        '
        Me.CONCEPTOLIBRA.HeaderText = "CONCEPTO LIBRA"
        Me.CONCEPTOLIBRA.Name = "CONCEPTOLIBRA"
        Me.CONCEPTOLIBRA.Width = 175
        '
        'TabHNocturnidad
        '
        Me.TabHNocturnidad.Controls.Add(Me.cmd_VerDetalleHNocturnidad)
        Me.TabHNocturnidad.Controls.Add(Me.Grid_Nocturnidad)
        Me.TabHNocturnidad.Location = New System.Drawing.Point(4, 22)
        Me.TabHNocturnidad.Name = "TabHNocturnidad"
        Me.TabHNocturnidad.Padding = New System.Windows.Forms.Padding(3)
        Me.TabHNocturnidad.Size = New System.Drawing.Size(1160, 720)
        Me.TabHNocturnidad.TabIndex = 5
        Me.TabHNocturnidad.Text = "Horas Nocturnidad"
        Me.TabHNocturnidad.UseVisualStyleBackColor = True
        '
        'cmd_VerDetalleHNocturnidad
        '
        Me.cmd_VerDetalleHNocturnidad.Location = New System.Drawing.Point(846, 28)
        Me.cmd_VerDetalleHNocturnidad.Name = "cmd_VerDetalleHNocturnidad"
        Me.cmd_VerDetalleHNocturnidad.Size = New System.Drawing.Size(120, 39)
        Me.cmd_VerDetalleHNocturnidad.TabIndex = 37
        Me.cmd_VerDetalleHNocturnidad.Text = "Ver Detalle "
        Me.cmd_VerDetalleHNocturnidad.UseVisualStyleBackColor = True
        '
        'Grid_Nocturnidad
        '
        Me.Grid_Nocturnidad.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.Grid_Nocturnidad.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn9, Me.DataGridViewTextBoxColumn10, Me.DataGridViewTextBoxColumn12})
        Me.Grid_Nocturnidad.Location = New System.Drawing.Point(36, 17)
        Me.Grid_Nocturnidad.Name = "Grid_Nocturnidad"
        Me.Grid_Nocturnidad.RowHeadersWidth = 51
        Me.Grid_Nocturnidad.Size = New System.Drawing.Size(786, 697)
        Me.Grid_Nocturnidad.TabIndex = 36
        '
        'DataGridViewTextBoxColumn9
        '
        DataGridViewCellStyle19.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopCenter
        Me.DataGridViewTextBoxColumn9.DefaultCellStyle = DataGridViewCellStyle19
        Me.DataGridViewTextBoxColumn9.HeaderText = "CODIGO"
        Me.DataGridViewTextBoxColumn9.MinimumWidth = 6
        Me.DataGridViewTextBoxColumn9.Name = "DataGridViewTextBoxColumn9"
        Me.DataGridViewTextBoxColumn9.Width = 125
        '
        'DataGridViewTextBoxColumn10
        '
        DataGridViewCellStyle20.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopCenter
        Me.DataGridViewTextBoxColumn10.DefaultCellStyle = DataGridViewCellStyle20
        Me.DataGridViewTextBoxColumn10.HeaderText = "TRABAJADOR"
        Me.DataGridViewTextBoxColumn10.MinimumWidth = 6
        Me.DataGridViewTextBoxColumn10.Name = "DataGridViewTextBoxColumn10"
        Me.DataGridViewTextBoxColumn10.Width = 330
        '
        'DataGridViewTextBoxColumn12
        '
        Me.DataGridViewTextBoxColumn12.HeaderText = "HORAS"
        Me.DataGridViewTextBoxColumn12.MinimumWidth = 6
        Me.DataGridViewTextBoxColumn12.Name = "DataGridViewTextBoxColumn12"
        Me.DataGridViewTextBoxColumn12.Width = 90
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.gridFestivos)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(1160, 720)
        Me.TabPage1.TabIndex = 6
        Me.TabPage1.Text = "H. Festivos"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'gridFestivos
        '
        Me.gridFestivos.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.gridFestivos.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn11, Me.DataGridViewTextBoxColumn13, Me.DataGridViewTextBoxColumn14, Me.PRECIO_HORA, Me.PLUS_FESTIVO, Me.HORA_EXTRA_FESTIVA, Me.COEFICIENTE_EXT})
        Me.gridFestivos.Location = New System.Drawing.Point(6, 6)
        Me.gridFestivos.Name = "gridFestivos"
        Me.gridFestivos.RowHeadersWidth = 51
        Me.gridFestivos.Size = New System.Drawing.Size(1062, 696)
        Me.gridFestivos.TabIndex = 37
        '
        'DataGridViewTextBoxColumn11
        '
        DataGridViewCellStyle21.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopCenter
        Me.DataGridViewTextBoxColumn11.DefaultCellStyle = DataGridViewCellStyle21
        Me.DataGridViewTextBoxColumn11.HeaderText = "CODIGO"
        Me.DataGridViewTextBoxColumn11.MinimumWidth = 6
        Me.DataGridViewTextBoxColumn11.Name = "DataGridViewTextBoxColumn11"
        Me.DataGridViewTextBoxColumn11.Width = 125
        '
        'DataGridViewTextBoxColumn13
        '
        DataGridViewCellStyle22.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopCenter
        Me.DataGridViewTextBoxColumn13.DefaultCellStyle = DataGridViewCellStyle22
        Me.DataGridViewTextBoxColumn13.HeaderText = "TRABAJADOR"
        Me.DataGridViewTextBoxColumn13.MinimumWidth = 6
        Me.DataGridViewTextBoxColumn13.Name = "DataGridViewTextBoxColumn13"
        Me.DataGridViewTextBoxColumn13.Width = 330
        '
        'DataGridViewTextBoxColumn14
        '
        Me.DataGridViewTextBoxColumn14.HeaderText = "HORAS FESTIVO"
        Me.DataGridViewTextBoxColumn14.MinimumWidth = 6
        Me.DataGridViewTextBoxColumn14.Name = "DataGridViewTextBoxColumn14"
        Me.DataGridViewTextBoxColumn14.Width = 90
        '
        'PRECIO_HORA
        '
        Me.PRECIO_HORA.HeaderText = "PRECIO HORA"
        Me.PRECIO_HORA.MinimumWidth = 6
        Me.PRECIO_HORA.Name = "PRECIO_HORA"
        Me.PRECIO_HORA.Width = 125
        '
        'PLUS_FESTIVO
        '
        Me.PLUS_FESTIVO.HeaderText = "PLUS_FESTIVO"
        Me.PLUS_FESTIVO.MinimumWidth = 6
        Me.PLUS_FESTIVO.Name = "PLUS_FESTIVO"
        Me.PLUS_FESTIVO.Width = 125
        '
        'HORA_EXTRA_FESTIVA
        '
        Me.HORA_EXTRA_FESTIVA.HeaderText = "HORA EXTRA FESTIVA"
        Me.HORA_EXTRA_FESTIVA.Name = "HORA_EXTRA_FESTIVA"
        '
        'COEFICIENTE_EXT
        '
        Me.COEFICIENTE_EXT.HeaderText = "COEFICIENTE"
        Me.COEFICIENTE_EXT.MinimumWidth = 6
        Me.COEFICIENTE_EXT.Name = "COEFICIENTE_EXT"
        Me.COEFICIENTE_EXT.Width = 125
        '
        'cmd_Vacaciones
        '
        Me.cmd_Vacaciones.Location = New System.Drawing.Point(1189, 535)
        Me.cmd_Vacaciones.Name = "cmd_Vacaciones"
        Me.cmd_Vacaciones.Size = New System.Drawing.Size(94, 36)
        Me.cmd_Vacaciones.TabIndex = 40
        Me.cmd_Vacaciones.Text = "Vacaciones"
        Me.cmd_Vacaciones.UseVisualStyleBackColor = True
        Me.cmd_Vacaciones.Visible = False
        '
        'cbo_Grupo
        '
        Me.cbo_Grupo.FormattingEnabled = True
        Me.cbo_Grupo.Location = New System.Drawing.Point(848, 39)
        Me.cbo_Grupo.Name = "cbo_Grupo"
        Me.cbo_Grupo.Size = New System.Drawing.Size(192, 21)
        Me.cbo_Grupo.TabIndex = 41
        Me.cbo_Grupo.Visible = False
        '
        'cbo_Anho
        '
        Me.cbo_Anho.FormattingEnabled = True
        Me.cbo_Anho.Location = New System.Drawing.Point(373, 33)
        Me.cbo_Anho.Name = "cbo_Anho"
        Me.cbo_Anho.Size = New System.Drawing.Size(163, 21)
        Me.cbo_Anho.TabIndex = 42
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(337, 39)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(29, 13)
        Me.Label2.TabIndex = 43
        Me.Label2.Text = "Año:"
        '
        'cmd_GastosDesplazamiento
        '
        Me.cmd_GastosDesplazamiento.Location = New System.Drawing.Point(1189, 414)
        Me.cmd_GastosDesplazamiento.Name = "cmd_GastosDesplazamiento"
        Me.cmd_GastosDesplazamiento.Size = New System.Drawing.Size(94, 50)
        Me.cmd_GastosDesplazamiento.TabIndex = 44
        Me.cmd_GastosDesplazamiento.Text = "Gastos Desplazamiento Todos"
        Me.cmd_GastosDesplazamiento.UseVisualStyleBackColor = True
        Me.cmd_GastosDesplazamiento.Visible = False
        '
        'cmd_Variables
        '
        Me.cmd_Variables.Location = New System.Drawing.Point(1189, 246)
        Me.cmd_Variables.Name = "cmd_Variables"
        Me.cmd_Variables.Size = New System.Drawing.Size(94, 36)
        Me.cmd_Variables.TabIndex = 45
        Me.cmd_Variables.Text = "Variables"
        Me.cmd_Variables.UseVisualStyleBackColor = True
        Me.cmd_Variables.Visible = False
        '
        'cmd_PlusFestivo
        '
        Me.cmd_PlusFestivo.Location = New System.Drawing.Point(1189, 372)
        Me.cmd_PlusFestivo.Name = "cmd_PlusFestivo"
        Me.cmd_PlusFestivo.Size = New System.Drawing.Size(94, 36)
        Me.cmd_PlusFestivo.TabIndex = 46
        Me.cmd_PlusFestivo.Text = "Plus Festivo"
        Me.cmd_PlusFestivo.UseVisualStyleBackColor = True
        Me.cmd_PlusFestivo.Visible = False
        '
        'cmd_PorcJorn
        '
        Me.cmd_PorcJorn.Location = New System.Drawing.Point(1189, 330)
        Me.cmd_PorcJorn.Name = "cmd_PorcJorn"
        Me.cmd_PorcJorn.Size = New System.Drawing.Size(94, 36)
        Me.cmd_PorcJorn.TabIndex = 47
        Me.cmd_PorcJorn.Text = "Porcentaje Jornada"
        Me.cmd_PorcJorn.UseVisualStyleBackColor = True
        Me.cmd_PorcJorn.Visible = False
        '
        'cmd_Pactados
        '
        Me.cmd_Pactados.Location = New System.Drawing.Point(1189, 288)
        Me.cmd_Pactados.Name = "cmd_Pactados"
        Me.cmd_Pactados.Size = New System.Drawing.Size(94, 36)
        Me.cmd_Pactados.TabIndex = 48
        Me.cmd_Pactados.Text = "Pactados"
        Me.cmd_Pactados.UseVisualStyleBackColor = True
        Me.cmd_Pactados.Visible = False
        '
        'cmd_Nominas
        '
        Me.cmd_Nominas.Location = New System.Drawing.Point(1189, 470)
        Me.cmd_Nominas.Name = "cmd_Nominas"
        Me.cmd_Nominas.Size = New System.Drawing.Size(94, 36)
        Me.cmd_Nominas.TabIndex = 49
        Me.cmd_Nominas.Text = "Ficheros Nóminas"
        Me.cmd_Nominas.UseVisualStyleBackColor = True
        Me.cmd_Nominas.Visible = False
        '
        'Trabajadores
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1289, 749)
        Me.Controls.Add(Me.cmd_Nominas)
        Me.Controls.Add(Me.cmd_Pactados)
        Me.Controls.Add(Me.cmd_PorcJorn)
        Me.Controls.Add(Me.cmd_PlusFestivo)
        Me.Controls.Add(Me.cmd_Variables)
        Me.Controls.Add(Me.cmd_GastosDesplazamiento)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cbo_Anho)
        Me.Controls.Add(Me.cbo_Grupo)
        Me.Controls.Add(Me.cmd_Vacaciones)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.cmd_ActualizardeGestor)
        Me.Controls.Add(Me.version)
        Me.Controls.Add(Me.cbo_Mes)
        Me.Controls.Add(Me.cmd_Enviar)
        Me.Controls.Add(Me.cmd_Actualizar)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cbo_Instalacion)
        Me.Name = "Trabajadores"
        Me.Text = "Horas Trabajadores"
        Me.TabControl1.ResumeLayout(False)
        Me.TabEnvioUnico.ResumeLayout(False)
        Me.TabEnvioUnico.PerformLayout()
        CType(Me.Grid_Datos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPreciosPactados.ResumeLayout(False)
        CType(Me.grid_PreciosPactados, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabDiasTrabajados.ResumeLayout(False)
        CType(Me.grid_DiasTrabajados, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabHExtraNocturnidad.ResumeLayout(False)
        CType(Me.Grid_Extra, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabHNocturnidad.ResumeLayout(False)
        CType(Me.Grid_Nocturnidad, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage1.ResumeLayout(False)
        CType(Me.gridFestivos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
