''' <summary>
''' The top-level window that the host opens for a level-0 widget (WidgetManagement.SysCreateDialog).
''' </summary>
Public Class ContainedForm
   Inherits WidgetForm

   Private m_applicationFocus As Boolean

   ''' <summary>
   ''' True: this window takes the application's focus. False: the focus goes back to the host's
   ''' window.
   ''' </summary>
   Public Property ApplicationFocus() As Boolean
      Get
         Return m_applicationFocus
      End Get
      Set(ByVal value As Boolean)
         m_applicationFocus = value
         If value Then
            Me.Activate()
         Else
            WidgetManagement.BPW_FocusHTBasicWindow()
         End If
      End Set
   End Property
End Class
