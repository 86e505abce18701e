' A Windows Forms wizard that waits for a device to connect through VCKService, shows its
' identity, and then loads either a license or a firmware onto it. When started with a single
' /Install or /AdmInstall argument, it instead registers a firewall rule for its own executable,
' relaunching itself elevated when the direct attempt fails. Service operations are started here
' and finish through service events, which are marshalled with Invoke to matching _Event methods.
' Each _Event method updates the UI and starts the next step. The flags m_CloseEnable, m_CloseAsk,
' m_CerrarPorDesconexion and m_FirmwareCancel are shared across these steps and decide whether a
' close is blocked, turned into a cancel question, or reported as a disconnect.
Imports Dalnolix.VibraCHECK.Service

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

#Region " Código generado por el Diseñador de Windows Forms "

    ''' <summary>
    ''' When True, a disconnect shows a critical message and closes the form. It is set once the
    ''' user leaves the connection panel. It is cleared before the device is reset after a license
    ''' load and before the firmware commit, so the disconnect expected after those steps closes the
    ''' form silently.
    ''' </summary>
    Private m_CerrarPorDesconexion As Boolean = False
    ''' <summary>
    ''' Identity snapshot taken at connect time; it is used only to fill the identity text boxes.
    ''' </summary>
    Private m_VckId As Entity.VckIdent

    ''' <summary>
    ''' Finds a top-level window by its exact title; used in the shared install paths to get a
    ''' parent handle for the message box and the elevation prompt. It returns 0 when no window
    ''' matches.
    ''' </summary>
    Private Declare Function FindWindow Lib "user32.dll" Alias "FindWindowA" (<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpClassName As String, ByVal lpWindowName As String) As Int32

    ''' <summary>
    ''' Native message box, used by ShowFwMsg because the install paths run before any form exists.
    ''' </summary>
    Private Declare Function MessageBox Lib "user32.dll" Alias "MessageBoxA" (ByVal hWnd As Integer, ByVal Text As String, ByVal Caption As String, ByVal Type As Integer) As Integer

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        ' Every service event is routed to a handler that calls Invoke, so all UI work happens on
        ' the form's thread.
        AddHandler VCKService.OnConnected, AddressOf VCKService_OnConnected
        AddHandler VCKService.OnDisconnected, AddressOf VCKService_OnDisconnected
        AddHandler VCKService.OnReadLicenciasEnd, AddressOf VCKService_OnReadLicenciasEnd
        AddHandler VCKService.OnSetLicenciasEnd, AddressOf VCKService_OnSetLicenciasEnd

        AddHandler VCKService.OnReadFirmwaresEnd, AddressOf VCKService_OnReadFirmwaresEnd
        AddHandler VCKService.OnReadFirmwareEnd, AddressOf VCKService_OnReadFirmwareEnd
        AddHandler VCKService.OnSetFirmwareEnd, AddressOf VCKService_OnSetFirmwareEnd
        AddHandler VCKService.OnProgramEnd, AddressOf VCKService_OnProgramEnd
        AddHandler VCKService.OnProgramProgress, AddressOf VCKService_OnProgramProgress

        ' Image 0 is the disconnected state and image 1 the connected state; the form starts
        ' disconnected.
        PB_Estado.Image = IL_Estado.Images(0)
    End Sub

#End Region

    ''' <summary>
    ''' FindWindow searches for a window with exactly this title.
    ''' </summary>
    Private Const AppTitle As String = "VibraCHECK Update 10.0"
    Private Const RuleName As String = "VibraCHECK Update"
    Private Const RuleDesc As String = "VibraCHECK Update 10.0 - Programa para actualizar licencias y firmwares a los VibraCHECK"

    ''' <summary>
    ''' Declared field by field to match the layout ShellExecuteEx expects. cbSize is filled from
    ''' Marshal.SizeOf before the call, and hProcess is read back afterwards.
    ''' </summary>
    Public Structure SHELLEXECUTEINFO
        Dim cbSize As Int32
        Dim fMask As Int32
        Dim hwnd As Int32
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> Dim lpVerb As String
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> Dim lpFile As String
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> Dim lpParameters As String
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> Dim lpDirectory As String
        Dim nShow As Int32
        Dim hInstApp As Int32
        Dim lpIDList As Int32
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> Dim lpClass As String
        Dim hkeyClass As Int32
        Dim dwHotKey As Int32
        Dim hIcon As Int32
        Dim hProcess As Int32
    End Structure

    ''' <summary>
    ''' Builds the firewall error text from the code and appends the subcode in parentheses only
    ''' when it is positive; for example, 1100 with subcode 5 ends in "1100 (5)". EnableVisualStyles
    ''' is attempted because this runs without Application.Run, and any failure there is ignored.
    ''' </summary>
    Private Shared Sub ShowFwMsg(ByVal ErrCode As Integer, Optional ByVal ErrSubCode As Integer = 0)
        Dim hWnd As Integer
        Dim Msg As String

        Try
            Application.EnableVisualStyles()
        Catch e As Exception
        End Try
        hWnd = FindWindow(vbNullString, AppTitle)
        Msg = "No se pudo configurar el firewall adecuadamente" + vbCrLf + vbCrLf + "Codigo de error: " + ErrCode.ToString
        If ErrSubCode > 0 Then
            Msg = Msg + " (" + ErrSubCode.ToString + ")"
        End If
        MessageBox(hWnd, Msg, AppTitle, 48)
    End Sub

    ''' <summary>
    ''' Tries to add the firewall rule directly. If that fails on OS major version 6 or later, it
    ''' relaunches the executable with the runas verb and /AdmInstall, waits for that process, and
    ''' reports its exit code. Error codes shown: 1000 when there is no elevation path, 1100 when
    ''' the launch fails (with GetLastError), 1200 when the exit code can't be read, otherwise the
    ''' child's own nonzero code. The function returns 0 on every path.
    ''' </summary>
    Private Shared Function Install() As Integer
        Dim exit_code As Int32

        If FirewallService.AddApp(RuleName, RuleDesc, Application.ExecutablePath) Then Return 0
        If System.Environment.OSVersion.Version.Major >= 6 Then
            Dim UAC_Info As SHELLEXECUTEINFO = Nothing
            UAC_Info.hwnd = FindWindow(vbNullString, AppTitle)
            ' cbSize must hold the structure's marshalled size before ShellExecuteEx reads it.
            UAC_Info.cbSize = System.Runtime.InteropServices.Marshal.SizeOf(UAC_Info)
            UAC_Info.lpVerb = "runas"
            UAC_Info.lpFile = Application.ExecutablePath
            UAC_Info.lpParameters = "/AdmInstall"
            UAC_Info.nShow = 5
            UAC_Info.fMask = &H40

            ' hProcess is filled by ShellExecuteEx and is then used for the wait, the exit code
            ' and CloseHandle.
            If ShellExecuteEx(UAC_Info) Then
                ' Blocks this process until the elevated copy exits, so its exit code is final
                ' when it is read.
                WaitForSingleObject(UAC_Info.hProcess, -1)
                If (GetExitCodeProcess(UAC_Info.hProcess, exit_code)) Then
                    CloseHandle(UAC_Info.hProcess)
                    ' A nonzero child code, such as 2000 from AdmInstall, is shown to the user.
                    If exit_code <> 0 Then ShowFwMsg(exit_code)
                Else
                    ShowFwMsg(1200, GetLastError)
                    CloseHandle(UAC_Info.hProcess)
                End If
            Else
                ShowFwMsg(1100, GetLastError)
            End If
        Else
            ShowFwMsg(1000)
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Runs inside the elevated copy. Its return value becomes that process's exit code, which
    ''' Install reads: 0 means the rule was added, 2000 means it failed.
    ''' </summary>
    Private Shared Function AdmInstall() As Integer
        If FirewallService.AddApp(RuleName, RuleDesc, Application.ExecutablePath) Then Return 0
        Return 2000
    End Function

    Private Declare Function GetLastError Lib "kernel32.dll" () As Int32
    Private Declare Function CloseHandle Lib "kernel32.dll" (ByVal hObject As Int32) As Boolean

    Private Declare Function WaitForSingleObject Lib "kernel32.dll" (ByVal hHandle As Int32, ByVal dwMilliseconds As Int32) As Int32

    Private Declare Function ShellExecuteEx Lib "shell32.dll" _
  Alias "ShellExecuteExA" (ByRef lpExecInfo As SHELLEXECUTEINFO) As Boolean


    Private Declare Function GetExitCodeProcess Lib "kernel32.dll" _
       (ByVal hProcess As Int32, ByRef lpExitCode As Int32) As Boolean

    ''' <summary>
    ''' Exactly one argument equal to /Install or /AdmInstall runs that path and returns its code
    ''' without showing the form. Any other argument, or any other argument count, opens the wizard.
    ''' </summary>
    <STAThread()> Public Shared Function Main(ByVal Arg() As String) As Integer
        If Not Arg Is Nothing AndAlso Arg.Length = 1 Then
            If Arg(0) = "/Install" Then Return Install()
            If Arg(0) = "/AdmInstall" Then Return AdmInstall()
        End If

        Application.Run(New FormMain())
        Return 0
    End Function


