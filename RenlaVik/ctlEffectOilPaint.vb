' Gives an image an oil-paint look using the brush width and maximum density set on this control,
' and calls RaiseParamsChanged after each edit.
Imports System.Drawing
Imports System.Drawing.Imaging

Imports ImgSourceLib

Public Class ctlEffectOilPaint

    Public Overrides Function ApplyEffect(ByVal srcImg As System.Drawing.Image, _
                                          ByVal rect As System.Drawing.Rectangle) As System.Drawing.Image

        Dim retImg As Image = srcImg
        ' CUInt rounds each Decimal to a whole number, with halves going to the even number, so
        ' 2.5 becomes 2. A negative value would throw OverflowException.
        retImg = imgEffects.OilPaint(srcImg, CUInt(nudBrushWidth.Value), CUInt(nudMaximumDensity.Value), 0)
        Return retImg
    End Function

    Private Sub nudBrushWidth_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudBrushWidth.ValueChanged
        Call RaiseParamsChanged()
    End Sub

    Private Sub nudMaximumDensity_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudMaximumDensity.ValueChanged
        Call RaiseParamsChanged()
    End Sub
End Class
