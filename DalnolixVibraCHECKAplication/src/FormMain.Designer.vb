Partial Class FormMain
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Puede modificarse utilizando el Diseñador de Windows Forms. 
    'No lo modifique con el editor de código.
    Private WithEvents CH_Descripcion As System.Windows.Forms.ColumnHeader
    Private WithEvents CH_Version As System.Windows.Forms.ColumnHeader
    Private WithEvents L_Firmware As System.Windows.Forms.Label
    Private WithEvents B_FirmwareCargar As System.Windows.Forms.Button
    Private WithEvents LV_Firmwares As System.Windows.Forms.ListView
    Private WithEvents CL_Firmware As CtrlLoading
    Private WithEvents PB_Vck As System.Windows.Forms.PictureBox
    Private WithEvents P_Firmware As System.Windows.Forms.Panel
    Private WithEvents L_Porcentaje As System.Windows.Forms.Label
    Private WithEvents CH_Equipo As System.Windows.Forms.ColumnHeader
    Private WithEvents IL_Licencias As System.Windows.Forms.ImageList
    Private WithEvents L_Licencias As System.Windows.Forms.Label
    Private WithEvents IL_Firmware As System.Windows.Forms.ImageList
    Private WithEvents P_Seleccion As System.Windows.Forms.Panel
    Private WithEvents CM_Firmware As System.Windows.Forms.ContextMenu
    Private WithEvents B_LicenciaCargar As System.Windows.Forms.Button
    Private WithEvents P_Licencia As System.Windows.Forms.Panel
    Private WithEvents MI_Propiedades As System.Windows.Forms.MenuItem
    Private WithEvents B_Firmware As System.Windows.Forms.Button
    Private WithEvents LL_ControlDeVersion As System.Windows.Forms.LinkLabel
    Private WithEvents CL_Licencia As CtrlLoading
    Private WithEvents P_Button2 As System.Windows.Forms.Panel
    Private WithEvents P_Button1 As System.Windows.Forms.Panel
    Private WithEvents PB_Estado As System.Windows.Forms.PictureBox
    Private WithEvents L_Titulo As System.Windows.Forms.Label
    Private WithEvents P_Titulo As System.Windows.Forms.Panel
    Private WithEvents B_Licencia As System.Windows.Forms.Button
    Private WithEvents CH_Vencimiento As System.Windows.Forms.ColumnHeader
    Private WithEvents L_Conexion As System.Windows.Forms.Label
    Private WithEvents P_Conexion As System.Windows.Forms.Panel
    Private WithEvents GB_VibraCHECK As System.Windows.Forms.GroupBox
    Private WithEvents CH_Tipo As System.Windows.Forms.ColumnHeader
    Private WithEvents L_SoftwareVersion As System.Windows.Forms.Label
    Private WithEvents L_SoftWareName As System.Windows.Forms.Label
    Private WithEvents CH_Modelo As System.Windows.Forms.ColumnHeader
    Private WithEvents L_HardwareName As System.Windows.Forms.Label
    Private WithEvents LV_Licencias As System.Windows.Forms.ListView
    Private WithEvents L_HardwareVersion As System.Windows.Forms.Label
    Private WithEvents P_DivisorGris1 As System.Windows.Forms.Panel
    Private WithEvents B_Cancelar As System.Windows.Forms.Button
    Private WithEvents L_VCSerialNumber As System.Windows.Forms.Label
    Private WithEvents B_Siguiente As System.Windows.Forms.Button
    Private WithEvents TB_SoftwareName As System.Windows.Forms.TextBox
    Private WithEvents TB_SoftwareVersion As System.Windows.Forms.TextBox
    Private WithEvents P_DivisorBlanco1 As System.Windows.Forms.Panel
    Private WithEvents P_Botones1 As System.Windows.Forms.Panel
    Private WithEvents L_Desconectado As System.Windows.Forms.Label
    Private WithEvents L_Conectado As System.Windows.Forms.Label
    Private WithEvents TB_HardwareName As System.Windows.Forms.TextBox
    Private WithEvents TB_HardwareVersion As System.Windows.Forms.TextBox
    Private WithEvents IL_Estado As System.Windows.Forms.ImageList
    Private WithEvents TB_VCSerialNumber As System.Windows.Forms.TextBox
    Private WithEvents L_Transaccion As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FormMain))
        Me.IL_Estado = New System.Windows.Forms.ImageList(Me.components)
        Me.P_Seleccion = New System.Windows.Forms.Panel()
        Me.B_Licencia = New System.Windows.Forms.Button()
        Me.B_Firmware = New System.Windows.Forms.Button()
        Me.L_Transaccion = New System.Windows.Forms.Label()
        Me.P_Conexion = New System.Windows.Forms.Panel()
        Me.GB_VibraCHECK = New System.Windows.Forms.GroupBox()
        Me.TB_VCSerialNumber = New System.Windows.Forms.TextBox()
        Me.TB_HardwareVersion = New System.Windows.Forms.TextBox()
        Me.TB_HardwareName = New System.Windows.Forms.TextBox()
        Me.TB_SoftwareVersion = New System.Windows.Forms.TextBox()
        Me.TB_SoftwareName = New System.Windows.Forms.TextBox()
        Me.L_VCSerialNumber = New System.Windows.Forms.Label()
        Me.L_HardwareVersion = New System.Windows.Forms.Label()
        Me.L_HardwareName = New System.Windows.Forms.Label()
        Me.L_SoftwareVersion = New System.Windows.Forms.Label()
        Me.L_SoftWareName = New System.Windows.Forms.Label()
        Me.L_Conexion = New System.Windows.Forms.Label()
        Me.PB_Estado = New System.Windows.Forms.PictureBox()
        Me.L_Desconectado = New System.Windows.Forms.Label()
        Me.L_Conectado = New System.Windows.Forms.Label()
        Me.P_Titulo = New System.Windows.Forms.Panel()
        Me.PB_Vck = New System.Windows.Forms.PictureBox()
        Me.P_Button1 = New System.Windows.Forms.Panel()
        Me.L_Titulo = New System.Windows.Forms.Label()
        Me.P_Button2 = New System.Windows.Forms.Panel()
        Me.P_Botones1 = New System.Windows.Forms.Panel()
        Me.P_DivisorBlanco1 = New System.Windows.Forms.Panel()
        Me.B_Siguiente = New System.Windows.Forms.Button()
        Me.B_Cancelar = New System.Windows.Forms.Button()
        Me.P_DivisorGris1 = New System.Windows.Forms.Panel()
        Me.LL_ControlDeVersion = New System.Windows.Forms.LinkLabel()
        Me.P_Licencia = New System.Windows.Forms.Panel()
        Me.CL_Licencia = New CtrlLoading()
        Me.B_LicenciaCargar = New System.Windows.Forms.Button()
        Me.L_Licencias = New System.Windows.Forms.Label()
        Me.LV_Licencias = New System.Windows.Forms.ListView()
        Me.CH_Equipo = New System.Windows.Forms.ColumnHeader()
        Me.CH_Modelo = New System.Windows.Forms.ColumnHeader()
        Me.CH_Tipo = New System.Windows.Forms.ColumnHeader()
        Me.CH_Vencimiento = New System.Windows.Forms.ColumnHeader()
        Me.IL_Licencias = New System.Windows.Forms.ImageList(Me.components)
        Me.P_Firmware = New System.Windows.Forms.Panel()
        Me.CL_Firmware = New CtrlLoading()
        Me.B_FirmwareCargar = New System.Windows.Forms.Button()
        Me.L_Firmware = New System.Windows.Forms.Label()
        Me.L_Porcentaje = New System.Windows.Forms.Label()
        Me.LV_Firmwares = New System.Windows.Forms.ListView()
        Me.CH_Version = New System.Windows.Forms.ColumnHeader()
        Me.CH_Descripcion = New System.Windows.Forms.ColumnHeader()
        Me.CM_Firmware = New System.Windows.Forms.ContextMenu()
        Me.MI_Propiedades = New System.Windows.Forms.MenuItem()
        Me.IL_Firmware = New System.Windows.Forms.ImageList(Me.components)
        Me.P_Seleccion.SuspendLayout()
        Me.P_Conexion.SuspendLayout()
        Me.GB_VibraCHECK.SuspendLayout()
        Me.P_Titulo.SuspendLayout()
        Me.P_Botones1.SuspendLayout()
        Me.P_Licencia.SuspendLayout()
        Me.P_Firmware.SuspendLayout()
        Me.SuspendLayout()
        '
        'IL_Estado
        '
        Me.IL_Estado.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.IL_Estado.ImageSize = New System.Drawing.Size(132, 52)
        Me.IL_Estado.ImageStream = CType(resources.GetObject("IL_Estado.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.IL_Estado.TransparentColor = System.Drawing.Color.White
        '
        'P_Seleccion
        '
        Me.P_Seleccion.Controls.Add(Me.B_Licencia)
        Me.P_Seleccion.Controls.Add(Me.B_Firmware)
        Me.P_Seleccion.Controls.Add(Me.L_Transaccion)
        Me.P_Seleccion.Location = New System.Drawing.Point(0, 64)
        Me.P_Seleccion.Name = "P_Seleccion"
        Me.P_Seleccion.Size = New System.Drawing.Size(368, 280)
        Me.P_Seleccion.TabIndex = 2
        Me.P_Seleccion.Visible = False
        '
        'B_Licencia
        '
        Me.B_Licencia.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.B_Licencia.Location = New System.Drawing.Point(88, 88)
        Me.B_Licencia.Name = "B_Licencia"
        Me.B_Licencia.Size = New System.Drawing.Size(192, 48)
        Me.B_Licencia.TabIndex = 1
        Me.B_Licencia.Text = "Cargar una Licencia"
        '
        'B_Firmware
        '
        Me.B_Firmware.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.B_Firmware.Location = New System.Drawing.Point(88, 168)
        Me.B_Firmware.Name = "B_Firmware"
        Me.B_Firmware.Size = New System.Drawing.Size(192, 48)
        Me.B_Firmware.TabIndex = 2
        Me.B_Firmware.Text = "Actualizar el Firmware"
        '
        'L_Transaccion
        '
        Me.L_Transaccion.Location = New System.Drawing.Point(8, 16)
        Me.L_Transaccion.Name = "L_Transaccion"
        Me.L_Transaccion.Size = New System.Drawing.Size(256, 24)
        Me.L_Transaccion.TabIndex = 0
        Me.L_Transaccion.Text = "Seleccione la acción que desea realizar:"
        '
        'P_Conexion
        '
        Me.P_Conexion.Controls.Add(Me.GB_VibraCHECK)
        Me.P_Conexion.Controls.Add(Me.L_Conexion)
        Me.P_Conexion.Controls.Add(Me.PB_Estado)
        Me.P_Conexion.Controls.Add(Me.L_Desconectado)
        Me.P_Conexion.Controls.Add(Me.L_Conectado)
        Me.P_Conexion.Location = New System.Drawing.Point(0, 64)
        Me.P_Conexion.Name = "P_Conexion"
        Me.P_Conexion.Size = New System.Drawing.Size(368, 280)
        Me.P_Conexion.TabIndex = 1
        '
        'GB_VibraCHECK
        '
        Me.GB_VibraCHECK.Controls.Add(Me.TB_VCSerialNumber)
        Me.GB_VibraCHECK.Controls.Add(Me.TB_HardwareVersion)
        Me.GB_VibraCHECK.Controls.Add(Me.TB_HardwareName)
        Me.GB_VibraCHECK.Controls.Add(Me.TB_SoftwareVersion)
        Me.GB_VibraCHECK.Controls.Add(Me.TB_SoftwareName)
        Me.GB_VibraCHECK.Controls.Add(Me.L_VCSerialNumber)
        Me.GB_VibraCHECK.Controls.Add(Me.L_HardwareVersion)
        Me.GB_VibraCHECK.Controls.Add(Me.L_HardwareName)
        Me.GB_VibraCHECK.Controls.Add(Me.L_SoftwareVersion)
        Me.GB_VibraCHECK.Controls.Add(Me.L_SoftWareName)
        Me.GB_VibraCHECK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GB_VibraCHECK.Location = New System.Drawing.Point(8, 120)
        Me.GB_VibraCHECK.Name = "GB_VibraCHECK"
        Me.GB_VibraCHECK.Size = New System.Drawing.Size(352, 148)
        Me.GB_VibraCHECK.TabIndex = 3
        Me.GB_VibraCHECK.TabStop = False
        Me.GB_VibraCHECK.Text = "Acerca del VibraCHECK"
        '
        'TB_VCSerialNumber
        '
        Me.TB_VCSerialNumber.BackColor = System.Drawing.SystemColors.Window
        Me.TB_VCSerialNumber.Location = New System.Drawing.Point(136, 117)
        Me.TB_VCSerialNumber.Name = "TB_VCSerialNumber"
        Me.TB_VCSerialNumber.ReadOnly = True
        Me.TB_VCSerialNumber.Size = New System.Drawing.Size(200, 20)
        Me.TB_VCSerialNumber.TabIndex = 9
        Me.TB_VCSerialNumber.TabStop = False
        Me.TB_VCSerialNumber.Text = ""
        '
        'TB_HardwareVersion
        '
        Me.TB_HardwareVersion.BackColor = System.Drawing.SystemColors.Window
        Me.TB_HardwareVersion.Location = New System.Drawing.Point(136, 93)
        Me.TB_HardwareVersion.Name = "TB_HardwareVersion"
        Me.TB_HardwareVersion.ReadOnly = True
        Me.TB_HardwareVersion.Size = New System.Drawing.Size(200, 20)
        Me.TB_HardwareVersion.TabIndex = 7
        Me.TB_HardwareVersion.TabStop = False
        Me.TB_HardwareVersion.Text = ""
        '
        'TB_HardwareName
        '
        Me.TB_HardwareName.BackColor = System.Drawing.SystemColors.Window
        Me.TB_HardwareName.Location = New System.Drawing.Point(136, 69)
        Me.TB_HardwareName.Name = "TB_HardwareName"
        Me.TB_HardwareName.ReadOnly = True
        Me.TB_HardwareName.Size = New System.Drawing.Size(200, 20)
        Me.TB_HardwareName.TabIndex = 5
        Me.TB_HardwareName.TabStop = False
        Me.TB_HardwareName.Text = ""
        '
        'TB_SoftwareVersion
        '
        Me.TB_SoftwareVersion.BackColor = System.Drawing.SystemColors.Window
        Me.TB_SoftwareVersion.Location = New System.Drawing.Point(136, 45)
        Me.TB_SoftwareVersion.Name = "TB_SoftwareVersion"
        Me.TB_SoftwareVersion.ReadOnly = True
        Me.TB_SoftwareVersion.Size = New System.Drawing.Size(200, 20)
        Me.TB_SoftwareVersion.TabIndex = 3
        Me.TB_SoftwareVersion.TabStop = False
        Me.TB_SoftwareVersion.Text = ""
        '
        'TB_SoftwareName
        '
        Me.TB_SoftwareName.BackColor = System.Drawing.SystemColors.Window
        Me.TB_SoftwareName.Location = New System.Drawing.Point(136, 21)
        Me.TB_SoftwareName.Name = "TB_SoftwareName"
        Me.TB_SoftwareName.ReadOnly = True
        Me.TB_SoftwareName.Size = New System.Drawing.Size(200, 20)
        Me.TB_SoftwareName.TabIndex = 1
        Me.TB_SoftwareName.TabStop = False
        Me.TB_SoftwareName.Text = ""
        '
        'L_VCSerialNumber
        '
        Me.L_VCSerialNumber.ForeColor = System.Drawing.Color.SteelBlue
        Me.L_VCSerialNumber.Location = New System.Drawing.Point(8, 120)
        Me.L_VCSerialNumber.Name = "L_VCSerialNumber"
        Me.L_VCSerialNumber.Size = New System.Drawing.Size(128, 16)
        Me.L_VCSerialNumber.TabIndex = 8
        Me.L_VCSerialNumber.Text = "Número de Serie:"
        '
        'L_HardwareVersion
        '
        Me.L_HardwareVersion.ForeColor = System.Drawing.Color.SteelBlue
        Me.L_HardwareVersion.Location = New System.Drawing.Point(8, 96)
        Me.L_HardwareVersion.Name = "L_HardwareVersion"
        Me.L_HardwareVersion.Size = New System.Drawing.Size(128, 16)
        Me.L_HardwareVersion.TabIndex = 6
        Me.L_HardwareVersion.Text = "Revisión del Hardware:"
        '
        'L_HardwareName
        '
        Me.L_HardwareName.ForeColor = System.Drawing.Color.SteelBlue
        Me.L_HardwareName.Location = New System.Drawing.Point(8, 72)
        Me.L_HardwareName.Name = "L_HardwareName"
        Me.L_HardwareName.Size = New System.Drawing.Size(128, 16)
        Me.L_HardwareName.TabIndex = 4
        Me.L_HardwareName.Text = "Nombre del Hardware:"
        '
        'L_SoftwareVersion
        '
        Me.L_SoftwareVersion.ForeColor = System.Drawing.Color.SteelBlue
        Me.L_SoftwareVersion.Location = New System.Drawing.Point(8, 48)
        Me.L_SoftwareVersion.Name = "L_SoftwareVersion"
        Me.L_SoftwareVersion.Size = New System.Drawing.Size(128, 16)
        Me.L_SoftwareVersion.TabIndex = 2
        Me.L_SoftwareVersion.Text = "Versión del Firmware:"
        '
        'L_SoftWareName
        '
        Me.L_SoftWareName.ForeColor = System.Drawing.Color.SteelBlue
        Me.L_SoftWareName.Location = New System.Drawing.Point(8, 24)
        Me.L_SoftWareName.Name = "L_SoftWareName"
        Me.L_SoftWareName.Size = New System.Drawing.Size(128, 16)
        Me.L_SoftWareName.TabIndex = 0
        Me.L_SoftWareName.Text = "Nombre del Firmware:"
        '
        'L_Conexion
        '
        Me.L_Conexion.Location = New System.Drawing.Point(8, 8)
        Me.L_Conexion.Name = "L_Conexion"
        Me.L_Conexion.Size = New System.Drawing.Size(344, 32)
        Me.L_Conexion.TabIndex = 0
        Me.L_Conexion.Text = "Conecte el VibraCHECK a la PC y seleccione el menú de comunicación. No lo desconec" & _
        "te hasta que el asistente finalice."
        '
        'PB_Estado
        '
        Me.PB_Estado.Location = New System.Drawing.Point(72, 56)
        Me.PB_Estado.Name = "PB_Estado"
        Me.PB_Estado.Size = New System.Drawing.Size(132, 52)
        Me.PB_Estado.TabIndex = 1
        Me.PB_Estado.TabStop = False
        '
        'L_Desconectado
        '
        Me.L_Desconectado.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.L_Desconectado.ForeColor = System.Drawing.Color.Red
        Me.L_Desconectado.Location = New System.Drawing.Point(208, 72)
        Me.L_Desconectado.Name = "L_Desconectado"
        Me.L_Desconectado.Size = New System.Drawing.Size(120, 24)
        Me.L_Desconectado.TabIndex = 2
        Me.L_Desconectado.Text = "DESCONECTADO"
        Me.L_Desconectado.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'L_Conectado
        '
        Me.L_Conectado.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.L_Conectado.ForeColor = System.Drawing.Color.Green
        Me.L_Conectado.Location = New System.Drawing.Point(208, 72)
        Me.L_Conectado.Name = "L_Conectado"
        Me.L_Conectado.Size = New System.Drawing.Size(120, 24)
        Me.L_Conectado.TabIndex = 1
        Me.L_Conectado.Text = "CONECTADO"
        Me.L_Conectado.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.L_Conectado.Visible = False
        '
        'P_Titulo
        '
        Me.P_Titulo.BackColor = System.Drawing.SystemColors.Window
        Me.P_Titulo.Controls.Add(Me.PB_Vck)
        Me.P_Titulo.Controls.Add(Me.P_Button1)
        Me.P_Titulo.Controls.Add(Me.L_Titulo)
        Me.P_Titulo.Controls.Add(Me.P_Button2)
        Me.P_Titulo.Dock = System.Windows.Forms.DockStyle.Top
        Me.P_Titulo.Location = New System.Drawing.Point(0, 0)
        Me.P_Titulo.Name = "P_Titulo"
        Me.P_Titulo.Size = New System.Drawing.Size(368, 64)
        Me.P_Titulo.TabIndex = 0
        '
        'PB_Vck
        '
        Me.PB_Vck.BackColor = System.Drawing.SystemColors.Window
        Me.PB_Vck.Image = CType(resources.GetObject("PB_Vck.Image"), System.Drawing.Image)
        Me.PB_Vck.Location = New System.Drawing.Point(301, 8)
        Me.PB_Vck.Name = "PB_Vck"
        Me.PB_Vck.Size = New System.Drawing.Size(48, 48)
        Me.PB_Vck.TabIndex = 3
        Me.PB_Vck.TabStop = False
        '
        'P_Button1
        '
        Me.P_Button1.BackColor = System.Drawing.SystemColors.ControlDark
        Me.P_Button1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.P_Button1.Location = New System.Drawing.Point(0, 62)
        Me.P_Button1.Name = "P_Button1"
        Me.P_Button1.Size = New System.Drawing.Size(368, 1)
        Me.P_Button1.TabIndex = 1
        '
        'L_Titulo
        '
        Me.L_Titulo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.L_Titulo.Location = New System.Drawing.Point(8, 9)
        Me.L_Titulo.Name = "L_Titulo"
        Me.L_Titulo.Size = New System.Drawing.Size(288, 40)
        Me.L_Titulo.TabIndex = 0
        Me.L_Titulo.Text = "Este es el asistente para mantener actualizado su VibraCHECK"
        '
        'P_Button2
        '
        Me.P_Button2.BackColor = System.Drawing.SystemColors.Window
        Me.P_Button2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.P_Button2.Location = New System.Drawing.Point(0, 63)
        Me.P_Button2.Name = "P_Button2"
        Me.P_Button2.Size = New System.Drawing.Size(368, 1)
        Me.P_Button2.TabIndex = 2
        '
        'P_Botones1
        '
        Me.P_Botones1.Controls.Add(Me.P_DivisorBlanco1)
        Me.P_Botones1.Controls.Add(Me.B_Siguiente)
        Me.P_Botones1.Controls.Add(Me.B_Cancelar)
        Me.P_Botones1.Controls.Add(Me.P_DivisorGris1)
        Me.P_Botones1.Controls.Add(Me.LL_ControlDeVersion)
        Me.P_Botones1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.P_Botones1.Location = New System.Drawing.Point(0, 344)
        Me.P_Botones1.Name = "P_Botones1"
        Me.P_Botones1.Size = New System.Drawing.Size(368, 48)
        Me.P_Botones1.TabIndex = 5
        '
        'P_DivisorBlanco1
        '
        Me.P_DivisorBlanco1.BackColor = System.Drawing.SystemColors.Window
        Me.P_DivisorBlanco1.Dock = System.Windows.Forms.DockStyle.Top
        Me.P_DivisorBlanco1.Location = New System.Drawing.Point(0, 1)
        Me.P_DivisorBlanco1.Name = "P_DivisorBlanco1"
        Me.P_DivisorBlanco1.Size = New System.Drawing.Size(368, 1)
        Me.P_DivisorBlanco1.TabIndex = 2
        '
        'B_Siguiente
        '
        Me.B_Siguiente.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
        Me.B_Siguiente.Enabled = False
        Me.B_Siguiente.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.B_Siguiente.Location = New System.Drawing.Point(294, 16)
        Me.B_Siguiente.Name = "B_Siguiente"
        Me.B_Siguiente.Size = New System.Drawing.Size(64, 24)
        Me.B_Siguiente.TabIndex = 1
        Me.B_Siguiente.Text = "&Siguiente >"
        '
        'B_Cancelar
        '
        Me.B_Cancelar.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
        Me.B_Cancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.B_Cancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.B_Cancelar.Location = New System.Drawing.Point(222, 16)
        Me.B_Cancelar.Name = "B_Cancelar"
        Me.B_Cancelar.Size = New System.Drawing.Size(64, 24)
        Me.B_Cancelar.TabIndex = 0
        Me.B_Cancelar.Text = "&Cancelar"
        '
        'P_DivisorGris1
        '
        Me.P_DivisorGris1.BackColor = System.Drawing.SystemColors.ControlDark
        Me.P_DivisorGris1.Dock = System.Windows.Forms.DockStyle.Top
        Me.P_DivisorGris1.Location = New System.Drawing.Point(0, 0)
        Me.P_DivisorGris1.Name = "P_DivisorGris1"
        Me.P_DivisorGris1.Size = New System.Drawing.Size(368, 1)
        Me.P_DivisorGris1.TabIndex = 3
        '
        'LL_ControlDeVersion
        '
        Me.LL_ControlDeVersion.Location = New System.Drawing.Point(14, 20)
        Me.LL_ControlDeVersion.Name = "LL_ControlDeVersion"
        Me.LL_ControlDeVersion.Size = New System.Drawing.Size(194, 16)
        Me.LL_ControlDeVersion.TabIndex = 4
        Me.LL_ControlDeVersion.TabStop = True
        Me.LL_ControlDeVersion.Text = "Ver control de versiones"
        '
        'P_Licencia
        '
        Me.P_Licencia.Controls.Add(Me.CL_Licencia)
        Me.P_Licencia.Controls.Add(Me.B_LicenciaCargar)
        Me.P_Licencia.Controls.Add(Me.L_Licencias)
        Me.P_Licencia.Controls.Add(Me.LV_Licencias)
        Me.P_Licencia.Location = New System.Drawing.Point(0, 64)
        Me.P_Licencia.Name = "P_Licencia"
        Me.P_Licencia.Size = New System.Drawing.Size(368, 280)
        Me.P_Licencia.TabIndex = 3
        Me.P_Licencia.Visible = False
        '
        'CL_Licencia
        '
        Me.CL_Licencia.BackColor = System.Drawing.Color.White
        Me.CL_Licencia.Cursor = System.Windows.Forms.Cursors.WaitCursor
        Me.CL_Licencia.Location = New System.Drawing.Point(16, 60)
        Me.CL_Licencia.Name = "CL_Licencia"
        Me.CL_Licencia.Size = New System.Drawing.Size(336, 156)
        Me.CL_Licencia.TabIndex = 2
        Me.CL_Licencia.Texto = "Buscando licencias disponibles..."
        '
        'B_LicenciaCargar
        '
        Me.B_LicenciaCargar.Enabled = False
        Me.B_LicenciaCargar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.B_LicenciaCargar.Location = New System.Drawing.Point(80, 232)
        Me.B_LicenciaCargar.Name = "B_LicenciaCargar"
        Me.B_LicenciaCargar.Size = New System.Drawing.Size(208, 40)
        Me.B_LicenciaCargar.TabIndex = 3
        Me.B_LicenciaCargar.Text = "Cargar la Licencia seleccionada"
        '
        'L_Licencias
        '
        Me.L_Licencias.Location = New System.Drawing.Point(8, 8)
        Me.L_Licencias.Name = "L_Licencias"
        Me.L_Licencias.Size = New System.Drawing.Size(216, 24)
        Me.L_Licencias.TabIndex = 0
        Me.L_Licencias.Text = "Seleccione la licencia que desea cargar:"
        Me.L_Licencias.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LV_Licencias
        '
        Me.LV_Licencias.AutoArrange = False
        Me.LV_Licencias.BackColor = System.Drawing.Color.White
        Me.LV_Licencias.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.CH_Equipo, Me.CH_Modelo, Me.CH_Tipo, Me.CH_Vencimiento})
        Me.LV_Licencias.FullRowSelect = True
        Me.LV_Licencias.HideSelection = False
        Me.LV_Licencias.Location = New System.Drawing.Point(8, 32)
        Me.LV_Licencias.MultiSelect = False
        Me.LV_Licencias.Name = "LV_Licencias"
        Me.LV_Licencias.Size = New System.Drawing.Size(352, 192)
        Me.LV_Licencias.SmallImageList = Me.IL_Licencias
        Me.LV_Licencias.TabIndex = 1
        Me.LV_Licencias.View = System.Windows.Forms.View.Details
        '
        'CH_Equipo
        '
        Me.CH_Equipo.Text = "Equipo"
        Me.CH_Equipo.Width = 120
        '
        'CH_Modelo
        '
        Me.CH_Modelo.Text = "Modelo"
        '
        'CH_Tipo
        '
        Me.CH_Tipo.Text = "Tipo"
        Me.CH_Tipo.Width = 70
        '
        'CH_Vencimiento
        '
        Me.CH_Vencimiento.Text = "Venciemiento"
        Me.CH_Vencimiento.Width = 80
        '
        'IL_Licencias
        '
        Me.IL_Licencias.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.IL_Licencias.ImageSize = New System.Drawing.Size(20, 20)
        Me.IL_Licencias.ImageStream = CType(resources.GetObject("IL_Licencias.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.IL_Licencias.TransparentColor = System.Drawing.Color.Transparent
        '
        'P_Firmware
        '
        Me.P_Firmware.Controls.Add(Me.CL_Firmware)
        Me.P_Firmware.Controls.Add(Me.B_FirmwareCargar)
        Me.P_Firmware.Controls.Add(Me.L_Firmware)
        Me.P_Firmware.Controls.Add(Me.L_Porcentaje)
        Me.P_Firmware.Controls.Add(Me.LV_Firmwares)
        Me.P_Firmware.Location = New System.Drawing.Point(0, 64)
        Me.P_Firmware.Name = "P_Firmware"
        Me.P_Firmware.Size = New System.Drawing.Size(368, 280)
        Me.P_Firmware.TabIndex = 4
        Me.P_Firmware.Visible = False
        '
        'CL_Firmware
        '
        Me.CL_Firmware.BackColor = System.Drawing.Color.White
        Me.CL_Firmware.Cursor = System.Windows.Forms.Cursors.WaitCursor
        Me.CL_Firmware.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CL_Firmware.Location = New System.Drawing.Point(16, 40)
        Me.CL_Firmware.Name = "CL_Firmware"
        Me.CL_Firmware.Size = New System.Drawing.Size(336, 176)
        Me.CL_Firmware.TabIndex = 2
        Me.CL_Firmware.Texto = "Buscando firmwares disponibles..."
        '
        'B_FirmwareCargar
        '
        Me.B_FirmwareCargar.Enabled = False
        Me.B_FirmwareCargar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.B_FirmwareCargar.Location = New System.Drawing.Point(80, 232)
        Me.B_FirmwareCargar.Name = "B_FirmwareCargar"
        Me.B_FirmwareCargar.Size = New System.Drawing.Size(208, 40)
        Me.B_FirmwareCargar.TabIndex = 4
        Me.B_FirmwareCargar.Text = "Cargar el Firmware seleccionado"
        '
        'L_Firmware
        '
        Me.L_Firmware.Location = New System.Drawing.Point(8, 8)
        Me.L_Firmware.Name = "L_Firmware"
        Me.L_Firmware.Size = New System.Drawing.Size(216, 24)
        Me.L_Firmware.TabIndex = 0
        Me.L_Firmware.Text = "Seleccione el Firmware que desea cargar:"
        Me.L_Firmware.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'L_Porcentaje
        '
        Me.L_Porcentaje.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.L_Porcentaje.BackColor = System.Drawing.Color.White
        Me.L_Porcentaje.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.L_Porcentaje.ForeColor = System.Drawing.SystemColors.GrayText
        Me.L_Porcentaje.Location = New System.Drawing.Point(96, 164)
        Me.L_Porcentaje.Name = "L_Porcentaje"
        Me.L_Porcentaje.Size = New System.Drawing.Size(176, 32)
        Me.L_Porcentaje.TabIndex = 3
        Me.L_Porcentaje.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.L_Porcentaje.Visible = False
        '
        'LV_Firmwares
        '
        Me.LV_Firmwares.AutoArrange = False
        Me.LV_Firmwares.BackColor = System.Drawing.Color.White
        Me.LV_Firmwares.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.CH_Version, Me.CH_Descripcion})
        Me.LV_Firmwares.ContextMenu = Me.CM_Firmware
        Me.LV_Firmwares.FullRowSelect = True
        Me.LV_Firmwares.HideSelection = False
        Me.LV_Firmwares.LargeImageList = Me.IL_Firmware
        Me.LV_Firmwares.Location = New System.Drawing.Point(8, 32)
        Me.LV_Firmwares.MultiSelect = False
        Me.LV_Firmwares.Name = "LV_Firmwares"
        Me.LV_Firmwares.Size = New System.Drawing.Size(352, 192)
        Me.LV_Firmwares.SmallImageList = Me.IL_Licencias
        Me.LV_Firmwares.TabIndex = 1
        '
        'CH_Version
        '
        Me.CH_Version.Text = "Versión"
        Me.CH_Version.Width = 86
        '
        'CH_Descripcion
        '
        Me.CH_Descripcion.Text = "Descripción"
        Me.CH_Descripcion.Width = 234
        '
        'CM_Firmware
        '
        Me.CM_Firmware.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MI_Propiedades})
        '
        'MI_Propiedades
        '
        Me.MI_Propiedades.Index = 0
        Me.MI_Propiedades.Text = "Propiedades"
        '
        'IL_Firmware
        '
        Me.IL_Firmware.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.IL_Firmware.ImageSize = New System.Drawing.Size(48, 48)
        Me.IL_Firmware.ImageStream = CType(resources.GetObject("IL_Firmware.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.IL_Firmware.TransparentColor = System.Drawing.Color.Transparent
        '
        'FormMain
        '
        Me.AcceptButton = Me.B_Siguiente
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.B_Cancelar
        Me.ClientSize = New System.Drawing.Size(368, 392)
        Me.Controls.Add(Me.P_Botones1)
        Me.Controls.Add(Me.P_Titulo)
        Me.Controls.Add(Me.P_Conexion)
        Me.Controls.Add(Me.P_Seleccion)
        Me.Controls.Add(Me.P_Licencia)
        Me.Controls.Add(Me.P_Firmware)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = AppTitle
        Me.P_Seleccion.ResumeLayout(False)
        Me.P_Conexion.ResumeLayout(False)
        Me.GB_VibraCHECK.ResumeLayout(False)
        Me.P_Titulo.ResumeLayout(False)
        Me.P_Botones1.ResumeLayout(False)
        Me.P_Licencia.ResumeLayout(False)
        Me.P_Firmware.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