#Region "VCKService"

    Private Sub FormMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Starting the service on Load means connect events arrive only after the form's handle
        ' exists, which Invoke requires.
        VCKService.Init()
    End Sub

    Private Sub FormMain_Closed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        ' Stops the service once the form has actually closed; a cancelled close never reaches
        ' this.
        VCKService.[End]()
    End Sub

#End Region


#Region "Botón Cancelar"

    ''' <summary>
    ''' False while a license or firmware is being committed to the device; any close attempt is
    ''' then refused.
    ''' </summary>
    Private m_CloseEnable As Boolean = True
    ''' <summary>
    ''' True while the firmware is being sent; a close attempt then becomes a cancel question.
    ''' </summary>
    Private m_CloseAsk As Boolean = False
    ''' <summary>
    ''' Lock object shared by the cancel question in Closing and by VCKService_OnProgramEnd, so
    ''' setting the cancel flag and reading it do not overlap.
    ''' </summary>
    Private m_CloseLock As String = "VCKCloseLock"

    Private Sub B_Cancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles B_Cancelar.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Closing is unrestricted while disconnected. During a firmware transfer the close is always
    ''' cancelled. A Yes answer only sets m_FirmwareCancel and asks the service to stop; the form
    ''' closes later, when OnProgramEnd arrives carrying -1.
    ''' </summary>
    Private Sub FormMain_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If Not VCKService.Conectado Then Exit Sub
        If Not m_CloseEnable Then
            e.Cancel = True
            MsgBox("No se puede cerrar el VibraCHEK Update en este momento.", MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, RuleName)
        ElseIf m_CloseAsk Then
            e.Cancel = True
            SyncLock m_CloseLock
                If MsgBox("¿Desea cancelar la actualización del FirmWare?", MsgBoxStyle.YesNo, "VibraCHEK Update") = MsgBoxResult.Yes Then
                    m_FirmwareCancel = True
                    VCKService.FirmwareLoadCancel()
                End If
            End SyncLock
        End If
    End Sub

