<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CtrlLoading
    Inherits System.Windows.Forms.UserControl

    'UserControl reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Private WithEvents L_Cargando As System.Windows.Forms.Label
    Private WithEvents PB_Imagen As System.Windows.Forms.PictureBox
    Private WithEvents IL_Imagenes As System.Windows.Forms.ImageList
    Private WithEvents Timer As System.Windows.Forms.Timer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Puede modificarse utilizando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(CtrlLoading))
        Me.L_Cargando = New System.Windows.Forms.Label()
        Me.PB_Imagen = New System.Windows.Forms.PictureBox()
        Me.IL_Imagenes = New System.Windows.Forms.ImageList(Me.components)
        Me.Timer = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'L_Cargando
        '
        Me.L_Cargando.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.L_Cargando.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.L_Cargando.ForeColor = System.Drawing.SystemColors.GrayText
        Me.L_Cargando.Location = New System.Drawing.Point(0, 82)
        Me.L_Cargando.Name = "L_Cargando"
        Me.L_Cargando.Size = New System.Drawing.Size(336, 78)
        Me.L_Cargando.TabIndex = 0
        Me.L_Cargando.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.L_Cargando.Visible = False
        '
        'PB_Imagen
        '
        Me.PB_Imagen.Location = New System.Drawing.Point(144, 32)
        Me.PB_Imagen.Name = "PB_Imagen"
        Me.PB_Imagen.Size = New System.Drawing.Size(48, 48)
        Me.PB_Imagen.TabIndex = 1
        Me.PB_Imagen.TabStop = False
        Me.PB_Imagen.Visible = False
        '
        'IL_Imagenes
        '
        Me.IL_Imagenes.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.IL_Imagenes.ImageSize = New System.Drawing.Size(48, 48)
        Me.IL_Imagenes.ImageStream = CType(resources.GetObject("IL_Imagenes.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.IL_Imagenes.TransparentColor = System.Drawing.Color.Transparent
        '
        'CtrlLoading
        '
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.PB_Imagen)
        Me.Controls.Add(Me.L_Cargando)
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
        Me.Name = "CtrlLoading"
        Me.Size = New System.Drawing.Size(336, 156)
        Me.ResumeLayout(False)

    End Sub
End Class
