' Applies a tint adjustment whose amount comes from nudTint, and calls RaiseParamsChanged whenever
' that amount changes.
Imports ImgSourceLib

Public Class ctlEffectAdjustTint
    Inherits ctlEffect

    Public Overrides Function ApplyEffect(ByVal srcImg As System.Drawing.Image, ByVal rect As Rectangle) As System.Drawing.Image
        ApplyEffect = srcImg
        ' CType rounds the value to the nearest integer, ties to even: 2.5 gives 2.
        ApplyEffect = imgEffects.AdjustTint(srcImg, CType(Me.nudTint.Value, Integer), 0UI)
    End Function

    Private Sub nudTint_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nudTint.ValueChanged
        RaiseParamsChanged()
    End Sub
End Class