#End Region

#Region "Conectado/Desconectado"

    Private Delegate Sub DOnConnected()

    ''' <summary>
    ''' Any exception from Invoke is swallowed, so a callback that arrives after the form is gone is
    ''' dropped.
    ''' </summary>
    Private Sub VCKService_OnConnected()
        Try
            Me.Invoke(New DOnConnected(AddressOf VCKService_OnConnected_Event))
        Catch e As Exception
        End Try
    End Sub

    Private Sub VCKService_OnConnected_Event()
        Try
            L_Conectado.Show()
            L_Desconectado.Hide()
            L_Conectado.Refresh()
            L_Desconectado.Refresh()
            PB_Estado.Image = IL_Estado.Images(1)
            ' The serial number is formatted by TextoService before display; the other fields are
            ' shown as raw text or numbers.
            m_VckId = VCKService.Ident
            TB_SoftwareName.Text = m_VckId.FirmwareName
            TB_SoftwareVersion.Text = m_VckId.FirmwareVersion.ToString
            TB_HardwareName.Text = m_VckId.HardwareName
            TB_HardwareVersion.Text = m_VckId.HardwareVersion.ToString
            TB_VCSerialNumber.Text = TextoService.NumeroDeSerieToString(m_VckId.SerialNumber)
            ' Next is enabled only while a device is connected; the disconnect handler disables it
            ' again.
            B_Siguiente.Enabled = True
        Catch e As Exception
        End Try
    End Sub

    Private Delegate Sub DOnDisconnected()

    Private Sub VCKService_OnDisconnected()
        Try
            Me.Invoke(New DOnDisconnected(AddressOf VCKService_OnDisconnected_Event))
        Catch e As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Clears every identity field and disables Next, then closes with a message only when
    ''' m_CerrarPorDesconexion is set.
    ''' </summary>
    Private Sub VCKService_OnDisconnected_Event()
        Try
            L_Desconectado.Show()
            L_Conectado.Hide()
            L_Conectado.Refresh()
            L_Desconectado.Refresh()
            PB_Estado.Image = IL_Estado.Images(0)
            TB_SoftwareName.Text = ""
            TB_SoftwareVersion.Text = ""
            TB_HardwareName.Text = ""
            TB_HardwareVersion.Text = ""
            TB_VCSerialNumber.Text = ""
            B_Siguiente.Enabled = False
            If m_CerrarPorDesconexion Then
                Activate()
                ' Pumps pending messages so the activated form repaints before the modal box
                ' blocks.
                System.Windows.Forms.Application.DoEvents()
                MsgBox("No se puede continuar debido a que el VibraCHECK se ha desconectado.", MsgBoxStyle.Critical, RuleName)
                Close()
            End If
        Catch e As Exception
        End Try
    End Sub

#End Region

#Region "Navegación"

    ''' <summary>
    ''' Gates run in order: firmware version first, then battery; only when both pass does the
    ''' selection panel open.
    ''' </summary>
    Private Sub B_Siguiente_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles B_Siguiente.Click
        If Not VersionCheck() Then Exit Sub
        If Not BatteryCheck() Then Exit Sub
        PanelSeleccionInit()
    End Sub

    Private Sub PanelSeleccionInit()
        ' From this panel on, losing the device ends the wizard.
        m_CerrarPorDesconexion = True
        SuspendLayout()
        P_Seleccion.Show()
        P_Conexion.Hide()
        P_Licencia.Hide()
        P_Firmware.Hide()
        B_Siguiente.Enabled = False
        ResumeLayout()
    End Sub

    Private Sub B_Licencia_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles B_Licencia.Click
        PanelLicenciaInit()
    End Sub

    Private Sub B_Firmware_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles B_Firmware.Click
        PanelFirmwareInit()
    End Sub

#End Region

