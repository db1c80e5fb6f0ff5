Partial Class WSlider
    Inherits System.Windows.Forms.UserControl

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If Me.m_repeatTimer IsNot Nothing Then Me.m_repeatTimer.Dispose()

        MyBase.Dispose(disposing)
    End Sub

End Class
