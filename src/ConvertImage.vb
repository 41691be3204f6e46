''' <summary>
''' Hands a System.Drawing.Image on as the picture that Office's command bar buttons take.
''' </summary>
Friend Class ConvertImage
    Inherits System.Windows.Forms.AxHost

    Private Sub New()
        MyBase.New(Nothing)
    End Sub

    Public Shared Function Convert(ByVal Image As System.Drawing.Image) As stdole.IPictureDisp
        Return CType(GetIPictureDispFromPicture(Image), stdole.IPictureDisp)
    End Function
End Class