#Region "Licencias"

    Private m_LicItem As LicItem

    ''' <summary>
    ''' ReadLicencias completes asynchronously and reports through OnReadLicenciasEnd.
    ''' </summary>
    Private Sub PanelLicenciaInit()
        SuspendLayout()
        P_Licencia.Show()
        P_Conexion.Hide()
        P_Seleccion.Hide()
        ResumeLayout()
        VCKService.ReadLicencias()
    End Sub

#Region "VCKService"

    ''' <summary>
    ''' One delegate shape serves every service callback that reports only a status value.
    ''' </summary>
    Private Delegate Sub DRppEnd(ByVal Sts As VCKService.RppSts)

    Private Sub VCKService_OnReadLicenciasEnd(ByVal Resultado As VCKService.RppSts)
        Try
            Me.Invoke(New DRppEnd(AddressOf VCKService_OnReadLicenciasEnd_Event), New Object() {Resultado})
        Catch e As Exception
        End Try
    End Sub

    ''' <summary>
    ''' On any non-OK status, ShowErr reports the error and closes the form. An empty license list
    ''' also closes the form after a message. A single license is preselected so it can be loaded
    ''' directly.
    ''' </summary>
    Private Sub VCKService_OnReadLicenciasEnd_Event(ByVal Resultado As VCKService.RppSts)
        CL_Licencia.Hide()
        Activate() : System.Windows.Forms.Application.DoEvents()
        If Resultado <> VCKService.RppSts.OK Then
            ShowErr(Resultado)
            Exit Sub
        End If
        If VCKService.Licencias.Count = 0 Then
            MsgBox("No hay licencias disponibles para el VibraCHECK " + TB_VCSerialNumber.Text + vbCrLf + "Para mayor información contacte a su distribuidor", MsgBoxStyle.Exclamation, RuleName)
            Close()
            Exit Sub
        End If
        LV_Licencias.BeginUpdate()
        For Each Licencia As Entity.VckLic In VCKService.Licencias
            LV_Licencias.Items.Add(New LicItem(Licencia))
        Next
        If LV_Licencias.Items.Count = 1 Then LV_Licencias.Items(0).Selected = True
        LV_Licencias.EndUpdate()
        B_LicenciaCargar.Enabled = True
    End Sub

    Private Sub LV_Licencias_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles LV_Licencias.DoubleClick
        CargarLicencia()
    End Sub

    Private Sub B_LicenciaCargar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles B_LicenciaCargar.Click
        CargarLicencia()
    End Sub

    ''' <summary>
    ''' Requires exactly one selected license and a passing battery check. The item is saved in
    ''' m_LicItem before the list is cleared, because the success message later reads its text.
    ''' Closing and Cancel stay locked until OnSetLicenciasEnd.
    ''' </summary>
    Private Sub CargarLicencia()
        If LV_Licencias.SelectedItems.Count <> 1 Then
            MsgBox("Seleccione una licencia para cargar en el VibraCHECK", MsgBoxStyle.Exclamation, RuleName)
            Exit Sub
        End If
        If Not BatteryCheck() Then Exit Sub

        m_LicItem = LV_Licencias.SelectedItems(0)

        LV_Licencias.Items.Clear()
        LV_Licencias.SelectedItems.Clear()

        CL_Licencia.Show()
        CL_Licencia.BringToFront()
        CL_Licencia.Refresh()
        CL_Licencia.Texto = "Cargando licencia" + vbCrLf + m_LicItem.Nombre
        B_LicenciaCargar.Enabled = False

        m_CloseEnable = False
        B_Cancelar.Enabled = False

        VCKService.SetLicencia(m_LicItem.Licencia)
    End Sub

    Private Sub VCKService_OnSetLicenciasEnd(ByVal Resultado As VCKService.RppSts)
        Try
            Me.Invoke(New DRppEnd(AddressOf VCKService_OnSetLicenciasEnd_Event), New Object() {Resultado})
        Catch e As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Unlocks closing before checking the status, so the error path can close the form. On
    ''' success, the disconnect message is disabled before Reset, then the success message is shown
    ''' and the form closes.
    ''' </summary>
    Private Sub VCKService_OnSetLicenciasEnd_Event(ByVal Resultado As VCKService.RppSts)
        CL_Licencia.Hide()
        Activate() : System.Windows.Forms.Application.DoEvents()
        m_CloseEnable = True
        B_Cancelar.Enabled = True
        If Resultado <> VCKService.RppSts.OK Then
            ShowErr(Resultado)
            Exit Sub
        End If
        m_CerrarPorDesconexion = False
        VCKService.Reset()
        MsgBox("Licencia:" + vbCrLf + vbCrLf + m_LicItem.NombreParaMensaje + vbCrLf + vbCrLf + "Cargada satisfactoriamente", MsgBoxStyle.Information, RuleName)
        Close()
    End Sub

#End Region

    ''' <summary>
    ''' List row for one license. The text is the model label, chosen by channel count (1 gives the
    ''' 100 label, anything else the 200 label). Subitems hold the model name, the license type, and
    ''' the expiry date, or "---" for permanent licenses. ImageIndex is 1 for permanent and 0 for
    ''' temporary.
    ''' </summary>
    Private Class LicItem
        Inherits System.Windows.Forms.ListViewItem

        Private m_VckLic As Entity.VckLic

        Public Sub New(ByVal Value As Entity.VckLic)
            m_VckLic = Value
            If m_VckLic.CantidadDeCanales = 1 Then
                Text = "VIBRACHECK 100"
            Else
                Text = "VIBRACHECK 200"
            End If
            SubItems.Add(m_VckLic.NombreDelModelo)
            If m_VckLic.Licencia = Entity.VckLic.TipoDeLicencia.Permanente Then
                SubItems.Add("Permanente")
                SubItems.Add("---")
                ImageIndex = 1
            Else
                SubItems.Add("Temporal")
                SubItems.Add(m_VckLic.FechaDeVencimiento.ToShortDateString())
                ImageIndex = 0
            End If
        End Sub

        Public ReadOnly Property Licencia() As Entity.VckLic
            Get
                Return m_VckLic
            End Get
        End Property

        ''' <summary>
        ''' Two-line label: "label - model" on the first line, then the license type. Only temporary
        ''' licenses append SubItems(3), the expiry date, so the "---" placeholder never appears.
        ''' </summary>
        Public Function Nombre() As String
            If m_VckLic.Licencia = Entity.VckLic.TipoDeLicencia.Permanente Then
                Return Text + " - " + SubItems(1).Text + vbCrLf + SubItems(2).Text
            End If
            Return Text + " - " + SubItems(1).Text + vbCrLf + SubItems(2).Text + " " + SubItems(3).Text
        End Function

        ''' <summary>
        ''' Same text as Nombre, with each line indented by two spaces to fit inside the success
        ''' message.
        ''' </summary>
        Public Function NombreParaMensaje() As String
            If m_VckLic.Licencia = Entity.VckLic.TipoDeLicencia.Permanente Then
                Return "  " + Text + " - " + SubItems(1).Text + vbCrLf + "  " + SubItems(2).Text
            End If
            Return "  " + Text + " - " + SubItems(1).Text + vbCrLf + "  " + SubItems(2).Text + " " + SubItems(3).Text
        End Function
    End Class

#End Region

#Region "Firmwares"

    Private m_FwItem As FwItem

    Private Sub PanelFirmwareInit()
        SuspendLayout()
        P_Firmware.Show()
        P_Conexion.Hide()
        P_Seleccion.Hide()
        P_Licencia.Hide()
        ResumeLayout()
        ' ReadFirmwares completes through OnReadFirmwaresEnd.
        VCKService.ReadFirmwares()
    End Sub

#Region "VCKService"

    Private Sub VCKService_OnReadFirmwaresEnd(ByVal Resultado As VCKService.RppSts)
        Try
            Me.Invoke(New DRppEnd(AddressOf VCKService_OnReadFirmwaresEnd_Event), New Object() {Resultado})
        Catch e As Exception
        End Try
    End Sub

    ''' <summary>
    ''' CL_Firmware is hidden on every exit path. An empty firmware list is reported as an
    ''' unregistered device, and the form closes. ShowPrgName is evaluated once, before any rows are
    ''' built, so every row uses the same label format.
    ''' </summary>
    Private Sub VCKService_OnReadFirmwaresEnd_Event(ByVal Resultado As VCKService.RppSts)
        Activate() : System.Windows.Forms.Application.DoEvents()
        If Resultado <> VCKService.RppSts.OK Then
            CL_Firmware.Hide()
            ShowErr(Resultado)
            Exit Sub
        End If
        If VCKService.Firmwares.Count = 0 Then
            CL_Firmware.Hide()
            MsgBox("El VibraCHECK " + TB_VCSerialNumber.Text + " no se encuentra registrado," + vbCrLf + "para mayor información contacte a su distribuidor", MsgBoxStyle.Exclamation, RuleName)
            Close()
            Exit Sub
        End If
        LV_Firmwares.BeginUpdate()
        Dim bShowName As Boolean = ShowPrgName()
        For Each Firmware As Entity.PrgHdr In VCKService.Firmwares
            LV_Firmwares.Items.Add(New FwItem(Firmware, bShowName))
        Next
        If LV_Firmwares.Items.Count = 1 Then LV_Firmwares.Items(0).Selected = True
        LV_Firmwares.EndUpdate()
        B_FirmwareCargar.Enabled = True
        CL_Firmware.Hide()
    End Sub

    Private Sub LV_Firmwares_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles LV_Firmwares.DoubleClick
        CargarFirmware()
    End Sub

    Private Sub B_FirmwareCargar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles B_FirmwareCargar.Click
        CargarFirmware()
    End Sub

