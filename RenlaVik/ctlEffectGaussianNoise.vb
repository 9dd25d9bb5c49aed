' Adds Gaussian noise to an image using the variance, mean and monochrome settings on this
' control. Editing any of the three inputs calls RaiseParamsChanged, which lets the host know to
' call ApplyEffect again with the new values.
Imports System.Drawing
Imports System.Drawing.Imaging

Imports ImgSourceLib

Public Class ctlEffectGaussianNoise

    Public Overrides Function ApplyEffect(ByVal srcImg As System.Drawing.Image, _
                                          ByVal rect As System.Drawing.Rectangle) As System.Drawing.Image

        Dim retImg As Image = srcImg
        ' NumericUpDown values are Decimal, so CDbl converts them for the library call, and the
        ' noise goes to the RGB channels.
        retImg = imgEffects.AddGaussianNoise(srcImg, CDbl(nudVariance.Value), CDbl(nudMean.Value), chkMonochromatic.Checked, ChannelsEnum.RGB)

        Return retImg
    End Function

    Private Sub nudVariance_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudVariance.ValueChanged
        Call RaiseParamsChanged()
    End Sub

    Private Sub nudMean_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudMean.ValueChanged
        Call RaiseParamsChanged()
    End Sub


    Private Sub chkMonochromatic_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMonochromatic.CheckedChanged
        Call RaiseParamsChanged()
    End Sub
End Class
