''' <summary>
''' Builds a soft-focus image from three settings: blur radius, effect strength and brightness. Each
''' setting has a track bar paired with a numeric up-down, and ApplyEffect reads only the up-downs.
''' Scrolling a bar copies its value into the up-down. The up-down's ValueChanged handler writes the
''' value back to the bar and calls RaiseParamsChanged.
''' </summary>
Public Class ctlEffectSoftFocus
    Public Overrides Function ApplyEffect(ByVal srcImg As System.Drawing.Image, ByVal rect As System.Drawing.Rectangle) As System.Drawing.Image
        Dim DestImg As Image = imgEffects.SoftFocus(srcImg, nudBlurRadius.Value, nudEffectStrength.Value, nudBrightness.Value)
        Return DestImg
    End Function

    Private Sub tbarBlurRadius_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbarBlurRadius.Scroll
        ' Setting the up-down raises its ValueChanged, which sets the bar back to the same value
        ' and calls RaiseParamsChanged. Setting Value in code does not raise Scroll, so this does
        ' not loop.
        nudBlurRadius.Value = tbarBlurRadius.Value
    End Sub


    Private Sub tbarEffectStrength_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbarEffectStrength.Scroll
        nudEffectStrength.Value = tbarEffectStrength.Value
    End Sub

    Private Sub tbarBrightness_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbarBrightness.Scroll
        nudBrightness.Value = tbarBrightness.Value
        RaiseParamsChanged()
    End Sub

    Private Sub nudBrightness_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudBrightness.ValueChanged
        ' The Decimal is converted implicitly to the bar's Integer Value. A value outside the
        ' bar's Minimum..Maximum throws ArgumentOutOfRangeException.
        tbarBrightness.Value = nudBrightness.Value
        RaiseParamsChanged()
    End Sub

    Private Sub nudBlurRadius_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudBlurRadius.ValueChanged
        tbarBlurRadius.Value = nudBlurRadius.Value
        RaiseParamsChanged()
    End Sub

    Private Sub nudEffectStrength_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudEffectStrength.ValueChanged
        tbarEffectStrength.Value = nudEffectStrength.Value
        RaiseParamsChanged()
    End Sub

End Class