#End Region

#Region "Opciones del Firmware"

    ''' <summary>
    ''' Properties is offered only when exactly one firmware is selected.
    ''' </summary>
    Private Sub CM_Firmware_Popup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CM_Firmware.Popup
        If LV_Firmwares.SelectedItems.Count = 1 Then
            MI_Propiedades.Enabled = True
        Else
            MI_Propiedades.Enabled = False
        End If

    End Sub


    ''' <summary>
    ''' Shows the selected header in a modal FormFirmware and disposes the dialog once it returns.
    ''' </summary>
    Private Sub MI_Propiedades_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_Propiedades.Click
        Dim Firmware As FwItem
        Dim Frm As Aplication.FormFirmware

        If LV_Firmwares.SelectedItems.Count <> 1 Then Exit Sub
        Firmware = LV_Firmwares.SelectedItems(0)
        Frm = New Aplication.FormFirmware(Firmware.FirmwareHeader)
        Frm.ShowDialog()
        Frm.Dispose()

    End Sub

#End Region

    ''' <summary>
    ''' Requires exactly one selection and a passing battery check, then keeps the item in m_FwItem
    ''' before clearing the list. ReadFirmware downloads the chosen image; closing is still allowed
    ''' during the download.
    ''' </summary>
    Private Sub CargarFirmware()
        If LV_Firmwares.SelectedItems.Count <> 1 Then
            MsgBox("Seleccione un Firmware para cargar en el VibraCHECK", MsgBoxStyle.Exclamation, RuleName)
            Exit Sub
        End If
        If Not BatteryCheck() Then Exit Sub

        m_FwItem = LV_Firmwares.SelectedItems(0)

        LV_Firmwares.Items.Clear()
        LV_Firmwares.SelectedItems.Clear()

        CL_Firmware.Show()
        CL_Firmware.BringToFront()
        CL_Firmware.Refresh()
        CL_Firmware.Texto = "Descargando firmware " + m_FwItem.Nombre + "..."
        B_FirmwareCargar.Enabled = False
        VCKService.ReadFirmware(m_FwItem.FirmwareHeader)
    End Sub

    ''' <summary>
    ''' Program names are shown only when at least two firmwares exist and some name differs from
    ''' the first. For example, A, A, B returns True at index 2; A, A returns False; and a single
    ''' entry returns False.
    ''' </summary>
    Private Function ShowPrgName() As Boolean
        If VCKService.Firmwares.Count <= 1 Then Return False

        Dim PrgName As String = VCKService.Firmwares(0).PrgName
        For n As Int32 = 1 To VCKService.Firmwares.Count - 1
            If VCKService.Firmwares(n).PrgName <> PrgName Then Return True
        Next
        Return False
    End Function

    Private Sub VCKService_OnReadFirmwareEnd(ByVal Resultado As VCKService.RppSts)
        Try
            Me.Invoke(New DRppEnd(AddressOf VCKService_OnReadFirmwareEnd_Event), New Object() {Resultado})
        Catch e As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Once the download succeeds, the overlay switches to the send text and the percentage label
    ''' starts at 0%. m_CloseAsk is set before FirmwareLoadInit, so a close attempt during the
    ''' transfer asks whether to cancel.
    ''' </summary>
    Private Sub VCKService_OnReadFirmwareEnd_Event(ByVal Resultado As VCKService.RppSts)
        Activate() : System.Windows.Forms.Application.DoEvents()
        If Resultado <> VCKService.RppSts.OK Then
            CL_Firmware.Hide()
            ShowErr(Resultado)
            Exit Sub
        End If

        CL_Firmware.Texto = "Enviando el firmware " + m_FwItem.Nombre + vbCrLf + "al VibraCHECK..."
        CL_Firmware.ShowTexto()
        L_Porcentaje.Text = "0%"
        L_Porcentaje.Show()
        L_Porcentaje.BringToFront()
        L_Porcentaje.Cursor = System.Windows.Forms.Cursors.WaitCursor
        m_CloseAsk = True

        VCKService.FirmwareLoadInit()
    End Sub

#Region "ServicioTCP"

    Private Delegate Sub DOnProgramProgress(ByVal progreso As Int32)

    Private Sub VCKService_OnProgramProgress(ByVal progreso As Int32)
        Try
            Me.Invoke(New DOnProgramProgress(AddressOf VCKService_OnProgramProgress_Event), New Object() {progreso})
        Catch e As Exception

        End Try
    End Sub

    Private Sub VCKService_OnProgramProgress_Event(ByVal progreso As Int32)
        ' The value is shown as received and is not clamped.
        L_Porcentaje.Text = progreso.ToString + "%"
    End Sub

    ''' <summary>
    ''' Set under m_CloseLock when the user confirms the cancel; OnProgramEnd then replaces the
    ''' service's result with -1.
    ''' </summary>
    Private m_FirmwareCancel As Boolean = False

    Private Delegate Sub DOnProgramEnd(ByVal resultado As Integer)

    ''' <summary>
    ''' Reads the cancel flag under the same lock used by the cancel question, so a confirmed cancel
    ''' always produces -1 before the result reaches the UI thread.
    ''' </summary>
    Private Sub VCKService_OnProgramEnd(ByVal resultado As Int32)
        Try
            SyncLock m_CloseLock
                If m_FirmwareCancel Then resultado = -1
            End SyncLock
            Me.Invoke(New DOnProgramEnd(AddressOf VCKService_OnProgramEnd_Event), New Object() {resultado})
        Catch e As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Result 2 moves on to the commit step, 0 reports a communication error, and any other value,
    ''' including -1 after a cancel, closes silently. m_CloseAsk is cleared first, so these Close
    ''' calls are not turned into the cancel question.
    ''' </summary>
    Private Sub VCKService_OnProgramEnd_Event(ByVal resultado As Int32)
        m_CloseAsk = False

        ' The commit cannot be interrupted: closing is locked and the disconnect message is
        ' disabled before SetFirmware runs.
        If resultado = 2 Then
            B_Cancelar.Enabled = False
            m_CloseEnable = False
            m_CerrarPorDesconexion = False
            L_Porcentaje.Text = "100%"
            CL_Firmware.Texto = "Iniciando la actualización del firmware " + m_FwItem.Nombre + "..."
            VCKService.SetFirmware()

        ElseIf resultado = 0 Then
            MsgBox("Error de comunicación con VibraCHECK," + vbCrLf + "intente actualizar el firmware nuevamente", MsgBoxStyle.Critical, "VibraCHEK Update")

            Me.Close()
        Else
            Me.Close()
        End If

    End Sub

