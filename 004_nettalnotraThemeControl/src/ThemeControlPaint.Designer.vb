Partial Class ThemeControlPaint
    Inherits Windows.Forms.Control

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ReleaseAllThemeHandle()
        MyBase.Dispose(disposing)
    End Sub

End Class
