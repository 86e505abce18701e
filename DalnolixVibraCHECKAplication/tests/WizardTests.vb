''' <summary>
''' The wizard's jobs, driven from FormMain's controls with the device and the update centre's
''' stand-ins, as the README starts them.
''' </summary>
Public Class WizardTests
    ''' <summary>
    ''' Opens FormMain, presses Siguiente and waits for the selection panel. With the shipped device
    ''' values the checks pass, so the later tests start from that panel.
    ''' </summary>
    Private Shared Sub Seleccion(ByVal Banco As Banco)
        Banco.Abrir()
        Banco.Pulsar("B_Siguiente")
        Banco.Esperar(Function() Banco.Control(Of Panel)("P_Seleccion").Visible)
    End Sub

    ''' <summary>
    ''' Opens the firmware panel and waits for the centre's two firmwares.
    ''' </summary>
    Private Shared Function Firmwares(ByVal Banco As Banco) As ListView
        Seleccion(Banco)
        Banco.Pulsar("B_Firmware")
        Dim Lista As ListView = Banco.Control(Of ListView)("LV_Firmwares")
        ' Waiting on the count, rather than a fixed delay, allows for however long the centre
        ' takes to answer.
        Banco.Esperar(Function() Lista.Items.Count = 2)
        Return Lista
    End Function

    <Theory>
    <InlineData("firmware_version=29", "No es posible actualizar este modelo de VibraCHECK", False)>
    <InlineData("battery_voltage=6999", "BAJAS BATERÍAS", False)>
    <InlineData("battery_charge=0;battery_voltage=0", "Conecte el cargador de baterías para continuar", True)>
    <InlineData("", Nothing, True)>
    Public Sub SiguienteChecksTheVersionAndTheBattery(ByVal Cambios As String, ByVal Aviso As String, ByVal Sigue As Boolean)
        ' Cambios swaps in the device lines under test, and the empty case keeps the shipped
        ' values.
        Using Banco As New Banco(Centro:=False, Cambios:=Cambios)
            Banco.Abrir()
            Banco.Pulsar("B_Siguiente")
            ' A Nothing Aviso means no message box is expected. Otherwise the box is answered OK
            ' before the panels are checked.
            If Aviso IsNot Nothing Then Assert.Contains(Aviso, Banco.Mensaje())
            ' Sigue picks the panel that must end up visible: selection when the wizard moves on,
            ' connection when it stays. The third case warns and still moves on.
            Banco.Esperar(Function() Banco.Control(Of Panel)("P_Seleccion").Visible = Sigue AndAlso Banco.Control(Of Panel)("P_Conexion").Visible = Not Sigue)
        End Using
    End Sub

    <Fact>
    Public Sub ADeviceThatBoughtNothingIsToldSoAndTheWizardCloses()
        Using Banco As New Banco()
            Seleccion(Banco)
            Banco.Pulsar("B_Licencia")
            ' Without a Compras file, the centre starts with no purchases for serial 40233.
            Assert.Equal("VibraCHECK Update: No hay licencias disponibles para el VibraCHECK 40233" + vbCrLf + "Para mayor información contacte a su distribuidor", Banco.Mensaje())
            ' Cerrado waits up to 30 seconds for FormClosed, so a wizard that stays open fails
            ' here.
            Assert.True(Banco.Cerrado())
        End Using
    End Sub

    <Fact>
    Public Sub ABoughtLicenceIsListedLoadedIntoTheDeviceAndShown()
        Dim Compras As String = Path.GetTempFileName()
        ' The purchases map the serial number to licences. Type 0 is expected to be listed as
        ' Temporal.
        File.WriteAllText(Compras, "{""40233"": [{""type"": 0, ""channels"": 2, ""expiry"": ""2027-06-30"", ""model"": ""VCK 200 Pro""}]}")
        Using Banco As New Banco(Compras:=Compras)
            Seleccion(Banco)
            Banco.Pulsar("B_Licencia")
            Dim Lista As ListView = Banco.Control(Of ListView)("LV_Licencias")
            Banco.Esperar(Function() Lista.Items.Count = 1)
            ' The expected expiry uses the current culture's short date, so it follows the
            ' machine's locale.
            Dim Fecha As String = New Date(2027, 6, 30).ToShortDateString()
            Assert.Equal({"VIBRACHECK 200", "VCK 200 Pro", "Temporal", Fecha}, Banco.Leer(Function() Lista.Items(0).SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(s) s.Text).ToArray()))

            ' Loading with nothing selected must only warn.
            Banco.EnUI(Sub() Lista.Items(0).Selected = False)
            Banco.Pulsar("B_LicenciaCargar")
            Assert.Equal("VibraCHECK Update: Seleccione una licencia para cargar en el VibraCHECK", Banco.Mensaje())

            Banco.EnUI(Sub() Lista.Items(0).Selected = True)
            Banco.Pulsar("B_LicenciaCargar")
            Assert.Equal("VibraCHECK Update: Licencia:" + vbCrLf + vbCrLf + "  VIBRACHECK 200 - VCK 200 Pro" + vbCrLf + "  Temporal " + Fecha + vbCrLf + vbCrLf + "Cargada satisfactoriamente", Banco.Mensaje())
            Assert.True(Banco.Cerrado())
            ' The model turning up in the device file shows the licence was written to the device,
            ' not only reported.
            Assert.Equal("VCK 200 Pro", Banco.Dato("licence_model"))
        End Using
        File.Delete(Compras)
    End Sub

    <Fact>
    Public Sub AFirmwareIsListedShownAndLoadedWithItsProgress()
        Using Banco As New Banco()
            Dim Lista As ListView = Firmwares(Banco)
            Assert.Equal({"Versión 32" + vbCrLf + "Español", "Versión 32" + vbCrLf + "English"}, Banco.Leer(Function() Lista.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray()))

            ' Selecting and clicking run in one call, in order, on the form's thread, and
            ' FormFirmware opens without holding the test.
            Banco.EnUI(Sub()
                           Lista.Items(0).Selected = True
                           Banco.Control(Of MenuItem)("MI_Propiedades").PerformClick()
                       End Sub)
            Dim Propiedades As Form = Banco.Ventana("FormFirmware")
            Dim Campos() As String = {"TB_FwNombre", "TB_FwVersion", "TB_FwIdioma", "TB_FwDescripcion", "TB_HwNombre", "TB_HwVersion"}
            ' FormFirmware fills its boxes in Load, so the test waits for the last box before
            ' reading all six.
            Banco.Esperar(Function() Banco.Control(Of TextBox)("TB_HwVersion", Propiedades).Text <> "")
            Assert.Equal({"VCK-FW", "32", "Español", "Analizador de vibraciones, versión 32", "VCK-HW", "2"},
                Banco.Leer(Propiedades, Function() Campos.Select(Function(c) Banco.Control(Of TextBox)(c, Propiedades).Text).ToArray()))
            Propiedades.BeginInvoke(New Action(AddressOf Propiedades.Close))

            ' With the selection cleared, the next load only warns.
            Banco.EnUI(Sub() Lista.SelectedItems.Clear())
            Banco.Pulsar("B_FirmwareCargar")
            Assert.Equal("VibraCHECK Update: Seleccione un Firmware para cargar en el VibraCHECK", Banco.Mensaje())

            Banco.EnUI(Sub() Lista.Items(1).Selected = True)
            Banco.Pulsar("B_FirmwareCargar")
            Dim Porcentajes As New List(Of Integer)
            Dim Porcentaje As Label = Banco.Control(Of Label)("L_Porcentaje")
            ' The label is sampled every 20 ms until the final message box appears. A hidden label
            ' adds nothing.
            Do While Banco.Abierta("MessageBoxForm") Is Nothing
                Dim Texto As String = Banco.Leer(Function() If(Porcentaje.Visible, Porcentaje.Text, ""))
                ' For example, 45% becomes 45.
                If Texto <> "" Then Porcentajes.Add(CInt(Texto.TrimEnd("%"c)))
                Thread.Sleep(20)
            Loop
            ' The samples must never go down, and more than three distinct values show the
            ' progress advancing instead of jumping to the end.
            Assert.Equal(Porcentajes.OrderBy(Function(p) p), Porcentajes)
            Assert.True(Porcentajes.Distinct().Count() > 3)
            Assert.StartsWith("VibraCHECK Update: Firmware enviado correctamente", Banco.Mensaje())
            Assert.True(Banco.Cerrado())
            ' The second item was chosen, so the device's firmware_version goes from 31 to 32.
            Assert.Equal("32", Banco.Dato("firmware_version"))
        End Using
    End Sub

    <Fact>
    Public Sub ClosingDuringTheTransferAsksAndYesCancelsIt()
        Using Banco As New Banco()
            Dim Lista As ListView = Firmwares(Banco)
            Banco.EnUI(Sub() Lista.Items(1).Selected = True)
            Banco.Pulsar("B_FirmwareCargar")
            Dim Porcentaje As Label = Banco.Control(Of Label)("L_Porcentaje")
            ' A value above 0% shows that the transfer is under way before the form is closed.
            Banco.Esperar(Function() Porcentaje.Visible AndAlso Porcentaje.Text <> "0%")
            Banco.EnUI(Sub() Banco.Form.Close())
            Assert.Equal("VibraCHEK Update: ¿Desea cancelar la actualización del FirmWare?", Banco.Mensaje(DialogResult.Yes))
            Assert.True(Banco.Cerrado())
            ' After cancelling, the version stays at 31 and the .img file next to the device file
            ' is gone.
            Assert.Equal("31", Banco.Dato("firmware_version"))
            Assert.False(File.Exists(Banco.Dispositivo + ".img"))
        End Using
    End Sub

    ''' <summary>
    ''' Datos is the centre's data, where the centre runs.
    ''' </summary>
    <Theory>
    <InlineData(False, Nothing, "VibraCHECK Update (Error: 6): No se puede establecer la comunicación con el centro de VibraCHECK Update.")>
    <InlineData(True, "{""min_client_version"": 1001, ""newer_client_url"": ""http://localhost/nuevo.zip"", ""devices"": {}}",
        "VibraCHECK Update: Para realizar la actualización es necesario utilizar la última versión del VibraCHECK Update." + vbCrLf + "¿Desea descargarla desde http://localhost/nuevo.zip ?")>
    Public Sub TheCentresFailuresAreShownAndTheWizardCloses(ByVal Centro As Boolean, ByVal Datos As String, ByVal Aviso As String)
        Dim Archivo As String = Path.GetTempFileName()
        ' The file is created in both cases. With Centro False, no centre reads it.
        File.WriteAllText(Archivo, Datos)
        Using Banco As New Banco(Centro:=Centro, Datos:=Archivo)
            Seleccion(Banco)
            Banco.Pulsar("B_Firmware")
            ' No turns down the offered download. StartsWith lets each message carry more text
            ' after the expected part.
            Assert.StartsWith(Aviso, Banco.Mensaje(DialogResult.No))
            Assert.True(Banco.Cerrado())
        End Using
        File.Delete(Archivo)
    End Sub

    <Fact>
    Public Sub LosingTheDeviceAfterTheConnectionPanelEndsTheWizard()
        Using Banco As New Banco(Centro:=False)
            Seleccion(Banco)
            ' Unplugging while the selection panel shows must end the wizard with this message and
            ' close FormMain.
            File.Delete(Banco.Dispositivo)
            Assert.Equal("VibraCHECK Update: No se puede continuar debido a que el VibraCHECK se ha desconectado.", Banco.Mensaje())
            Assert.True(Banco.Cerrado())
        End Using
    End Sub
End Class
