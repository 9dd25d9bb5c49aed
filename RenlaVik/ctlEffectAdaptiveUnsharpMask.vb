Option Strict Off
Option Explicit On
Public Class ctlEffectAdaptiveUnsharpMask
    Inherits RenlaVik.ctlEffect

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    'ApplyEffect applys the current setting and returns an image
    'without overwriting the source image
    Public Overrides Function ApplyEffect(ByVal srcImg As System.Drawing.Image, ByVal rect As System.Drawing.Rectangle) As System.Drawing.Image

        Dim curImage As Image
        curImage = srcImg

        ' imgEffects must be set before this runs. The designer ranges keep every value
        ' non-negative, so CUInt cannot overflow; the defaults pass size 3, threshold 100 and
        ' amount 0.5.
        curImage = imgEffects.AdaptiveUnsharpMask(srcImg, CUInt(nudSize.Value), CUInt(nudThreshold.Value), CDbl(nudAmount.Value), 1UI)

        Return curImage
    End Function
    ''' <summary>
    ''' All three controls raise the same event with no arguments, so handlers must read the panel's
    ''' values themselves.
    ''' </summary>
    Private Sub nudSize_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudSize.ValueChanged
        'triggers event if there is a size change
        RaiseParamsChanged()
    End Sub

    Private Sub nudThreshold_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudThreshold.ValueChanged
        'triggers event if there is a threshold change
        RaiseParamsChanged()
    End Sub

    Private Sub nudAmount_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudAmount.ValueChanged
        'triggers event if there is an amount change
        RaiseParamsChanged()
    End Sub
End Class
