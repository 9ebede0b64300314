<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DetalleDiasTrabajados
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.grid_DiasTrabajados = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DIAS_TRABAJADOS = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.grid_DiasTrabajados, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'grid_DiasTrabajados
        '
        Me.grid_DiasTrabajados.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grid_DiasTrabajados.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn2, Me.DIAS_TRABAJADOS})
        Me.grid_DiasTrabajados.Location = New System.Drawing.Point(12, 12)
        Me.grid_DiasTrabajados.Name = "grid_DiasTrabajados"
        Me.grid_DiasTrabajados.Size = New System.Drawing.Size(495, 518)
        Me.grid_DiasTrabajados.TabIndex = 38
        '
        'DataGridViewTextBoxColumn2
        '
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopCenter
        Me.DataGridViewTextBoxColumn2.DefaultCellStyle = DataGridViewCellStyle3
        Me.DataGridViewTextBoxColumn2.HeaderText = "FECHA"
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.Width = 150
        '
        'DIAS_TRABAJADOS
        '
        Me.DIAS_TRABAJADOS.HeaderText = "DIAS_TRABAJADOS"
        Me.DIAS_TRABAJADOS.Name = "DIAS_TRABAJADOS"
        Me.DIAS_TRABAJADOS.Width = 150
        '
        'DetalleDiasTrabajados
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(530, 555)
        Me.Controls.Add(Me.grid_DiasTrabajados)
        Me.Name = "DetalleDiasTrabajados"
        Me.Text = "Detalle días Trabajados"
        CType(Me.grid_DiasTrabajados, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents grid_DiasTrabajados As DataGridView
    Friend WithEvents DataGridViewTextBoxColumn2 As DataGridViewTextBoxColumn
    Friend WithEvents DIAS_TRABAJADOS As DataGridViewTextBoxColumn
End Class
