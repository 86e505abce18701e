Imports System.Reflection
Imports Dalnolix.VibraCHECK.Service

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The bench of a test: a copy of the device stand-in's data, plugged in, the update-centre
''' stand-in listening where the settings point, and FormMain on a thread of its own, driven
''' through its controls, with its message boxes read and answered.
''' </summary>
Public NotInheritable Class Banco
    Implements IDisposable

    Public Shared ReadOnly Carpeta As String = Path.GetDirectoryName(GetType(Banco).Assembly.Location)
    Public Shared ReadOnly Raiz As String = Path.GetFullPath(Path.Combine(Carpeta, "..", "..", "..", "..", ".."))
    Public ReadOnly Dispositivo As String = Path.GetTempFileName()
    Public Form As FormMain
    Private m_Centro As Process
    Private ReadOnly m_Cerrado As New ManualResetEventSlim()

    ''' <summary>
    ''' Cambios are key=value lines, separated by ;, that replace the shipped device's.
    ''' </summary>
    Public Sub New(Optional ByVal Centro As Boolean = True, Optional ByVal Datos As String = Nothing, Optional ByVal Compras As String = Nothing, Optional ByVal Cambios As String = "")
        Dim SinManejadores As New VCKService()
        Dim Lineas As List(Of String) = File.ReadAllLines(Path.Combine(Raiz, "stubs", "device.conf")).ToList()
        For Each Cambio As String In Cambios.Split({";"c}, StringSplitOptions.RemoveEmptyEntries)
            Lineas.RemoveAll(Function(Linea) Linea.StartsWith(Cambio.Split("="c)(0) + "="))
            Lineas.Add(Cambio)
        Next
        File.WriteAllLines(Me.Dispositivo, Lineas)
        Environment.SetEnvironmentVariable("VCK_DEVICE", Me.Dispositivo)
        If Not Centro Then Exit Sub
        Dim Puerto As String = System.Configuration.ConfigurationManager.AppSettings("VckUpdatePort")
        Dim Inicio As New ProcessStartInfo("python3", String.Join(" ", Path.Combine(Raiz, "stubs", "centre", "centre.py"),
            If(Datos, Path.Combine(Raiz, "stubs", "centre", "centre.json")), Puerto, Compras))
        Inicio.UseShellExecute = False
        Inicio.RedirectStandardOutput = True
        m_Centro = Process.Start(Inicio)
        Assert.Equal("centre listening", m_Centro.StandardOutput.ReadLine())
    End Sub

    ''' <summary>
    ''' One thread runs the forms of every test, as the program runs its forms on one.
    ''' </summary>
    Private Shared ReadOnly Anfitrion As Control = IniciarUI()

    Private Shared Function IniciarUI() As Control
        ' Mono's X11 driver writes every X error, with its stack, to standard output, which
        ' nothing reads while dotnet test builds, so that it fills and stops the forms.
        Console.SetOut(TextWriter.Null)
        Dim Listo As New ManualResetEventSlim()
        Dim Creado As Control = Nothing
        Dim Hilo As New Thread(Sub()
                                   Creado = New Control()
                                   Dim Handle As IntPtr = Creado.Handle
                                   Listo.Set()
                                   Application.Run()
                               End Sub)
        Hilo.SetApartmentState(ApartmentState.STA)
        Hilo.IsBackground = True
        Hilo.Start()
        Listo.Wait()
        Return Creado
    End Function

    ''' <summary>
    ''' Opens FormMain and waits until it shows the device connected.
    ''' </summary>
    Public Sub Abrir()
        Anfitrion.Invoke(Sub()
                             Form = New FormMain()
                             AddHandler Form.FormClosed, Sub() m_Cerrado.Set()
                             Form.Show()
                         End Sub)
        Esperar(Function() Control(Of Button)("B_Siguiente").Enabled)
    End Sub

    Public Function Control(Of T)(ByVal Nombre As String, Optional ByVal Ventana As Form = Nothing) As T
        Ventana = If(Ventana, Form)
        Return CType(Ventana.GetType().GetProperty(Nombre, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Ventana), T)
    End Function

    ''' <summary>
    ''' Runs on the form's thread without waiting, so that a message box it opens doesn't
    ''' hold the test.
    ''' </summary>
    Public Sub EnUI(ByVal Accion As Action)
        Form.BeginInvoke(Accion)
    End Sub

    ''' <summary>
    ''' Runs on the form's thread and waits for the answer, within a bound: a call that
    ''' reaches a window as it is destroyed is never answered under Mono.
    ''' </summary>
    Public Shared Function Leer(Of T)(ByVal Ventana As Control, ByVal Funcion As Func(Of T)) As T
        Dim Llamada As IAsyncResult = Ventana.BeginInvoke(Funcion)
        Assert.True(Llamada.AsyncWaitHandle.WaitOne(30000), "no answer from " + Ventana.Name)
        Return CType(Ventana.EndInvoke(Llamada), T)
    End Function

    Public Function Leer(Of T)(ByVal Funcion As Func(Of T)) As T
        Return Leer(Form, Funcion)
    End Function

    Public Sub Pulsar(ByVal Boton As String)
        EnUI(Sub() Control(Of Button)(Boton).PerformClick())
    End Sub

    Public Sub Esperar(ByVal Condicion As Func(Of Boolean))
        Dim Limite As Date = Now.AddSeconds(30)
        While Not (Form IsNot Nothing AndAlso Form.IsHandleCreated AndAlso Leer(Condicion))
            Assert.True(Now < Limite, "timed out")
            Thread.Sleep(50)
        End While
    End Sub

    ''' <summary>
    ''' Waits for the next window of the type named, other than FormMain.
    ''' </summary>
    Public Shared Function Ventana(ByVal Tipo As String) As Form
        Dim Limite As Date = Now.AddSeconds(30)
        Do
            Dim Encontrada As Form = Abierta(Tipo)
            If Encontrada IsNot Nothing Then Return Encontrada
            Assert.True(Now < Limite, "no " + Tipo)
            Thread.Sleep(50)
        Loop
    End Function

    Public Shared Function Abierta(ByVal Tipo As String) As Form
        Return Application.OpenForms.Cast(Of Form)().ToArray().FirstOrDefault(Function(Ventana) Ventana.GetType().Name = Tipo AndAlso Ventana.Visible)
    End Function

    ''' <summary>
    ''' Waits for a message box, answers it and returns its title and text.
    ''' </summary>
    Public Shared Function Mensaje(Optional ByVal Respuesta As DialogResult = DialogResult.OK) As String
        Dim Caja As Form = Ventana("MessageBoxForm")
        Dim Texto As String = Caja.Text + ": " + CStr(Caja.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Caja))
        Caja.BeginInvoke(New Action(Sub() Caja.DialogResult = Respuesta))
        Dim Limite As Date = Now.AddSeconds(30)
        While Caja.Visible
            Assert.True(Now < Limite, "the box stays")
            Thread.Sleep(20)
        End While
        Return Texto
    End Function

    Public Function Cerrado() As Boolean
        Return m_Cerrado.Wait(30000)
    End Function

    Public Function Dato(ByVal Clave As String) As String
        For Each Linea As String In File.ReadAllLines(Dispositivo)
            If Linea.StartsWith(Clave + "=") Then Return Linea.Substring(Clave.Length + 1)
        Next
        Return Nothing
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If m_Centro IsNot Nothing Then
            m_Centro.Kill()
            m_Centro.WaitForExit()
        End If
        If Form IsNot Nothing AndAlso Not m_Cerrado.IsSet Then
            Form.BeginInvoke(New Action(AddressOf Form.Close))
            m_Cerrado.Wait(5000)
        End If
        VCKService.End()
        File.Delete(Dispositivo)
        File.Delete(Dispositivo + ".img")
    End Sub
End Class
