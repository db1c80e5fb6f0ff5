Option Explicit On

Imports WidgetControl

Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Windows.Forms.Control
Imports System.Timers
Imports System.Runtime.InteropServices.Marshal

''' <summary>
''' Clock widget
''' </summary>
<ToolboxBitmap(GetType(WClock), "Clock.ico")> _
Partial Public Class WClock
    Implements ICustomTypeDescriptor
    Implements IWidget
    Implements IGenericAttributes
    Implements IDialogAttributes

#Region "Class level values"

    'Web logging event codes
    Const EVENT_ALARM = 0
    Const EVENT_TIMER = 1
    Private m_timer As Timers.Timer
    Private m_timerCurVal As Long = 0
    Private m_showMilliSeconds As Boolean = False
    Private m_ID As Short = 0
    Private m_SysID As Short = 0
    ''' <summary>
    ''' This list drives both PropertyNames and the property-grid filter. A property missing here
    ''' does not appear in the grid.
    ''' </summary>
    Private VisibleProperties() As String = New String() {"Background", "Border", "Focus", "Height", "HelpFile", "HelpTopic", "InsideHeight", "InsideWidth", "RestoreScreen", "StackingOrder", "UserData", "Version", "Visible", "Width", "X", "Y", "Maximizable", "Minimizable", "Movable", "Resizable", "SystemMenu", "SystemMenuCount", "SystemMenuEvent", "Title", "majorTickLength", "minorTickLength", "Appearance", "AlarmTime", "Closeable", "MilitaryTime", "Pen", "SecondsVisible", "TimerDirection", "TimerRepeat", "TimerState", "TimerUpdate", "TimerValue", "Type", "FacePen", "SecondsPen", "Location"}
    Private m_border As Boolean = True
    Private m_helpFile As String
    Private m_helpTopic As String
    Private m_userData As String
    Const m_Version As String = "10.0"
    Private m_appearance As WidgetControl.Appearance = WidgetControl.Appearance.Standard
    Private m_alarmTime As String = String.Empty
    Private m_hFont As IntPtr
    Private m_militaryTime As Boolean = False
    Private m_secondsVisible As Boolean = True
    Private m_timerDirection As ClockTimerDirection = ClockTimerDirection.Down
    Private m_timerRepeat As Boolean = False
    Private m_timerState As ClockTimerState = ClockTimerState.Stopped
    Private m_timerUpdate As Integer = 1000
    Private m_timerValue As Long
    Private m_clockType As ClockType = ClockType.Mixed
    Private m_useUpdatedGraphics As Boolean = True
    Private m_facePen As Color = Color.White
    Private m_secondsPen As Color = Color.Red

#End Region

#Region "Implementation of Precluded and Required Widget Methods"


    Public Sub New()
        ' Double buffering avoids flicker from repainting once per timer tick.
        SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint, True)
        Me.DoubleBuffered = True
        'Disable any unneeded styles here!
        InitializeComponent()
        BackColor = System.Drawing.SystemColors.Control
        ForeColor = System.Drawing.SystemColors.ControlText
        ' The label's colours are copied from the control's after InitializeComponent has created
        ' it.
        m_DigitalPanel.BackColor = BackColor
        m_DigitalPanel.ForeColor = ForeColor
        ' System.Timers.Timer raises Elapsed on a thread-pool thread, not the UI thread. This is
        ' why the label updates below marshal through Invoke. It ticks every second from
        ' construction until TimerUpdate changes the interval.
        m_timer = New Timers.Timer
        AddHandler m_timer.Elapsed, AddressOf WClock_Update
        m_timer.Interval = 1000
        m_timer.AutoReset = True
        m_timer.Enabled = True

    End Sub


    Public Sub Initialize() Implements IWidget.Initialize
        Me.Title = "Clock"
    End Sub


    Private ReadOnly Property ImmediateParentForm() As Form
        Get
            Return Me.FindForm
        End Get
    End Property

    Public Property ID() As Short Implements IWidget.ID
        Get
            Return m_ID
        End Get
        Set(ByVal Value As Short)
            m_ID = Value
        End Set
    End Property

    Public Property SysID() As Short Implements IWidget.SysID
        Get
            Return m_SysID
        End Get
        Set(ByVal Value As Short)
            m_SysID = Value
        End Set
    End Property

    Public Property Attribute(ByVal name As String) As Object Implements IWidget.Attribute
        Get
            Return WidgetSharedLibrary.Attribute(Me, name)
        End Get
        Set(ByVal value As Object)
            WidgetSharedLibrary.Attribute(Me, name) = value
        End Set
    End Property

    Public ReadOnly Property AttributeType(ByVal name As String) As System.Type Implements IWidget.AttributeType
        Get
            Return WidgetSharedLibrary.AttributeType(Me, name)
        End Get
    End Property

    Public ReadOnly Property HasAttribute(ByVal name As String) As Boolean Implements IWidget.HasAttribute
        Get
            Return WidgetSharedLibrary.HasAttribute(Me, name)
        End Get
    End Property

    Public ReadOnly Property PropertyNames() As String() Implements IWidget.PropertyNames
        Get
            Return VisibleProperties
        End Get
    End Property

    Public Function AddToParent(ByVal parent As Object) As Errors Implements IWidget.AddToParent
        ' This always returns ParentWidgetDoesNotSupportChild, so the host embeds the control.
        Return Errors.ParentWidgetDoesNotSupportChild
    End Function

    ''' <summary>
    ''' Returns true if a user control, false if a windows control.
    ''' </summary>
    Public Shared ReadOnly Property CreatesWindow() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Shared ReadOnly Property WidgetName() As String
        Get
            Return "Clock"
        End Get
    End Property


