<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fMain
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fMain))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.TextBoxRutaArchivoConfiguracion = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.TextBoxRutaEjecutable = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TextBoxNombrePerfil = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TextBoxRutaInstalacionEjecutable = New System.Windows.Forms.TextBox()
        Me.TextBoxRutaCarpetaSinProcesar = New System.Windows.Forms.TextBox()
        Me.TextBoxRuataDirectorioPerfil = New System.Windows.Forms.TextBox()
        Me.TextBoxEscanerSeleccionado = New System.Windows.Forms.TextBox()
        Me.TextBoxDigiIdentidadInstalado = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(172, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(257, 24)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Resumen Instalación Perfil"
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.GradientActiveCaption
        Me.Panel1.Controls.Add(Me.TextBoxRutaArchivoConfiguracion)
        Me.Panel1.Controls.Add(Me.Label9)
        Me.Panel1.Controls.Add(Me.TextBoxRutaEjecutable)
        Me.Panel1.Controls.Add(Me.Label8)
        Me.Panel1.Controls.Add(Me.TextBoxNombrePerfil)
        Me.Panel1.Controls.Add(Me.Label7)
        Me.Panel1.Controls.Add(Me.TextBoxRutaInstalacionEjecutable)
        Me.Panel1.Controls.Add(Me.TextBoxRutaCarpetaSinProcesar)
        Me.Panel1.Controls.Add(Me.TextBoxRuataDirectorioPerfil)
        Me.Panel1.Controls.Add(Me.TextBoxEscanerSeleccionado)
        Me.Panel1.Controls.Add(Me.TextBoxDigiIdentidadInstalado)
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Location = New System.Drawing.Point(12, 68)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(638, 242)
        Me.Panel1.TabIndex = 1
        '
        'TextBoxRutaArchivoConfiguracion
        '
        Me.TextBoxRutaArchivoConfiguracion.Location = New System.Drawing.Point(259, 119)
        Me.TextBoxRutaArchivoConfiguracion.Name = "TextBoxRutaArchivoConfiguracion"
        Me.TextBoxRutaArchivoConfiguracion.ReadOnly = True
        Me.TextBoxRutaArchivoConfiguracion.Size = New System.Drawing.Size(361, 20)
        Me.TextBoxRutaArchivoConfiguracion.TabIndex = 15
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(15, 120)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(189, 16)
        Me.Label9.TabIndex = 14
        Me.Label9.Text = "Ruta Archivo de configuración:"
        '
        'TextBoxRutaEjecutable
        '
        Me.TextBoxRutaEjecutable.Location = New System.Drawing.Point(259, 198)
        Me.TextBoxRutaEjecutable.Name = "TextBoxRutaEjecutable"
        Me.TextBoxRutaEjecutable.ReadOnly = True
        Me.TextBoxRutaEjecutable.Size = New System.Drawing.Size(361, 20)
        Me.TextBoxRutaEjecutable.TabIndex = 13
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(15, 199)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(127, 16)
        Me.Label8.TabIndex = 12
        Me.Label8.Text = "Ruta del ejecutable:"
        '
        'TextBoxNombrePerfil
        '
        Me.TextBoxNombrePerfil.Location = New System.Drawing.Point(259, 12)
        Me.TextBoxNombrePerfil.Name = "TextBoxNombrePerfil"
        Me.TextBoxNombrePerfil.ReadOnly = True
        Me.TextBoxNombrePerfil.Size = New System.Drawing.Size(361, 20)
        Me.TextBoxNombrePerfil.TabIndex = 11
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(15, 13)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(60, 16)
        Me.Label7.TabIndex = 10
        Me.Label7.Text = "Nombre:"
        '
        'TextBoxRutaInstalacionEjecutable
        '
        Me.TextBoxRutaInstalacionEjecutable.Location = New System.Drawing.Point(259, 171)
        Me.TextBoxRutaInstalacionEjecutable.Name = "TextBoxRutaInstalacionEjecutable"
        Me.TextBoxRutaInstalacionEjecutable.ReadOnly = True
        Me.TextBoxRutaInstalacionEjecutable.Size = New System.Drawing.Size(361, 20)
        Me.TextBoxRutaInstalacionEjecutable.TabIndex = 9
        '
        'TextBoxRutaCarpetaSinProcesar
        '
        Me.TextBoxRutaCarpetaSinProcesar.Location = New System.Drawing.Point(259, 145)
        Me.TextBoxRutaCarpetaSinProcesar.Name = "TextBoxRutaCarpetaSinProcesar"
        Me.TextBoxRutaCarpetaSinProcesar.ReadOnly = True
        Me.TextBoxRutaCarpetaSinProcesar.Size = New System.Drawing.Size(361, 20)
        Me.TextBoxRutaCarpetaSinProcesar.TabIndex = 8
        '
        'TextBoxRuataDirectorioPerfil
        '
        Me.TextBoxRuataDirectorioPerfil.Location = New System.Drawing.Point(259, 91)
        Me.TextBoxRuataDirectorioPerfil.Name = "TextBoxRuataDirectorioPerfil"
        Me.TextBoxRuataDirectorioPerfil.ReadOnly = True
        Me.TextBoxRuataDirectorioPerfil.Size = New System.Drawing.Size(361, 20)
        Me.TextBoxRuataDirectorioPerfil.TabIndex = 7
        '
        'TextBoxEscanerSeleccionado
        '
        Me.TextBoxEscanerSeleccionado.Location = New System.Drawing.Point(259, 65)
        Me.TextBoxEscanerSeleccionado.Name = "TextBoxEscanerSeleccionado"
        Me.TextBoxEscanerSeleccionado.ReadOnly = True
        Me.TextBoxEscanerSeleccionado.Size = New System.Drawing.Size(361, 20)
        Me.TextBoxEscanerSeleccionado.TabIndex = 6
        '
        'TextBoxDigiIdentidadInstalado
        '
        Me.TextBoxDigiIdentidadInstalado.Location = New System.Drawing.Point(259, 39)
        Me.TextBoxDigiIdentidadInstalado.Name = "TextBoxDigiIdentidadInstalado"
        Me.TextBoxDigiIdentidadInstalado.ReadOnly = True
        Me.TextBoxDigiIdentidadInstalado.Size = New System.Drawing.Size(361, 20)
        Me.TextBoxDigiIdentidadInstalado.TabIndex = 5
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(15, 92)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(240, 16)
        Me.Label6.TabIndex = 4
        Me.Label6.Text = "Ruta Directorio de instalacion del perfil:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(15, 172)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(172, 16)
        Me.Label5.TabIndex = 3
        Me.Label5.Text = "Ruta instalacion ejecutable:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(15, 146)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(175, 16)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "Ruta carpeta ""SinProcesar"":"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(15, 66)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(146, 16)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "Escaner seleccionado:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(15, 40)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(149, 16)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "DigiIdentidad instalado:"
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.SystemColors.GradientActiveCaption
        Me.Panel2.Controls.Add(Me.Label1)
        Me.Panel2.Location = New System.Drawing.Point(30, 12)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(602, 50)
        Me.Panel2.TabIndex = 2
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.SystemColors.GradientActiveCaption
        Me.Panel3.Controls.Add(Me.Button1)
        Me.Panel3.Location = New System.Drawing.Point(12, 316)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(638, 79)
        Me.Panel3.TabIndex = 3
        '
        'Button1
        '
        Me.Button1.BackColor = System.Drawing.Color.Silver
        Me.Button1.FlatAppearance.BorderSize = 3
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(18, 16)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(602, 47)
        Me.Button1.TabIndex = 4
        Me.Button1.Text = "Pulsa para continuar!"
        Me.Button1.UseVisualStyleBackColor = False
        '
        'fMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.SteelBlue
        Me.ClientSize = New System.Drawing.Size(662, 414)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Resumen instalación Perfil Lorvivex DigiIdentidad"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents TextBoxRutaEjecutable As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents TextBoxNombrePerfil As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TextBoxRutaInstalacionEjecutable As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxRutaCarpetaSinProcesar As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxRuataDirectorioPerfil As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxEscanerSeleccionado As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxDigiIdentidadInstalado As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents TextBoxRutaArchivoConfiguracion As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label

End Class
