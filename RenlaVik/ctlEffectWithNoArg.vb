''' <summary>
''' Applies one of six adjustments that take no user input, chosen by EffectName. EffectNames lists
''' the exact strings ApplyEffect recognises. Any other name returns srcImg unchanged.
''' </summary>
Public Class ctlEffectWithNoArg

    Public Shared EffectNames() As String = New String() {"Auto Colors", "Auto Levels", "Auto White Balance", _
                                                          "Invert Image", "Posterize", "Solarize"}
    Public EffectName As String = ""
    Public Overrides Function ApplyEffect(ByVal srcImg As Image, ByVal rect As Rectangle) As Image
        Dim DestImg As Image = srcImg
        Select Case EffectName
            Case "Auto Colors"
                DestImg = imgEffects.AutoColors(srcImg)
            Case "Auto Levels"
                DestImg = imgEffects.AutoLevels(srcImg)
            Case "Auto White Balance"
                DestImg = imgEffects.AutoWhiteBalance(srcImg)
            Case "Invert Image"
                DestImg = imgEffects.InvertImage(srcImg)
            Case "Posterize"
                ' Passes a fixed 0 as the second argument, since this control offers no input for
                ' it.
                DestImg = imgEffects.Posterize(srcImg, 0)
            Case "Solarize"
                DestImg = imgEffects.SolarizeImage(srcImg, 0)
        End Select
        Return DestImg
    End Function

End Class