#End Region

    Private Sub VCKService_OnSetFirmwareEnd(ByVal Resultado As VCKService.RppSts)
        Try
            Me.Invoke(New DRppEnd(AddressOf VCKService_OnSetFirmwareEnd_Event), New Object() {Resultado})
        Catch e As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Restores closing before reporting, so both ShowErr and the success path can close the form.
    ''' </summary>
    Private Sub VCKService_OnSetFirmwareEnd_Event(ByVal Resultado As VCKService.RppSts)
        CL_Firmware.Hide()
        L_Porcentaje.Hide()

        m_CloseEnable = True
        B_Cancelar.Enabled = True
        Activate() : System.Windows.Forms.Application.DoEvents()
        If Resultado <> VCKService.RppSts.OK Then
            ShowErr(Resultado)
            Exit Sub
        End If
        MsgBox("Firmware enviado correctamente" + vbCrLf + "Espere a que el VibraCHECK termine su proceso de actualización.", MsgBoxStyle.Information, RuleName)
        Close()
    End Sub

    ''' <summary>
    ''' List row for one firmware header. Text holds "Versión n" and the language on separate lines,
    ''' with the program name on top when ShowName is True. The description goes into the first
    ''' subitem.
    ''' </summary>
    Private Class FwItem
        Inherits System.Windows.Forms.ListViewItem

        Private m_Fw As Entity.PrgHdr

        Public Sub New(ByVal Value As Entity.PrgHdr, ByVal ShowName As Boolean)
            m_Fw = Value
            If ShowName Then
                Text = m_Fw.PrgName + vbCrLf + "Versión " + m_Fw.PrgVersion.ToString + vbCrLf + m_Fw.PrgIdioma
            Else
                Text = "Versión " + m_Fw.PrgVersion.ToString + vbCrLf + m_Fw.PrgIdioma
            End If
            SubItems.Add(m_Fw.PrgDescription)
            ImageIndex = 0
        End Sub

        Public ReadOnly Property FirmwareHeader() As Entity.PrgHdr
            Get
                Return m_Fw
            End Get
        End Property

        ''' <summary>
        ''' Single-line label used in overlay messages; for example, version 31 with language ES
        ''' gives "Versión 31 - ES".
        ''' </summary>
        Public ReadOnly Property Nombre() As String
            Get
                Return "Versión " + m_Fw.PrgVersion.ToString + " - " + m_Fw.PrgIdioma
            End Get
        End Property
    End Class

