' Runs imgSource.AutoBrightness with low and high thresholds taken from two numeric controls;
' changing either threshold calls RaiseParamsChanged.
Imports ImgSourceLib

Public Class ctlEffectAutoBrightness
    Inherits ctlEffect

    Public Overrides Function ApplyEffect(ByVal srcImg As System.Drawing.Image, ByVal rect As Rectangle) As System.Drawing.Image
        ApplyEffect = srcImg
        ' Each threshold is rounded to the nearest UInteger, ties to even; a negative value raises
        ' OverflowException.
        ApplyEffect = imgSource.AutoBrightness(srcImg, CType(nudLowThreshold.Value, UInteger), CType(nudHighThreshold.Value, UInteger), 0UI)
    End Function

    Private Sub nudLowThreshold_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudLowThreshold.ValueChanged
        RaiseParamsChanged()
    End Sub

    Private Sub nudHighThreshold_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudHighThreshold.ValueChanged
        RaiseParamsChanged()
    End Sub

End Class
