Partial Class FormFirmware
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private WithEvents P_Archivo As System.Windows.Forms.Panel
    Private WithEvents P_Botones As System.Windows.Forms.Panel
    Private WithEvents P_Button2 As System.Windows.Forms.Panel
    Private WithEvents P_Button1 As System.Windows.Forms.Panel
    Private WithEvents L_FwNombre As System.Windows.Forms.Label
    Private WithEvents L_FwDescripcion As System.Windows.Forms.Label
    Private WithEvents TB_FwDescripcion As System.Windows.Forms.TextBox
    Private WithEvents L_HwVersion As System.Windows.Forms.Label
    Private WithEvents TB_FwVersion As System.Windows.Forms.TextBox
    Private WithEvents TB_FwNombre As System.Windows.Forms.TextBox
    Private WithEvents L_FwVersion As System.Windows.Forms.Label
    Private WithEvents GB_Firmware As System.Windows.Forms.GroupBox
    Private WithEvents GB_Hardware As System.Windows.Forms.GroupBox
    Private WithEvents TB_HwNombre As System.Windows.Forms.TextBox
    Private WithEvents L_HwNombre As System.Windows.Forms.Label
    Private WithEvents TB_HwVersion As System.Windows.Forms.TextBox
    Private WithEvents B_Cerrar As System.Windows.Forms.Button
    Private WithEvents TB_FwIdioma As System.Windows.Forms.TextBox
    Private WithEvents L_FwIdioma As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FormFirmware))
        Me.P_Archivo = New System.Windows.Forms.Panel()
        Me.GB_Hardware = New System.Windows.Forms.GroupBox()
        Me.TB_HwVersion = New System.Windows.Forms.TextBox()
        Me.L_HwNombre = New System.Windows.Forms.Label()
        Me.L_HwVersion = New System.Windows.Forms.Label()
        Me.TB_HwNombre = New System.Windows.Forms.TextBox()
        Me.GB_Firmware = New System.Windows.Forms.GroupBox()
        Me.L_FwVersion = New System.Windows.Forms.Label()
        Me.L_FwNombre = New System.Windows.Forms.Label()
        Me.L_FwDescripcion = New System.Windows.Forms.Label()
        Me.TB_FwVersion = New System.Windows.Forms.TextBox()
        Me.TB_FwNombre = New System.Windows.Forms.TextBox()
        Me.TB_FwDescripcion = New System.Windows.Forms.TextBox()
        Me.P_Botones = New System.Windows.Forms.Panel()
        Me.P_Button2 = New System.Windows.Forms.Panel()
        Me.P_Button1 = New System.Windows.Forms.Panel()
        Me.B_Cerrar = New System.Windows.Forms.Button()
        Me.TB_FwIdioma = New System.Windows.Forms.TextBox()
        Me.L_FwIdioma = New System.Windows.Forms.Label()
        Me.P_Archivo.SuspendLayout()
        Me.GB_Hardware.SuspendLayout()
        Me.GB_Firmware.SuspendLayout()
        Me.P_Botones.SuspendLayout()
        Me.SuspendLayout()
        '
        'P_Archivo
        '
        Me.P_Archivo.Controls.Add(Me.GB_Hardware)
        Me.P_Archivo.Controls.Add(Me.GB_Firmware)
        Me.P_Archivo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.P_Archivo.Location = New System.Drawing.Point(0, 0)
        Me.P_Archivo.Name = "P_Archivo"
        Me.P_Archivo.Size = New System.Drawing.Size(402, 312)
        Me.P_Archivo.TabIndex = 1
        '
        'GB_Hardware
        '
        Me.GB_Hardware.Controls.Add(Me.TB_HwVersion)
        Me.GB_Hardware.Controls.Add(Me.L_HwNombre)
        Me.GB_Hardware.Controls.Add(Me.L_HwVersion)
        Me.GB_Hardware.Controls.Add(Me.TB_HwNombre)
        Me.GB_Hardware.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GB_Hardware.Location = New System.Drawing.Point(8, 232)
        Me.GB_Hardware.Name = "GB_Hardware"
        Me.GB_Hardware.Size = New System.Drawing.Size(386, 70)
        Me.GB_Hardware.TabIndex = 1
        Me.GB_Hardware.TabStop = False
        Me.GB_Hardware.Text = "Hardware"
        '
        'TB_HwVersion
        '
        Me.TB_HwVersion.BackColor = System.Drawing.Color.White
        Me.TB_HwVersion.Location = New System.Drawing.Point(104, 40)
        Me.TB_HwVersion.Name = "TB_HwVersion"
        Me.TB_HwVersion.ReadOnly = True
        Me.TB_HwVersion.Size = New System.Drawing.Size(272, 20)
        Me.TB_HwVersion.TabIndex = 3
        Me.TB_HwVersion.TabStop = False
        Me.TB_HwVersion.Text = ""
        '
        'L_HwNombre
        '
        Me.L_HwNombre.ForeColor = System.Drawing.Color.SteelBlue
        Me.L_HwNombre.Location = New System.Drawing.Point(16, 22)
        Me.L_HwNombre.Name = "L_HwNombre"
        Me.L_HwNombre.Size = New System.Drawing.Size(80, 16)
        Me.L_HwNombre.TabIndex = 0
        Me.L_HwNombre.Text = "Nombre:"
        '
        'L_HwVersion
        '
        Me.L_HwVersion.ForeColor = System.Drawing.Color.SteelBlue
        Me.L_HwVersion.Location = New System.Drawing.Point(16, 42)
        Me.L_HwVersion.Name = "L_HwVersion"
        Me.L_HwVersion.Size = New System.Drawing.Size(80, 16)
        Me.L_HwVersion.TabIndex = 2
        Me.L_HwVersion.Text = "Versión:"
        '
        'TB_HwNombre
        '
        Me.TB_HwNombre.BackColor = System.Drawing.Color.White
        Me.TB_HwNombre.Location = New System.Drawing.Point(104, 16)
        Me.TB_HwNombre.Name = "TB_HwNombre"
        Me.TB_HwNombre.ReadOnly = True
        Me.TB_HwNombre.Size = New System.Drawing.Size(272, 20)
        Me.TB_HwNombre.TabIndex = 1
        Me.TB_HwNombre.TabStop = False
        Me.TB_HwNombre.Text = ""
        '
        'GB_Firmware
        '
        Me.GB_Firmware.Controls.Add(Me.L_FwIdioma)
        Me.GB_Firmware.Controls.Add(Me.TB_FwIdioma)
        Me.GB_Firmware.Controls.Add(Me.L_FwVersion)
        Me.GB_Firmware.Controls.Add(Me.L_FwNombre)
        Me.GB_Firmware.Controls.Add(Me.L_FwDescripcion)
        Me.GB_Firmware.Controls.Add(Me.TB_FwVersion)
        Me.GB_Firmware.Controls.Add(Me.TB_FwNombre)
        Me.GB_Firmware.Controls.Add(Me.TB_FwDescripcion)
        Me.GB_Firmware.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GB_Firmware.Location = New System.Drawing.Point(8, 8)
        Me.GB_Firmware.Name = "GB_Firmware"
        Me.GB_Firmware.Size = New System.Drawing.Size(386, 216)
        Me.GB_Firmware.TabIndex = 0
        Me.GB_Firmware.TabStop = False
        Me.GB_Firmware.Text = "Firmware"
        '
        'L_FwVersion
        '
        Me.L_FwVersion.ForeColor = System.Drawing.Color.SteelBlue
        Me.L_FwVersion.Location = New System.Drawing.Point(16, 46)
        Me.L_FwVersion.Name = "L_FwVersion"
        Me.L_FwVersion.Size = New System.Drawing.Size(80, 16)
        Me.L_FwVersion.TabIndex = 2
        Me.L_FwVersion.Text = "Versión:"
        '
        'L_FwNombre
        '
        Me.L_FwNombre.ForeColor = System.Drawing.Color.SteelBlue
        Me.L_FwNombre.Location = New System.Drawing.Point(16, 22)
        Me.L_FwNombre.Name = "L_FwNombre"
        Me.L_FwNombre.Size = New System.Drawing.Size(80, 16)
        Me.L_FwNombre.TabIndex = 0
        Me.L_FwNombre.Text = "Nombre:"
        '
        'L_FwDescripcion
        '
        Me.L_FwDescripcion.ForeColor = System.Drawing.Color.SteelBlue
        Me.L_FwDescripcion.Location = New System.Drawing.Point(16, 94)
        Me.L_FwDescripcion.Name = "L_FwDescripcion"
        Me.L_FwDescripcion.Size = New System.Drawing.Size(80, 16)
        Me.L_FwDescripcion.TabIndex = 6
        Me.L_FwDescripcion.Text = "Descripción:"
        '
        'TB_FwVersion
        '
        Me.TB_FwVersion.BackColor = System.Drawing.Color.White
        Me.TB_FwVersion.Location = New System.Drawing.Point(104, 44)
        Me.TB_FwVersion.Name = "TB_FwVersion"
        Me.TB_FwVersion.ReadOnly = True
        Me.TB_FwVersion.Size = New System.Drawing.Size(272, 20)
        Me.TB_FwVersion.TabIndex = 3
        Me.TB_FwVersion.TabStop = False
        Me.TB_FwVersion.Text = ""
        '
        'TB_FwNombre
        '
        Me.TB_FwNombre.BackColor = System.Drawing.Color.White
        Me.TB_FwNombre.Location = New System.Drawing.Point(104, 20)
        Me.TB_FwNombre.Name = "TB_FwNombre"
        Me.TB_FwNombre.ReadOnly = True
        Me.TB_FwNombre.Size = New System.Drawing.Size(272, 20)
        Me.TB_FwNombre.TabIndex = 1
        Me.TB_FwNombre.TabStop = False
        Me.TB_FwNombre.Text = ""
        '
        'TB_FwDescripcion
        '
        Me.TB_FwDescripcion.BackColor = System.Drawing.Color.White
        Me.TB_FwDescripcion.Location = New System.Drawing.Point(104, 92)
        Me.TB_FwDescripcion.Multiline = True
        Me.TB_FwDescripcion.Name = "TB_FwDescripcion"
        Me.TB_FwDescripcion.ReadOnly = True
        Me.TB_FwDescripcion.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TB_FwDescripcion.Size = New System.Drawing.Size(272, 112)
        Me.TB_FwDescripcion.TabIndex = 7
        Me.TB_FwDescripcion.TabStop = False
        Me.TB_FwDescripcion.Text = ""
        '
        'P_Botones
        '
        Me.P_Botones.Controls.Add(Me.P_Button2)
        Me.P_Botones.Controls.Add(Me.P_Button1)
        Me.P_Botones.Controls.Add(Me.B_Cerrar)
        Me.P_Botones.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.P_Botones.Location = New System.Drawing.Point(0, 312)
        Me.P_Botones.Name = "P_Botones"
        Me.P_Botones.Size = New System.Drawing.Size(402, 48)
        Me.P_Botones.TabIndex = 2
        '
        'P_Button2
        '
        Me.P_Button2.BackColor = System.Drawing.SystemColors.Window
        Me.P_Button2.Dock = System.Windows.Forms.DockStyle.Top
        Me.P_Button2.Location = New System.Drawing.Point(0, 1)
        Me.P_Button2.Name = "P_Button2"
        Me.P_Button2.Size = New System.Drawing.Size(402, 1)
        Me.P_Button2.TabIndex = 2
        '
        'P_Button1
        '
        Me.P_Button1.BackColor = System.Drawing.SystemColors.ControlDark
        Me.P_Button1.Dock = System.Windows.Forms.DockStyle.Top
        Me.P_Button1.Location = New System.Drawing.Point(0, 0)
        Me.P_Button1.Name = "P_Button1"
        Me.P_Button1.Size = New System.Drawing.Size(402, 1)
        Me.P_Button1.TabIndex = 3
        '
        'B_Cerrar
        '
        Me.B_Cerrar.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
        Me.B_Cerrar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.B_Cerrar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.B_Cerrar.Location = New System.Drawing.Point(328, 16)
        Me.B_Cerrar.Name = "B_Cerrar"
        Me.B_Cerrar.Size = New System.Drawing.Size(64, 24)
        Me.B_Cerrar.TabIndex = 4
        Me.B_Cerrar.Text = "&Cerrar"
        '
        'TB_FwIdioma
        '
        Me.TB_FwIdioma.BackColor = System.Drawing.Color.White
        Me.TB_FwIdioma.Location = New System.Drawing.Point(104, 68)
        Me.TB_FwIdioma.Name = "TB_FwIdioma"
        Me.TB_FwIdioma.ReadOnly = True
        Me.TB_FwIdioma.Size = New System.Drawing.Size(272, 20)
        Me.TB_FwIdioma.TabIndex = 5
        Me.TB_FwIdioma.TabStop = False
        Me.TB_FwIdioma.Text = ""
        '
        'L_FwIdioma
        '
        Me.L_FwIdioma.ForeColor = System.Drawing.Color.SteelBlue
        Me.L_FwIdioma.Location = New System.Drawing.Point(16, 70)
        Me.L_FwIdioma.Name = "L_FwIdioma"
        Me.L_FwIdioma.Size = New System.Drawing.Size(80, 16)
        Me.L_FwIdioma.TabIndex = 4
        Me.L_FwIdioma.Text = "Idioma:"
        '
        'FormFirmware
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.B_Cerrar
        Me.ClientSize = New System.Drawing.Size(402, 360)
        Me.Controls.Add(Me.P_Archivo)
        Me.Controls.Add(Me.P_Botones)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormFirmware"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Propiedades del Firmware"
        Me.P_Archivo.ResumeLayout(False)
        Me.GB_Hardware.ResumeLayout(False)
        Me.GB_Firmware.ResumeLayout(False)
        Me.P_Botones.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
