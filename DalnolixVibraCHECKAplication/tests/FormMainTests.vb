Imports System.Drawing

Public Class FormMainTests
    <Fact>
    Public Sub ConnectionShowsTheDeviceAndUnpluggingClearsIt()
        ' Centro:=False starts no update centre, since connecting and unplugging only need the
        ' device file that Banco writes.
        Using Banco As New Banco(Centro:=False)
            Banco.Abrir()
            Dim Estado As PictureBox = Banco.Control(Of PictureBox)("PB_Estado")
            Dim Imagenes As ImageList = Banco.Control(Of ImageList)("IL_Estado")
            Dim Campos() As String = {"TB_SoftwareName", "TB_SoftwareVersion", "TB_HardwareName", "TB_HardwareVersion", "TB_VCSerialNumber"}
            ' The serial number goes through TextoService instead of being written out, so the
            ' expected text follows that format.
            Assert.Equal({"VCK-FW", "31", "VCK-HW", "2", TextoService.NumeroDeSerieToString(40233)},
                Banco.Leer(Function() Campos.Select(Function(c) Banco.Control(Of TextBox)(c).Text).ToArray()))
            ' The images are compared by their top-left pixel. Index 1 of the list is expected
            ' while connected, and index 0 after unplugging.
            Assert.Equal(Banco.Leer(Function() CType(Imagenes.Images(1), Bitmap).GetPixel(0, 0)), Banco.Leer(Function() CType(Estado.Image, Bitmap).GetPixel(0, 0)))
            Assert.True(Banco.Leer(Function() Banco.Control(Of Label)("L_Conectado").Visible))

            ' The test unplugs the device by deleting the file that Banco wrote. Every field must
            ' then clear, and Siguiente must turn off.
            File.Delete(Banco.Dispositivo)
            Banco.Esperar(Function() Not Banco.Control(Of Button)("B_Siguiente").Enabled)
            Assert.Equal({"", "", "", "", ""}, Banco.Leer(Function() Campos.Select(Function(c) Banco.Control(Of TextBox)(c).Text).ToArray()))
            Assert.Equal(Banco.Leer(Function() CType(Imagenes.Images(0), Bitmap).GetPixel(0, 0)), Banco.Leer(Function() CType(Estado.Image, Bitmap).GetPixel(0, 0)))
        End Using
    End Sub
End Class
