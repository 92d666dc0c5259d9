<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Planificador
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Planificador))
    Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
    Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
    Me.MostrarToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
    Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
    Me.BuscarActualizacionesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
    Me.IniciarTeamViewerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
    Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
    Me.IniciarToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
    Me.PararToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
    Me.SalirToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
    Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
    Me.Label1 = New System.Windows.Forms.Label()
    Me.NumericUpDown1 = New System.Windows.Forms.NumericUpDown()
    Me.lblUnidadTiempo = New System.Windows.Forms.Label()
    Me.lbMensajes = New System.Windows.Forms.ListBox()
    Me.ContextMenuStrip1.SuspendLayout()
    CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'NotifyIcon1
    '
    Me.NotifyIcon1.ContextMenuStrip = Me.ContextMenuStrip1
    Me.NotifyIcon1.Icon = CType(resources.GetObject("NotifyIcon1.Icon"), System.Drawing.Icon)
    Me.NotifyIcon1.Text = "Planificador de actualizaciones de Lorvivex"
    Me.NotifyIcon1.Visible = True
    '
    'ContextMenuStrip1
    '
    Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MostrarToolStripMenuItem, Me.ToolStripSeparator1, Me.BuscarActualizacionesToolStripMenuItem, Me.IniciarTeamViewerToolStripMenuItem, Me.ToolStripSeparator2, Me.IniciarToolStripMenuItem, Me.PararToolStripMenuItem, Me.SalirToolStripMenuItem})
    Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
    Me.ContextMenuStrip1.Size = New System.Drawing.Size(193, 148)
    '
    'MostrarToolStripMenuItem
    '
    Me.MostrarToolStripMenuItem.Name = "MostrarToolStripMenuItem"
    Me.MostrarToolStripMenuItem.Size = New System.Drawing.Size(192, 22)
    Me.MostrarToolStripMenuItem.Text = "Mostrar"
    '
    'ToolStripSeparator1
    '
    Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
    Me.ToolStripSeparator1.Size = New System.Drawing.Size(189, 6)
    '
    'BuscarActualizacionesToolStripMenuItem
    '
    Me.BuscarActualizacionesToolStripMenuItem.Name = "BuscarActualizacionesToolStripMenuItem"
    Me.BuscarActualizacionesToolStripMenuItem.Size = New System.Drawing.Size(192, 22)
    Me.BuscarActualizacionesToolStripMenuItem.Text = "Buscar actualizaciones"
    '
    'IniciarTeamViewerToolStripMenuItem
    '
    Me.IniciarTeamViewerToolStripMenuItem.Name = "IniciarTeamViewerToolStripMenuItem"
    Me.IniciarTeamViewerToolStripMenuItem.Size = New System.Drawing.Size(192, 22)
    Me.IniciarTeamViewerToolStripMenuItem.Text = "Iniciar TeamViewer"
    '
    'ToolStripSeparator2
    '
    Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
    Me.ToolStripSeparator2.Size = New System.Drawing.Size(189, 6)
    '
    'IniciarToolStripMenuItem
    '
    Me.IniciarToolStripMenuItem.Name = "IniciarToolStripMenuItem"
    Me.IniciarToolStripMenuItem.Size = New System.Drawing.Size(192, 22)
    Me.IniciarToolStripMenuItem.Text = "Iniciar"
    '
    'PararToolStripMenuItem
    '
    Me.PararToolStripMenuItem.Name = "PararToolStripMenuItem"
    Me.PararToolStripMenuItem.Size = New System.Drawing.Size(192, 22)
    Me.PararToolStripMenuItem.Text = "Parar"
    '
    'SalirToolStripMenuItem
    '
    Me.SalirToolStripMenuItem.Name = "SalirToolStripMenuItem"
    Me.SalirToolStripMenuItem.Size = New System.Drawing.Size(192, 22)
    Me.SalirToolStripMenuItem.Text = "Salir"
    '
    'Timer1
    '
    '
    'Label1
    '
    Me.Label1.AutoSize = True
    Me.Label1.Location = New System.Drawing.Point(12, 20)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(105, 13)
    Me.Label1.TabIndex = 5
    Me.Label1.Text = "Ejecutar tareas cada"
    '
    'NumericUpDown1
    '
    Me.NumericUpDown1.Location = New System.Drawing.Point(117, 18)
    Me.NumericUpDown1.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
    Me.NumericUpDown1.Name = "NumericUpDown1"
    Me.NumericUpDown1.Size = New System.Drawing.Size(58, 20)
    Me.NumericUpDown1.TabIndex = 6
    Me.NumericUpDown1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
    Me.NumericUpDown1.Value = New Decimal(New Integer() {1, 0, 0, 0})
    '
    'lblUnidadTiempo
    '
    Me.lblUnidadTiempo.AutoSize = True
    Me.lblUnidadTiempo.Location = New System.Drawing.Point(175, 20)
    Me.lblUnidadTiempo.Name = "lblUnidadTiempo"
    Me.lblUnidadTiempo.Size = New System.Drawing.Size(44, 13)
    Me.lblUnidadTiempo.TabIndex = 7
    Me.lblUnidadTiempo.Text = "Minutos"
    '
    'lbMensajes
    '
    Me.lbMensajes.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.lbMensajes.FormattingEnabled = True
    Me.lbMensajes.Location = New System.Drawing.Point(12, 59)
    Me.lbMensajes.Name = "lbMensajes"
    Me.lbMensajes.Size = New System.Drawing.Size(585, 277)
    Me.lbMensajes.TabIndex = 8
    '
    'Planificador
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(609, 362)
    Me.Controls.Add(Me.lbMensajes)
    Me.Controls.Add(Me.lblUnidadTiempo)
    Me.Controls.Add(Me.NumericUpDown1)
    Me.Controls.Add(Me.Label1)
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "Planificador"
    Me.Text = "Planificar búsqueda de actualizaciones"
    Me.ContextMenuStrip1.ResumeLayout(False)
    CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
  Friend WithEvents Timer1 As System.Windows.Forms.Timer
  Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
  Friend WithEvents IniciarToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents PararToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents SalirToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents MostrarToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents Label1 As System.Windows.Forms.Label
  Friend WithEvents NumericUpDown1 As System.Windows.Forms.NumericUpDown
  Friend WithEvents lblUnidadTiempo As System.Windows.Forms.Label
  Friend WithEvents lbMensajes As System.Windows.Forms.ListBox
  Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents BuscarActualizacionesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents IniciarTeamViewerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator

End Class
