' Blurs the RGB channels through imgEffects.BlurImage, taking the size and intensity from two
' numeric controls; changing either value calls RaiseParamsChanged.
Imports ImgSourceLib
Public Class ctlEffectBlur
    Inherits ctlEffect

    Public Overrides Function ApplyEffect(ByVal srcImg As System.Drawing.Image, ByVal rect As Rectangle) As System.Drawing.Image
        ApplyEffect = srcImg
        ' Size is rounded to a UInteger, ties to even, while intensity keeps its fraction as a
        ' Double.
        ApplyEffect = imgEffects.BlurImage(srcImg, CType(nudSize.Value, UInteger), CType(nudIntensity.Value, Double), ChannelsEnum.RGB)
    End Function

    Private Sub nudSize_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudSize.ValueChanged
        RaiseParamsChanged()
    End Sub

    Private Sub nudIntensity_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudIntensity.ValueChanged
        RaiseParamsChanged()
    End Sub

End Class
