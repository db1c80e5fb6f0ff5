Imports WidgetControl

''' <summary>
''' The PULLDOWN MENU widget: an entry on its window's menu bar that holds menu buttons. It has
''' the attributes of a menu button (Label, Sensitive, HelpFile, HelpTopic, UserData, Version).
''' </summary>
Public Class WPulldownMenu
    Inherits WMenuButton
    Implements IWidget

    Public Sub New()
        MyBase.New()
        Text = WidgetName
    End Sub

    Public Shared Shadows ReadOnly Property WidgetName() As String
        Get
            Return "PULLDOWN MENU"
        End Get
    End Property

    ''' <summary>
    ''' Puts the menu on the menu bar of the parent's window (the widget that fills the form, or
    ''' the form itself), creating the bar when the window has none.
    ''' </summary>
    Public Shadows Function AddToParent(ByVal parent As Object) As Errors Implements IWidget.AddToParent
        Dim window As Control = TryCast(parent, Control)
        If window Is Nothing Then Return Errors.MenuNotAllowedInChildWidget
        While Not TypeOf window Is Form AndAlso window.Parent IsNot Nothing AndAlso Not TypeOf window.Parent Is Form
            window = window.Parent
        End While
        Dim bar As MenuStrip = Nothing
        For Each c As Control In window.Controls
            If c.GetType() Is GetType(MenuStrip) Then bar = CType(c, MenuStrip)
        Next
        If bar Is Nothing Then
            bar = New MenuStrip()
            window.Controls.Add(bar)
        End If
        bar.Items.Add(Me)
        Return Errors.Success
    End Function
End Class
