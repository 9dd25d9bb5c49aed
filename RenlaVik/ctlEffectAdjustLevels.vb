''' <summary>
''' Remaps an image's levels through a single imgSource.Levels call. It passes the input minimum and
''' maximum and the output minimum and maximum as integers, and the adjust value as a double.
''' Changing any of those five numeric controls calls RaiseParamsChanged.
''' </summary>
Public Class ctlEffectAdjustLevels

    Public Overrides Function ApplyEffect(ByVal srcImg As Image, ByVal rect As Rectangle) As Image
        Dim img As Image = srcImg

        img = imgSource.Levels(srcImg, Convert.ToInt32(nudInMin.Value), Convert.ToInt32(nudInMax.Value), Convert.ToInt32(nudOutMin.Value), Convert.ToInt32(nudOutMax.Value), Convert.ToDouble(nudAdjust.Value))
        Return img

    End Function

    Private Sub nudGeneral_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nudInMin.ValueChanged, nudInMax.ValueChanged, nudOutMax.ValueChanged, nudOutMin.ValueChanged, nudAdjust.ValueChanged

        RaiseParamsChanged()

    End Sub

End Class