#End Region

#Region " Implementation of ICustomTypeDescriptor "

    ''' <summary>
    ''' Remove any properties you don't want to appear in the property grid here.
    ''' </summary>
    Private Function FilterProperties(ByVal pdc As PropertyDescriptorCollection) _
    As PropertyDescriptorCollection

        ' This list holds the names to keep; descriptors not named in VisibleProperties are
        ' dropped.
        Dim visibleList As New List(Of String)

        For Each s As String In Me.VisibleProperties
            visibleList.Add(s)
        Next

        Dim newPDC As PropertyDescriptorCollection
        newPDC = New PropertyDescriptorCollection(New PropertyDescriptor() {})

        For Each pd As PropertyDescriptor In pdc
            If visibleList.Contains(pd.Name) Then
                newPDC.Add(pd)
            End If
        Next

        Return newPDC

    End Function


    Public Function GetAttributes() As AttributeCollection Implements ICustomTypeDescriptor.GetAttributes
        Return System.ComponentModel.TypeDescriptor.GetAttributes(Me, True)
    End Function

    Public Function GetClassName() As String Implements ICustomTypeDescriptor.GetClassName
        Return System.ComponentModel.TypeDescriptor.GetClassName(Me, True)
    End Function

    Public Function GetComponentName() As String Implements ICustomTypeDescriptor.GetComponentName
        Return System.ComponentModel.TypeDescriptor.GetComponentName(Me, True)
    End Function

    Public Function GetConverter() As System.ComponentModel.TypeConverter Implements ICustomTypeDescriptor.GetConverter
        Return System.ComponentModel.TypeDescriptor.GetConverter(Me, True)
    End Function

    Public Function GetDefaultEvent() As System.ComponentModel.EventDescriptor Implements ICustomTypeDescriptor.GetDefaultEvent
        Return System.ComponentModel.TypeDescriptor.GetDefaultEvent(Me, True)
    End Function

    Public Function GetDefaultProperty() As System.ComponentModel.PropertyDescriptor Implements ICustomTypeDescriptor.GetDefaultProperty
        Return System.ComponentModel.TypeDescriptor.GetDefaultProperty(Me, True)
    End Function

    Public Function GetEditor(ByVal editorBaseType As System.Type) As Object Implements ICustomTypeDescriptor.GetEditor
        Return System.ComponentModel.TypeDescriptor.GetEditor(Me, editorBaseType, True)
    End Function

    Public Function GetEvents(ByVal attributes() As System.Attribute) As System.ComponentModel.EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
        Return System.ComponentModel.TypeDescriptor.GetEvents(Me, attributes, True)
    End Function

    Public Function GetEvents() As System.ComponentModel.EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
        Return System.ComponentModel.TypeDescriptor.GetEvents(Me, True)
    End Function

    Public Function GetProperties(ByVal attributes() As System.Attribute) As System.ComponentModel.PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
        Dim pdc As PropertyDescriptorCollection = System.ComponentModel.TypeDescriptor.GetProperties(Me, attributes, True)
        Return FilterProperties(pdc)

    End Function


    Public Function GetProperties() As System.ComponentModel.PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
        Dim pdc As PropertyDescriptorCollection = System.ComponentModel.TypeDescriptor.GetProperties(Me, True)
        Return FilterProperties(pdc)
    End Function



    Public Function GetPropertyOwner(ByVal pd As System.ComponentModel.PropertyDescriptor) As Object Implements ICustomTypeDescriptor.GetPropertyOwner

        Return Me

    End Function

#End Region


    Public Shadows Property Background() As System.Drawing.Color Implements WidgetControl.IGenericAttributes.Background
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            MyBase.BackColor = value
            ' The label's background is kept the same as the control's so the digital readout
            ' blends in.
            Me.m_DigitalPanel.BackColor = value
        End Set
    End Property

    ''' <summary>
    ''' When set to true, the UserControl resembles a Dialog widget.
    ''' </summary>
    <Category("Behavior")> _
   Public Shadows Property Border() As Boolean Implements IGenericAttributes.Border
        Get
            Return m_border
        End Get
        Set(ByVal Value As Boolean)
            m_border = Value
        End Set
    End Property


    ''' <summary>
    ''' If setting to True, ensure the parent form gets focus.
    ''' Getting this property just returns Me.Focused.
    ''' </summary>
    Public Property Focus() As Boolean Implements IGenericAttributes.Focus
        Get
            Return Me.Focused
        End Get
        Set(ByVal value As Boolean)
            'why would anyone want to give the focus to a non-focusable widget?
            'presumably because they want the parent form to get focus - so that
            'they can reliably determine the active widget.
            Dim cf As ContainedForm = TryCast(Me.ImmediateParentForm, ContainedForm)
            If Not cf Is Nothing Then
                'this is a lvl0 widget
                cf.ApplicationFocus = value
            ElseIf value AndAlso Me.ImmediateParentForm IsNot Nothing Then
                Me.ImmediateParentForm.Focus()
            Else
                'setting the focus false on a non-focusable widget, or no form,
                'so do nothing.
            End If
        End Set
    End Property


    ''' <summary>
    ''' The height of the UserControl.
    ''' </summary>
    Public Shadows Property Height() As Integer Implements IGenericAttributes.Height
        Get
            Return WidgetSharedLibrary.DialogHeight(Me)
        End Get
        Set(ByVal Value As Integer)
            WidgetSharedLibrary.DialogHeight(Me) = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns a reference to the name of the widget's HTML help correlation file.
    ''' Set this property with the complete Path of the widget's HTML help correlation
    ''' file.
    ''' </summary>
    ''' <remarks>HTML Help correlation pages allow you to link HTML help pages with a widget's
    ''' context-sensitive ID numbers.</remarks>
    Public Property HelpFile() As String Implements IGenericAttributes.HelpFile
        Get
            Return m_helpFile
        End Get
        Set(ByVal Value As String)
            m_helpFile = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns a reference to the widget's current context ID.
    ''' </summary>
    Public Property HelpTopic() As String Implements IGenericAttributes.HelpTopic
        Get
            Return m_helpTopic
        End Get
        Set(ByVal Value As String)
            m_helpTopic = Value
        End Set
    End Property


    ''' <summary>
    ''' Returns the interior height of the widget's container.
    ''' </summary>
    Public ReadOnly Property InsideHeight() As Integer Implements IGenericAttributes.InsideHeight
        Get
            Dim insideH As Integer = Me.ClientSize.Height
            ' A level-0 widget reports its parent form's client size instead of its own.
            If WidgetSharedLibrary.IsLevel0Widget(Me) Then insideH = Me.ImmediateParentForm.ClientSize.Height
            Return insideH
        End Get
    End Property


    ''' <summary>
    ''' Returns the interior width of the widget's container.
    ''' </summary>
    Public ReadOnly Property InsideWidth() As Integer Implements IGenericAttributes.InsideWidth
        Get
            Dim insideW As Integer = Me.ClientSize.Width
            If WidgetSharedLibrary.IsLevel0Widget(Me) Then insideW = Me.ImmediateParentForm.ClientSize.Width
            Return insideW
        End Get
    End Property


    ''' <summary>
    ''' Does not apply to user controls.
    ''' </summary>
    Public Shadows Property RestoreScreen() As Boolean Implements IGenericAttributes.RestoreScreen
        Get
            Return False
        End Get
        Set(ByVal Value As Boolean)
            'do nothing
        End Set
    End Property


    ''' <summary>
    ''' Provides access to the form’s internal copy of the z-order.
    ''' </summary>
    Public Property StackingOrder() As Integer Implements IGenericAttributes.StackingOrder
        Get
            ' Without a parent this falls through and returns 0, the Integer default.
            If Not Me.Parent Is Nothing AndAlso Not Me.Parent.Controls Is Nothing Then
                Return Me.Parent.Controls.IndexOf(Me)
            End If
        End Get
        Set(ByVal Value As Integer)
            If Not Me.Parent Is Nothing AndAlso Not Me.Parent.Controls Is Nothing Then
                Me.Parent.Controls.SetChildIndex(Me, Value)
            End If
        End Set
    End Property


    ''' <summary>
    ''' Pass additional information to widgets through this property.
    ''' </summary>
    Public Property UserData() As String Implements IGenericAttributes.UserData
        Get
            Return m_userData
        End Get
        Set(ByVal Value As String)
            m_userData = Value
        End Set
    End Property

    Public ReadOnly Property Version() As String Implements IGenericAttributes.Version
        Get
            Return m_Version
        End Get
    End Property


    Public Shadows Property Visible() As Boolean Implements IGenericAttributes.Visible
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal Value As Boolean)
            WidgetSharedLibrary.Visible(Me) = Value
        End Set
    End Property

    ''' <summary>
    ''' The width of the UserControl
    ''' </summary>
    Public Shadows Property Width() As Integer Implements IGenericAttributes.Width
        Get
            Return WidgetSharedLibrary.DialogWidth(Me)
        End Get
        Set(ByVal Value As Integer)
            WidgetSharedLibrary.DialogWidth(Me) = Value
        End Set
    End Property


    ''' <summary>
    ''' The X position of the dialog.
    ''' </summary>
    Public Shadows Property X() As Integer Implements IGenericAttributes.X
        Get
            Return WidgetSharedLibrary.DialogX(Me)
        End Get
        Set(ByVal Value As Integer)
            WidgetSharedLibrary.DialogX(Me) = Value
        End Set
    End Property

    ''' <summary>
    ''' The Y position of the dialog.
    ''' </summary>
    Public Shadows Property Y() As Integer Implements IGenericAttributes.Y
        Get
            Return WidgetSharedLibrary.DialogY(Me)
        End Get
        Set(ByVal Value As Integer)
            WidgetSharedLibrary.DialogY(Me) = Value
        End Set
    End Property

#Region "System Menu Methods and Properties"
    ''' <summary>
    ''' Set to True to show a maximize button or False to disable a maximize button.
    ''' Not applicable to user controls.
    ''' </summary>
    Public Property Maximizable() As Boolean Implements IDialogAttributes.Maximizable
        Get
            Return WidgetSharedLibrary.Maximizable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetSharedLibrary.Maximizable(Me) = value
        End Set
    End Property

    ''' <summary>
    ''' Set to True to show a minimize button or False to disable a minimize button.
    ''' Not applicable to user controls.
    ''' </summary>
    Public Property Minimizable() As Boolean Implements IDialogAttributes.Minimizable
        Get
            Return WidgetSharedLibrary.Minimizable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetSharedLibrary.Minimizable(Me) = value
        End Set
    End Property


    ''' <summary>
    ''' Setting this property to True allows the user to drag the form to a new
    ''' location using the mouse. If this property is set to False, the user cannot
    ''' move the form. However, This property does not disable the form control
    ''' menu.
    ''' </summary>
    Public Property Movable() As Boolean Implements IDialogAttributes.Movable
        Get
            Return WidgetSharedLibrary.Movable(Me)
        End Get
        Set(ByVal Value As Boolean)
            WidgetSharedLibrary.Movable(Me) = Value
        End Set
    End Property


    ''' <summary>
    ''' Setting this property to True allows the user to resize the form by
    ''' dragging its border. If this property is set to False, the form cannot be
    ''' resized.
    ''' </summary>
    Public Property Resizable() As Boolean Implements IDialogAttributes.Resizable
        Get
            Return WidgetSharedLibrary.Resizable(Me)
        End Get
        Set(ByVal Value As Boolean)
            WidgetSharedLibrary.Resizable(Me) = Value
        End Set
    End Property


    ''' <summary>
    ''' Sets or returns a copy of the system menu provided to the widget.
    ''' </summary>
    Public Property SystemMenu() As String() Implements IDialogAttributes.SystemMenu
        Get
            Return WidgetSharedLibrary.SystemMenu(Me)
        End Get
        Set(ByVal Value() As String)
            WidgetSharedLibrary.SystemMenu(Me) = Value
        End Set
    End Property

    Public Property S_SYS_MENU() As String Implements IDialogAttributes.S_SYS_MENU
        Get
            ' Only the first menu entry is returned, or an empty string if the menu is empty.
            If Me.SystemMenu.Length = 0 Then Return String.Empty
            Return Me.SystemMenu(0)
        End Get
        Set(ByVal value As String)
            ' Setting replaces the whole system menu with this one entry.
            Dim temp As New List(Of String)
            temp.Add(value)
            Me.SystemMenu = temp.ToArray
        End Set
    End Property

    Public Property A_SYS_MENU() As String() Implements IDialogAttributes.A_SYS_MENU
        Get
            Return Me.SystemMenu
        End Get
        Set(ByVal value() As String)
            Me.SystemMenu = value
        End Set
    End Property

    Public ReadOnly Property SystemMenuCount() As Integer Implements IDialogAttributes.SystemMenuCount
        Get
            Return WidgetSharedLibrary.SystemMenuCount(Me)
        End Get

    End Property

    Public ReadOnly Property SystemMenuEvent() As Integer Implements IDialogAttributes.SystemMenuEvent
        Get
            Return WidgetSharedLibrary.SystemMenuEvent(Me)
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Set or return the title to be displayed in the title area of the Dialog.
    ''' </summary>
    Public Shadows Property Title() As String Implements IDialogAttributes.Title
        Get
            Return WidgetSharedLibrary.DialogTitle(Me)
        End Get
        Set(ByVal Value As String)
            WidgetSharedLibrary.DialogTitle(Me) = Value
        End Set
    End Property

