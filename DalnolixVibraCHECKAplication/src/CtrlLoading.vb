''' <summary>
''' A loading indicator that, while visible, cycles a picture box through an image list on each
''' timer tick beside a text label. Becoming visible resets the frame index and keeps both hidden
''' until the first tick, and hiding stops the timer.
''' </summary>
Public Class CtrlLoading
    Dim ImgIndex As Integer = 0
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Cursor = Cursors.WaitCursor

    End Sub

    Private Sub CtrlLoading_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        If Visible Then
            ImgIndex = 0
            PB_Imagen.Hide()
            L_Cargando.Hide()
            Timer.Start()
        Else
            PB_Imagen.Hide()
            L_Cargando.Hide()
            Timer.Stop()
        End If
    End Sub

    Private Sub Timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer.Tick
        PB_Imagen.Show()
        L_Cargando.Show()
        ImgIndex += 1
        ' Wraps back to the first image: with 3 images the shown index runs 1, 2, 0, 1, so the
        ' first tick shows the second image.
        If ImgIndex >= IL_Imagenes.Images.Count Then
            ImgIndex = 0
        End If
        PB_Imagen.Image = IL_Imagenes.Images(ImgIndex)
    End Sub

    Public Property Texto() As String
        Get
            Return L_Cargando.Text
        End Get
        Set(ByVal value As String)
            L_Cargando.Text = value
        End Set
    End Property
    ''' <summary>
    ''' Shows both parts at once instead of waiting for the first tick; it does not start the timer.
    ''' </summary>
    Public Sub ShowTexto()
        PB_Imagen.Show()
        L_Cargando.Show()
    End Sub
End Class
