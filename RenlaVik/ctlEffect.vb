Option Strict Off
Option Explicit On

Imports ImgSourceLib

Public Class ctlEffect
    Inherits System.Windows.Forms.UserControl

    Public imgSource As ImgSource
    Public imgEffects As ImgEffects
    Public InitialImage As Image = Nothing

#Region " ParamsChangedEvent "
    Public Event ParamsChanged()
    Protected Sub RaiseParamsChanged()
        RaiseEvent ParamsChanged()
    End Sub
#End Region

    'This method will be overriden in the child classes
    ' It implements code to apply the current setting to a given image
    ' so that the dialog only calls this method instead of any ApplySetting
    ' This applys the given rect
    Public Overridable Function ApplyEffect(ByVal srcImg As System.Drawing.Image, ByVal rect As System.Drawing.Rectangle) As System.Drawing.Image
        ' Panels that do not override this return Nothing, so a caller gets no image from the base
        ' class.
        Return Nothing
    End Function

    'ApplyEffect applys the current setting and returns an image
    'without overwriting the source image
    Public Function ApplyEffect(ByVal srcImg As System.Drawing.Image) As System.Drawing.Image

        ' Rectangle.Empty stands for no region given; each override decides how to treat it.
        Return ApplyEffect(srcImg, Rectangle.Empty)

    End Function
End Class
