''' <summary>
''' Applies one of seven window-based filters to the whole image, picked by the EffectName string
''' and sized by the nudSize numeric up-down. EffectNames holds the same seven strings that
''' ApplyEffect's Select Case matches, so the two must stay identical. Changing the size calls
''' RaiseParamsChanged.
''' </summary>
Public Class ctlEffectSimpleFilter

    ''' <summary>
    ''' Each entry must match a Case label character for character. A name with no matching Case
    ''' makes ApplyEffect return the source image unchanged.
    ''' </summary>
    Public Shared EffectNames() As String = New String() {"Arithmetic Mean", "Geometric Mean", "Harmonic Mean", _
                                                    "Maximum Filter", "Median Filter" ,"Midpoint Filter", _
                                                    "Minimum Filter"}
    Public EffectName As String = ""
    Public Overrides Function ApplyEffect(ByVal srcImg As Image, ByVal rect As Rectangle) As Image
        ' Starting from srcImg means an empty or unrecognised EffectName returns the input image
        ' itself.
        Dim DestImg As Image = srcImg
        Select Case EffectName
            Case "Arithmetic Mean"
                ' nudSize.Value is a Decimal. Convert.ToUInt32 rounds it to the nearest integer,
                ' ties to even, so 2.5 becomes 2. A negative value throws OverflowException.
                DestImg = imgEffects.ArithmeticMeanFilter(srcImg, Convert.ToUInt32(nudSize.Value), ImgSourceLib.ChannelsEnum.All)
            Case "Geometric Mean"
                DestImg = imgEffects.GeometricMeanFilter(srcImg, Convert.ToUInt32(nudSize.Value), ImgSourceLib.ChannelsEnum.All)
            Case "Harmonic Mean"
                DestImg = imgEffects.HarmonicMeanFilter(srcImg, Convert.ToUInt32(nudSize.Value), ImgSourceLib.ChannelsEnum.All)
            Case "Maximum Filter"
                DestImg = imgEffects.MaximumFilter(srcImg, Convert.ToUInt32(nudSize.Value), ImgSourceLib.ChannelsEnum.All)
            Case "Median Filter"
                DestImg = imgEffects.MedianFilterImage(srcImg, Convert.ToUInt32(nudSize.Value), ImgSourceLib.ChannelsEnum.All)
            Case "Midpoint Filter"
                DestImg = imgEffects.MidpointFilter(srcImg, Convert.ToUInt32(nudSize.Value), ImgSourceLib.ChannelsEnum.All)
            Case "Minimum Filter"
                DestImg = imgEffects.MinimumFilter(srcImg, Convert.ToUInt32(nudSize.Value), ImgSourceLib.ChannelsEnum.All)
        End Select
        Return DestImg
    End Function

    ''' <summary>
    ''' Fires for any change to nudSize, whether the user typed it or code set it.
    ''' </summary>
    Private Sub nudSize_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nudSize.ValueChanged
        RaiseParamsChanged()
    End Sub
End Class