#End Region

#Region "VCKService General"

    ''' <summary>
    ''' Maps a service status to a message and closes the form on every path. For ErrVersion, the
    ''' link comes from GetURL, but it is replaced by the built-in one unless it is a non-empty
    ''' absolute http or https URI. After a Yes answer it is opened with Process.Start, and the form
    ''' closes immediately either way.
    ''' </summary>
    Private Sub ShowErr(ByVal Resultado As VCKService.RppSts)
        Dim Msg As String
        Select Case Resultado
            Case VCKService.RppSts.ErrVersion
                Dim URL As String = VCKService.GetURL
                Dim Destino As System.Uri = Nothing

                If URL Is Nothing OrElse URL.Length = 0 _
                    OrElse Not System.Uri.TryCreate(URL, System.UriKind.Absolute, Destino) _
                    OrElse (Destino.Scheme <> System.Uri.UriSchemeHttp AndAlso Destino.Scheme <> System.Uri.UriSchemeHttps) Then
                    URL = "http://www.updates.example/Software/VibracheckUpdate.zip"
                End If
                Msg = "Para realizar la actualización es necesario utilizar la última versión del VibraCHECK Update." + vbCrLf + _
                    "¿Desea descargarla desde " + URL + " ?"
                If MsgBox(Msg, MsgBoxStyle.Critical + MsgBoxStyle.YesNo, FormMain.RuleName) = MsgBoxResult.Yes Then
                    Try
                        Process.Start(URL)
                    Catch ex As Exception
                        MsgBox("Error al intentar abrir el sitio" + vbCrLf + URL, MsgBoxStyle.OKOnly Or MsgBoxStyle.Critical, RuleName)
                    End Try
                End If
                Close()
                Exit Sub

            Case VCKService.RppSts.ErrErrCode,
            VCKService.RppSts.ErrIdent,
            VCKService.RppSts.ErrChk,
            VCKService.RppSts.ErrSend,
            VCKService.RppSts.ErrRecv,
            VCKService.RppSts.ErrFuccion,
            VCKService.RppSts.ErrParametros,
            VCKService.RppSts.ErrFctCode,
            VCKService.RppSts.ErrFctLen

                Msg = "Error de comunicación con el el centro de VibraCHECK Update"

            Case VCKService.RppSts.ErrDns,
            VCKService.RppSts.ErrConnect

                Msg = "No se puede establecer la comunicación con el centro de VibraCHECK Update." + vbCrLf + vbCrLf + _
                    "Compruebe que su computadora tenga acceso a Internet." + vbCrLf + _
                    "Si tiene acceso a Internet y el problema persiste puede deberse a que" + vbCrLf + _
                    "la red en la que se encuentra conectado tiene restringido el acceso." + vbCrLf + _
                    "Intente la actualización de desde una red sin restricciones de acceso."

            Case VCKService.RppSts.ErrSocket
                Msg = "No se puede iniciar la comunicación con el centro de VibraCHECK Update" + vbCrLf + _
                    "debido a un problema interno en su computadora." + vbCrLf + _
                    "Intente realizar la operación desde otra computadora."

            Case VCKService.RppSts.ErrLicenciasRead
                Msg = "No se pudieron leer las licencias disponibles para el VibraCHECK."
            Case VCKService.RppSts.ErrLicenciaSet
                Msg = "No se pudo cargar la licencia seleccionada para el VibraCHECK."
            Case VCKService.RppSts.ErrFirmwaresRead
                Msg = "No se pudieron leer los firmwares disponibles para el VibraCHECK."
            Case VCKService.RppSts.ErrFirmwareRead
                Msg = "No se pudo descargar el firmware selecionado para el VibraCHECK"
            Case VCKService.RppSts.ErrFirmwareComit
                Msg = "No se pudo concretar la actialización del firmware selecionado para el VibraCHECK"
        End Select
        ' The window title carries the numeric status value, so every error is reported with its
        ' code.
        MsgBox(Msg, MsgBoxStyle.Critical, RuleName + " (Error: " + CInt(Resultado).ToString + ")")
        Close()
    End Sub