#Region "PRIVATE CONSTANTS Section"

#End Region


#Region "PUBLIC PROPERTIES Section"

    Private ReadOnly Property majorTickLength(ByVal bounds As Rectangle) As Integer
        Get
            If bounds.Width < bounds.Height Then
                ' "/" is floating division, and the Integer return rounds half to even. For
                ' example, a 150x200 rectangle gives 7.5, which becomes 8.
                Return bounds.Width / 20
            Else
                Return bounds.Height / 20
            End If
        End Get
    End Property

    Private ReadOnly Property minorTickLength(ByVal bounds As Rectangle) As Integer
        Get
            If bounds.Width < bounds.Height Then
                ' For the same 150x200 rectangle, 150 / 40 = 3.75, which becomes 4.
                Return bounds.Width / 40
            Else
                Return bounds.Height / 40
            End If
        End Get
    End Property

#End Region


#Region "INHERITED EVENTS Section"

    Private Sub WClock_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyClass.KeyDown
        If e.KeyData = Keys.F1 AndAlso WidgetManagement.ShowContextHelpOnF1 Then
            WidgetSharedLibrary.ShowContextHelp(Me, WidgetName)
        End If
    End Sub

    Private Sub WClock_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyClass.MouseClick
        If e.Button = MouseButtons.Right AndAlso WidgetManagement.ShowContextHelpOnRightClick Then
            WidgetSharedLibrary.ShowContextHelp(Me, WidgetName)
        End If
    End Sub

    Private Sub WClock_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyClass.Paint

    End Sub

    Private Sub WClock_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyClass.Resize
        ' A resize repaints the face and refreshes the label text without waiting for the next
        ' tick.
        UpdateWidget()
    End Sub

    Private Sub WClock_Update(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        UpdateWidget()
    End Sub

    Private Sub UpdateWidget()

        ' The analog face is redrawn on every tick, whatever the clock type.
        Me.Invalidate()

        If m_clockType = ClockType.Timer Then
            UpdateTimerTime()
            If TimerState = ClockTimerState.Running Then
                ' UpdateTimerTime has already advanced the count on this tick, so this compares
                ' the new value. Counting down ends at zero; counting up ends at
                ' TimerValue. For example, with TimerValue 5000 and TimerUpdate 1000, a
                ' down count reaches 0 on the fifth running tick.
                If m_timerCurVal <= 0 OrElse m_timerCurVal >= m_timerValue Then
                    WidgetManagement.BPW_log_event(Me, EVENT_TIMER, "TIMER") 'Web logging
                    If Me.TimerRepeat Then
                        ' With repeat on, the count returns to its start value and keeps running;
                        ' otherwise the timer stops at the end value.
                        UpdateTimerCurrentValue()
                    Else
                        Me.TimerState = ClockTimerState.Stopped
                    End If
                End If
            End If
        Else
            UpdateDigitalTime()
            ' An empty string or "0" means no alarm is armed, so nothing is parsed.
            If Me.AlarmTime.Length > 0 AndAlso Not Me.AlarmTime.Equals("0") Then
                CheckForAlarmEvent()
            End If
        End If
    End Sub

    Private Delegate Sub UpdateDigitalTimeDelegate()

    Private Sub UpdateDigitalTime()
        ' Elapsed runs off the UI thread, so the label must be touched on its owning thread.
        ' Invoke re-enters this method there and blocks the timer thread until it finishes.
        If Me.m_DigitalPanel.InvokeRequired Then
            Me.m_DigitalPanel.Invoke(New UpdateDigitalTimeDelegate(AddressOf UpdateDigitalTime))
        Else
            If m_militaryTime Then
                If m_secondsVisible Then
                    m_DigitalPanel.Text = Now.ToString("HH:mm:ss")
                Else
                    m_DigitalPanel.Text = Now.ToString("HH:mm")
                End If
            Else
                If m_secondsVisible Then
                    m_DigitalPanel.Text = Now.ToString("hh:mm:ss tt")
                Else
                    m_DigitalPanel.Text = Now.ToString("hh:mm tt")
                End If
            End If
        End If
    End Sub

    Private Delegate Sub UpdateTimerTimeDelegate()

    Private Sub UpdateTimerTime()
        If Me.m_DigitalPanel.InvokeRequired Then
            Me.m_DigitalPanel.Invoke(New UpdateTimerTimeDelegate(AddressOf UpdateTimerTime))
        Else
            ' The counter is shown as a time of day by adding it to midnight. For example, 90500
            ' ms displays as 00:01:30:500. A count of 24 hours or more wraps around in the HH
            ' field.
            Dim d As DateTime = DateTime.Parse("00:00:00")

            If m_timerState = ClockTimerState.Running Then
                If m_timerDirection = ClockTimerDirection.Down Then
                    ' Each tick moves the count by the configured interval, not by measured
                    ' elapsed time, so a late or delayed tick is not made up.
                    m_timerCurVal -= m_timerUpdate
                    ' The count stops at its end value rather than stepping past it.
                    If m_timerCurVal < 0 Then m_timerCurVal = 0
                Else
                    m_timerCurVal += m_timerUpdate
                    If m_timerCurVal > m_timerValue Then m_timerCurVal = m_timerValue
                End If

                d = d.AddMilliseconds(m_timerCurVal)
            ElseIf m_timerState = ClockTimerState.Reset Then
                ' While in Reset, the count is reloaded every tick, so the display holds at the
                ' start value until the state changes.
                UpdateTimerCurrentValue()
                d = d.AddMilliseconds(m_timerCurVal)
            ElseIf m_timerState = ClockTimerState.Stopped Then
                d = d.AddMilliseconds(m_timerCurVal)
            End If

            If m_showMilliSeconds Then
                m_DigitalPanel.Text = d.ToString("HH:mm:ss:fff")
            Else
                m_DigitalPanel.Text = d.ToString("HH:mm:ss")
            End If
        End If
    End Sub

    Private Sub CheckForAlarmEvent()
        Dim d As DateTime = DateTime.Parse(Me.AlarmTime)
        ' A time-only string parses to that time on today's date. The alarm fires only if a tick
        ' lands in the two seconds starting at that time. The default 1000 ms tick always lands
        ' there, but an interval over 2000 ms can step past it.
        If Now >= d AndAlso Now < d.AddSeconds(2) Then
            ' Setting "0" through the property stores an empty string, which the check in
            ' UpdateWidget skips, so an alarm fires only once until it is set again.
            Me.AlarmTime = "0"
            WidgetManagement.BPW_log_event(Me, EVENT_ALARM, "ALARM") 'Web logging
        End If
    End Sub

    ''' <summary>
    ''' The start value is TimerValue when counting down and 0 when counting up.
    ''' </summary>
    Private Sub UpdateTimerCurrentValue()
        If m_timerDirection = ClockTimerDirection.Down Then
            m_timerCurVal = m_timerValue
        Else
            m_timerCurVal = 0
        End If
    End Sub

#End Region


#Region "PROTECTED METHODS Section"
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' The whole background is filled here because AllPaintingInWmPaint and UserPaint leave
        ' background erasing to this method.
        Using bgBrush As New SolidBrush(Me.Background)
            e.Graphics.FillRectangle(bgBrush, Me.DisplayRectangle)
        End Using

        If m_border Then
            ' One pixel is taken off the width and height so the border's right and bottom edges
            ' stay inside the client area.
            CustomDrawing.RenderBorder(e.Graphics, New Rectangle(Me.ClientRectangle.X, Me.ClientRectangle.Y, Me.ClientRectangle.Width - 1, Me.ClientRectangle.Height - 1), Color.Empty)
        End If

        Dim bounds As Rectangle

        If Me.m_DigitalPanel.Visible Then
            ' When the label is shown, its height is taken off the drawing area so the face is not
            ' drawn under it.
            bounds = New Rectangle(1, 1, MyBase.Width, MyBase.Height - Me.m_DigitalPanel.Height)
        Else
            bounds = New Rectangle(1, 1, MyBase.Width, MyBase.Height)
        End If

        If m_clockType = ClockType.Analog OrElse m_clockType = ClockType.Mixed Then
            If bounds.Width > 0 AndAlso bounds.Height > 0 Then
                ' The face is drawn with anti-aliasing on an offscreen bitmap, then copied
                ' unscaled at the origin.
                Dim bmp As New Bitmap(bounds.Width, bounds.Height, PixelFormat.Format32bppArgb)
                Dim g As Graphics = Graphics.FromImage(bmp)
                g.SmoothingMode = SmoothingMode.AntiAlias

                DrawClock(g, GetSquareBounds(bounds))
                g.Dispose()
                e.Graphics.DrawImageUnscaled(bmp, New Point(0, 0))
                bmp.Dispose()
            End If

        End If

    End Sub

    Private Sub DrawClock(ByVal g As Graphics, ByVal bounds As Rectangle)
        If m_clockType = ClockType.Analog OrElse m_clockType = ClockType.Mixed Then
            DrawClockFace(g, bounds)
            DrawHands(g, bounds)
            DrawCenter(g, bounds)
        End If
    End Sub

    Private Sub DrawHands(ByVal g As Graphics, ByVal bounds As Rectangle)
        Dim len As Integer = GetRadius(bounds)

        If Me.SecondsVisible Then
            If UseUpdatedGraphics Then
                ' The hand turns 6 degrees per second, with the same -90 offset used by all hands.
                ' For example, second 15 gives 0 degrees.
                DrawHand(g, Me.SecondsPen, bounds, len - 5, 1, Now.Second * 6 - 90)
            Else
                DrawHand(g, Me.Pen, bounds, len - 5, 1, Now.Second * 6 - 90)
            End If
        End If

        ' The hour hand turns 30 degrees per hour plus half a degree per minute. For example, 3:40
        ' gives 90 - 90 + 20 = 20 degrees. It is drawn at half the radius, 4 px wide.
        DrawHand(g, Me.Pen, bounds, len / 2, 4, (Now.Hour Mod 12) * 30 - 90 + CInt(Now.Minute / 2))

        ' The minute hand turns 6 degrees per minute plus one degree per 10 seconds, with CInt
        ' rounding half to even. For example, 45 s adds 4, not 5.
        DrawHand(g, Me.Pen, bounds, len * 3 / 4, 2, Now.Minute * 6 - 90 + CInt(Now.Second / 10))
    End Sub

    Private Sub DrawHand(ByVal g As Graphics, ByVal col As Color, ByVal bounds As Rectangle, ByVal length As Integer, ByVal width As Integer, ByVal degree As Integer)
        Using p As System.Drawing.Pen = New System.Drawing.Pen(col, width)
            Dim centerPoint As Point = GetCenterPoint(bounds)
            Dim endPoint As Point = CustomDrawing.VectorToPoint(degree, length, centerPoint)
            g.DrawLine(p, centerPoint, endPoint)
        End Using
    End Sub

    Private Sub DrawCenter(ByVal g As Graphics, ByVal bounds As Rectangle)
        Using centerB As SolidBrush = New SolidBrush(Me.Pen)
            Dim centerPoint As Point = GetCenterPoint(bounds)
            g.FillEllipse(centerB, New Rectangle(centerPoint.X - 3, centerPoint.Y - 3, 6, 6))
        End Using
    End Sub

    Private Sub DrawClockFace(ByVal g As Graphics, ByVal bounds As Rectangle)
        Dim innerP As System.Drawing.Pen

        'Set outline with
        If bounds.Width > 200 Then
            innerP = New System.Drawing.Pen(Me.Pen, 2)
        Else
            innerP = New System.Drawing.Pen(Me.Pen, 1)
        End If

        If UseUpdatedGraphics Then
            Dim bb As Rectangle = CustomDrawing.GetBrushRectangle(bounds)
            Dim faceBrush As System.Drawing.Brush
            ' Light faces get a dark shading overlay and dark faces a light one, so the gradient
            ' stays visible on either.
            If FacePen.GetBrightness > 0.7 Then
                faceBrush = New LinearGradientBrush(bb, CustomDrawing.Transparent(Color.Black, 0), CustomDrawing.Transparent(Color.Black, 60), 45, False)
            Else
                faceBrush = New LinearGradientBrush(bb, CustomDrawing.Transparent(Color.White, 80), CustomDrawing.Transparent(Color.White, 0), 45, False)
            End If
            Dim solidBrush As System.Drawing.SolidBrush = New System.Drawing.SolidBrush(FacePen)
            g.FillEllipse(solidBrush, bounds)
            g.FillEllipse(faceBrush, bounds)
            g.DrawEllipse(innerP, bounds)
            solidBrush.Dispose()
            faceBrush.Dispose()
        End If

        ' These are half lengths, so each tick straddles the radius, running from len - half to
        ' len + half.
        Dim majorTick As Integer = Me.majorTickLength(bounds) / 2
        Dim minorTick As Integer = Me.minorTickLength(bounds) / 2
        Dim len As Integer = GetRadius(bounds)
        Dim centerPoint As Point = GetCenterPoint(bounds)
        Dim p1 As Point
        Dim p2 As Point
        For i As Integer = 0 To 59
            ' Every fifth of the 60 ticks, the hour marks, uses the longer major length.
            If i Mod 5 = 0 Then
                p1 = CustomDrawing.VectorToPoint(i * 6, len - majorTick, centerPoint)
                p2 = CustomDrawing.VectorToPoint(i * 6, len + majorTick, centerPoint)
            Else
                p1 = CustomDrawing.VectorToPoint(i * 6, len - minorTick, centerPoint)
                p2 = CustomDrawing.VectorToPoint(i * 6, len + minorTick, centerPoint)
            End If
            g.DrawLine(innerP, p1, p2)
        Next
        innerP.Dispose()
    End Sub

    Private Function GetRadius(ByVal bounds As Rectangle) As Integer

        If bounds.Width < bounds.Height Then
            ' This leaves about a fifteenth of the shorter side as margin. For example, width 150
            ' gives (150 - 10) / 2 = 70.
            Return (bounds.Width - bounds.Width / 15) / 2
        Else
            Return (bounds.Height - bounds.Height / 15) / 2
        End If
    End Function

    Private Function GetSquareBounds(ByVal bounds As Rectangle) As Rectangle
        If bounds.Width < bounds.Height Then
            ' This is the largest square centred on the shorter side, inset 5 px. For example,
            ' 150x200 gives (5, 30, 140, 140).
            Return New Rectangle(5, CInt((bounds.Height - bounds.Width) / 2) + 5, bounds.Width - 10, bounds.Width - 10)
        Else
            Return New Rectangle(CInt((bounds.Width - bounds.Height) / 2) + 5, 5, bounds.Height - 10, bounds.Height - 10)
        End If
    End Function

    Private Function GetCenterPoint(ByVal bounds As Rectangle) As Point
        ' CInt rounds half to even, so odd sizes can land the centre either side of the half
        ' pixel.
        Return New Point(bounds.X + CInt(bounds.Width / 2), bounds.Y + CInt(bounds.Height / 2))
    End Function
#End Region

#Region "PRIVATE PROPERTIES Section"

    ''' <summary>
    ''' When Standard, the clock face is filled and shaded;
    ''' when Legacy, only the outline, ticks and hands are drawn.
    ''' </summary>
    <System.ComponentModel.Category("Appearance")> _
   Public Property Appearance() As WidgetControl.Appearance
        Get
            Return m_appearance
        End Get
        Set(ByVal Value As WidgetControl.Appearance)
            m_appearance = Value
            If m_appearance = WidgetControl.Appearance.Standard Then
                ' Standard turns on the filled, shaded face and a separately coloured seconds
                ' hand; Legacy turns them off. Any other value leaves the setting unchanged.
                Me.UseUpdatedGraphics = True
            ElseIf m_appearance = WidgetControl.Appearance.Legacy Then
                Me.UseUpdatedGraphics = False
            End If
        End Set
    End Property

    ''' <summary>
    ''' Causes the application log event on the Web to generate an ALARM event when the appropriate time is reached.
    ''' </summary>
    Public Property AlarmTime() As String
        Get
            Return m_alarmTime
        End Get
        Set(ByVal value As String)
            ' "0" disarms the alarm. Any other string is parsed only to validate it; an
            ' unparseable value is reported and the previous alarm is kept.
            If value = "0" Then
                m_alarmTime = String.Empty
            Else
                Try
                    Dim d As DateTime = DateTime.Parse(value)
                Catch ex As Exception
                    WidgetManagement.Report_Error(Errors.InvalidValue)
                    Exit Property
                End Try
                m_alarmTime = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Hides the close button in the upper right corner.
    ''' </summary>
    Public Property Closeable() As Boolean
        Get
            Return WidgetSharedLibrary.Closable(Me)
        End Get
        Set(ByVal Value As Boolean)
            WidgetSharedLibrary.Closable(Me) = Value
        End Set
    End Property

    ''' <summary>
    ''' Sets or returns the font properties that can be used to format
    ''' the text displayed on a widget.
    ''' </summary>
    Public Property FONTS() As String
        Get
            Return WidgetManagement.WidgetGetFontSpec(m_hFont)
        End Get
        Set(ByVal value As String)
            Dim hFont As IntPtr
            ' The font handle is kept so the getter can report the font spec back.
            Dim f As Font = WidgetManagement.WidgetCreateFont(value, hFont)
            Me.Font = f
            m_hFont = hFont
        End Set
    End Property

    ''' <summary>
    ''' Set whether to use military time or not.
    ''' </summary>
    Public Property MilitaryTime() As Boolean
        Get
            Return m_militaryTime
        End Get
        Set(ByVal Value As Boolean)
            m_militaryTime = Value
        End Set
    End Property

    ''' <summary>
    ''' Sets or returns the Foreground color of a widget.
    ''' </summary>
    Public Property Pen() As Color
        Get
            Return MyBase.ForeColor
        End Get
        Set(ByVal value As Color)
            MyBase.ForeColor = value
            Me.m_DigitalPanel.ForeColor = value
        End Set
    End Property


    ''' <summary>
    ''' Set weather or not to display seconds.
    ''' </summary>
    Public Property SecondsVisible() As Boolean
        Get
            Return m_secondsVisible
        End Get
        Set(ByVal Value As Boolean)
            m_secondsVisible = Value
        End Set
    End Property

    ''' <summary>
    ''' Set or return the direction in which the Timer counts
    ''' </summary>
    Public Property TimerDirection() As ClockTimerDirection
        Get
            Return m_timerDirection
        End Get
        Set(ByVal Value As ClockTimerDirection)
            m_timerDirection = Value
            ' Changing direction restarts the count from the new direction's start value.
            UpdateTimerCurrentValue()
        End Set
    End Property

    ''' <summary>
    ''' When set to True the Timer repeats its counting cycle upon reaching the
    ''' TimerValue property.
    ''' </summary>
    Public Property TimerRepeat() As Boolean
        Get
            Return m_timerRepeat
        End Get
        Set(ByVal Value As Boolean)
            m_timerRepeat = Value
        End Set
    End Property


    ''' <summary>
    ''' Set of return the State in which the Timer is running.
    ''' </summary>
    Public Property TimerState() As ClockTimerState
        Get
            Return m_timerState
        End Get
        Set(ByVal Value As ClockTimerState)
            ' Only the state is stored here; a Reset reloads the count on the next tick.
            m_timerState = Value
        End Set
    End Property

    ''' <summary>
    ''' The interval, in milliseconds, at which the display is updated.
    ''' </summary>
    Public Property TimerUpdate() As Integer
        Get
            Return m_timerUpdate
        End Get
        Set(ByVal Value As Integer)
            ' Accepted range is 1 to 32767 ms; anything else is reported and the previous interval
            ' is kept.
            If Value <= 0 Or Value > 32767 Then
                WidgetManagement.Report_Error(Errors.InvalidValue)
                Exit Property
            End If
            m_timerUpdate = Value
            m_timer.Interval = Value
            ' Milliseconds are shown only when the interval is not a whole number of seconds. For
            ' example, 500 shows them and 2000 does not.
            If Value Mod 1000 = 0 Then
                m_showMilliSeconds = False
            Else
                m_showMilliSeconds = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' the number of milliseconds that the Timer will count.
    ''' </summary>
    Public Property TimerValue() As Long
        Get
            Return m_timerValue
        End Get
        Set(ByVal Value As Long)
            m_timerValue = Value
            ' A new TimerValue also restarts the count from its start value.
            UpdateTimerCurrentValue()
        End Set
    End Property


    ''' <summary>
    ''' Set whether to display the Clock or Timer
    ''' </summary>
    Public Property Type() As ClockType
        Get
            Return m_clockType
        End Get
        Set(ByVal Value As ClockType)
            m_clockType = Value

            ' Analog hides the label so OnPaint uses the full height. Mixed docks the label under
            ' the face, and Digital and Timer let it fill the control.
            Select Case m_clockType
                Case ClockType.Analog
                    Me.m_DigitalPanel.Visible = False
                Case ClockType.Digital
                    Me.m_DigitalPanel.Visible = True
                    Me.m_DigitalPanel.Dock = DockStyle.Fill
                Case ClockType.Mixed
                    Me.m_DigitalPanel.Visible = True
                    Me.m_DigitalPanel.Dock = DockStyle.Bottom
                Case ClockType.Timer
                    Me.m_DigitalPanel.Visible = True
                    Me.m_DigitalPanel.Dock = DockStyle.Fill
            End Select

        End Set
    End Property

    'Hiding the property from the propertygrid
    Private Property UseUpdatedGraphics() As Boolean
        Get
            Return m_useUpdatedGraphics
        End Get
        Set(ByVal Value As Boolean)
            m_useUpdatedGraphics = Value
        End Set
    End Property

    ''' <summary>
    ''' Set or returns the color of the clock face.
    ''' </summary>
    Public Property FacePen() As Color
        Get
            Return m_facePen
        End Get
        Set(ByVal Value As Color)
            m_facePen = Value
        End Set
    End Property


    ''' <summary>
    ''' Set or returns the Color of the seconds.
    ''' </summary>
    Public Property SecondsPen() As Color
        Get
            Return m_secondsPen
        End Get
        Set(ByVal Value As Color)
            m_secondsPen = Value
        End Set
    End Property


#End Region

    ''' <summary>
    ''' Controls what type of Clock widget is being displayed
    ''' </summary>
    Public Enum ClockType
        Analog
        Digital
        Mixed
        Timer
    End Enum

    ''' <summary>
    ''' Controls what direction the Timer is counted.
    ''' </summary>
    Public Enum ClockTimerDirection
        Down
        Up
    End Enum

    ''' <summary>
    ''' Controls what state to use when counting the timer.
    ''' </summary>
    Public Enum ClockTimerState
        Reset
        [Stopped]
        Running
    End Enum
End Class
