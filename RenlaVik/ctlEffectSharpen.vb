' Sharpens the RGB channels of an image using the size and intensity set on this control, and
' calls RaiseParamsChanged whenever either value changes.
Imports System.Drawing
Imports System.Drawing.Imaging

Imports ImgSourceLib

Public Class ctlEffectSharpen

    Public Overrides Function ApplyEffect(ByVal srcImg As System.Drawing.Image, _
                                   ByVal rect As System.Drawing.Rectangle) As System.Drawing.Image

        Dim retImg As Image = srcImg
        ' CUInt rounds size to a whole number, while CDbl keeps the fractional part of intensity.
        retImg = imgEffects.SharpenImage(srcImg, CUInt(nudSize.Value), CDbl(nudIntensity.Value), ChannelsEnum.RGB)

        Return retImg
    End Function

    Private Sub nudSize_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudSize.ValueChanged
        Call RaiseParamsChanged()
    End Sub

    Private Sub nudIntensity_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudIntensity.ValueChanged
        Call RaiseParamsChanged()
    End Sub


End Class
