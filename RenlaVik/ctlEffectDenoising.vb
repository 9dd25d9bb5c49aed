''' <summary>
''' Applies a denoising effect by passing eight numeric settings and a fast-approximation checkbox
''' to imgEffects.ImageDenoising, and calls RaiseParamsChanged whenever any setting changes.
''' </summary>
Public Class ctlEffectDenoising

    Public Overrides Function ApplyEffect(ByVal srcImg As System.Drawing.Image, ByVal rect As System.Drawing.Rectangle) As System.Drawing.Image
        Dim retImg As Image = srcImg
        ' Each control's decimal value is converted to Single, and the result of ImageDenoising
        ' replaces the srcImg assigned above.
        retImg = imgEffects.ImageDenoising(srcImg, CSng(nudAmplitude.Value), CSng(nudSharpness.Value), CSng(nudAnisotropy.Value), CSng(nudAlpha.Value), CSng(nudSigma.Value), CSng(nudDL.Value), CSng(nudDA.Value), CSng(nudGaussianPrecision.Value), chkFastApproximation.Checked)
        Return retImg
    End Function

    ''' <summary>
    ''' One shared handler covers all eight numeric controls.
    ''' </summary>
    Private Sub nudGeneral_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nudGaussianPrecision.ValueChanged, nudDA.ValueChanged, nudDL.ValueChanged, nudSigma.ValueChanged, nudAlpha.ValueChanged, nudSharpness.ValueChanged, nudAnisotropy.ValueChanged, nudAmplitude.ValueChanged
        RaiseParamsChanged()
    End Sub

    Private Sub chkFastApproximation_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkFastApproximation.CheckedChanged
        RaiseParamsChanged()
    End Sub

End Class
