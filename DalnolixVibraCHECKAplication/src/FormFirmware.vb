' Displays the program and hardware fields of a PrgHdr, given at construction, in the form's text
' boxes when the form loads.
Option Strict On
Option Explicit On 

Imports Dalnolix.VibraCHECK.Entity
Imports System.Windows.Forms

Public Class FormFirmware

    Public Sub New(ByVal FwHdr As PrgHdr)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Kept so the Load handler can read it later; the text boxes stay empty until then.
        m_FwHdr = FwHdr

    End Sub

    'Private members
    Private m_FwHdr As PrgHdr

    Private Sub FormFirmware_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        TB_FwNombre.Text = m_FwHdr.PrgName
        ' ToString is needed because Option Strict On forbids implicit conversion to text.
        TB_FwVersion.Text = m_FwHdr.PrgVersion.ToString
        TB_FwIdioma.Text = m_FwHdr.PrgIdioma
        TB_FwDescripcion.Text = m_FwHdr.PrgDescription
        TB_HwNombre.Text = m_FwHdr.HdwName
        TB_HwVersion.Text = m_FwHdr.HdwVersion.ToString
    End Sub


End Class
