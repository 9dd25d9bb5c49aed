''' <summary>
''' Adjusts an image's brightness and contrast, then applies gamma to that adjusted image, so gamma
''' always works on the first step's output. Values come from three numeric controls, and changing
''' any of them calls RaiseParamsChanged.
''' </summary>
Public Class ctlEffectAdjustColorBalance

    Public Overrides Function ApplyEffect(ByVal srcImg As Image, ByVal rect As Rectangle) As Image
        Dim img As Image = srcImg

        img = imgSource.AdjustBrightnessContrast(srcImg, Convert.ToInt32(nudBrightness.Value), Convert.ToInt32(nudContrast.Value), 0UI)
        img = imgSource.AdjustGamma(img, Convert.ToDouble(nudGamma.Value), 0UI)
        Return img

    End Function

    Private Sub nudGeneral_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudContrast.ValueChanged, nudBrightness.ValueChanged, nudGamma.ValueChanged

        RaiseParamsChanged()

    End Sub
End Class