#Region "Version Chequeck"

    ''' <summary>
    ''' Only devices whose firmware version is 30 or higher can be updated; 29, for example, is
    ''' rejected.
    ''' </summary>
    Private Function VersionCheck() As Boolean
        If VCKService.Ident.FirmwareVersion >= 30 Then Return True
        MsgBox("No es posible actualizar este modelo de VibraCHECK", MsgBoxStyle.Critical, RuleName)
        Return False
    End Function

    Private Sub LL_ControlDeVersion_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LL_ControlDeVersion.LinkClicked
        Try
            System.Diagnostics.Process.Start("http://www.updates.example/Software/Vibracheck-ControlDeVersiones.pdf")
            ' The link is marked as visited only when Process.Start did not throw.
            e.Link.Visited = True
        Catch ex As Exception
            MsgBox("Error al intentar abrir el sitio" + vbCrLf + "http://www.updates.example/Software/Vibracheck-ControlDeVersiones.pdf", MsgBoxStyle.OKOnly Or MsgBoxStyle.Critical, RuleName)
        End Try
    End Sub

    ''' <summary>
    ''' When charge and voltage both read 0, the user is told to connect the charger and the check
    ''' passes. Otherwise, a charge below 25 or a voltage below 7000 fails the check; for example,
    ''' charge 40 with voltage 6900 is refused, because either limit alone is enough.
    ''' </summary>
    Private Function BatteryCheck() As Boolean
        If VCKService.BatCarga = 0 AndAlso VCKService.BatTension = 0 Then
            MsgBox("Conecte el cargador de baterías para continuar," + vbCrLf + vbCrLf + "IMPORTANTE: Mantenga conectado el cargador durante todo el procedimiento", MsgBoxStyle.Information, RuleName)
            Return True
        End If
        If VCKService.BatCarga < 25 Or VCKService.BatTension < 7000 Then
            MsgBox("No se puede continuar debido a que el VibraCHECK tiene BAJAS BATERÍAS," + vbCrLf + "cargue el equipo y vuelva a intentarlo más tarde.", MsgBoxStyle.Critical, RuleName)
            Return False
        End If
        Return True
    End Function
#End Region

#End Region

End Class
