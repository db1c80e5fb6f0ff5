' Exposes the graph's settings and data as properties for the widget framework and the property
' grid, which ICustomTypeDescriptor narrows to the names in VisibleProperties. Framework
' attributes are forwarded to WidgetSharedLibrary. Per-axis properties act on the axis chosen by
' CurrentAxis, and per-trace properties act on the trace chosen by CurrentTrace, or on every trace
' when none is chosen, so the selector must be set first. XYGraphAxis turns origin, range, spacing
' and pixel length into a pixel ratio and tick arrays on every change, and XYGraphTrace pairs X
' and Y arrays into points. Setters that change the layout call CreateRectangles; the others only
' repaint.
Partial Public Class WXYGraph

    Implements System.ComponentModel.ICustomTypeDescriptor
    Implements WidgetControl.IWidget
    Implements WidgetControl.IGenericAttributes
    Implements WidgetControl.IDialogAttributes

#Region "Declarations"
    'The following lines MUST be defined at the beginning of your user control.
    Dim m_ID As Short
    ''' <summary>
    ''' The ID and SysID properties in the control half of the class read and write this field and
    ''' m_ID above, which hold the identifiers set through IWidget.
    ''' </summary>
    Dim m_SysID As Short

    'Properties that should be visible in the VB IDE:
    'This array should be modified to make any new attributes of
    'this widget visible in the IDE.
    '
    Private VisibleProperties() As String = {"Appearance", _
                                             "Background", _
                                             "Border", _
                                             "Focus", _
                                             "Height", _
                                             "HelpFile", _
                                             "HelpTopic", _
                                             "InsideHeight", _
                                             "InsideWidth", _
                                             "RestoreScreen", _
                                             "StackingOrder", _
                                             "UserData", _
                                             "Version", _
                                             "Visible", _
                                             "Width", _
                                             "X", _
                                             "Y", _
                                             "Maximizable", _
                                             "Minimizable", _
                                             "Movable", _
                                             "Resizable", _
                                             "SystemMenu", _
                                             "SystemMenuCount", _
                                             "SystemMenuEvent", _
                                             "Title", _
                                             "Closeable", _
                                             "CurrentAxis", _
                                             "CurrentTrace", _
                                             "GridPen", _
                                             "Marker", _
                                             "Marker1Trace", _
                                             "Marker2Trace", _
                                             "Marker1X", _
                                             "Marker1Y", _
                                             "Marker2X", _
                                             "Marker2Y", _
                                             "Orientation", _
                                             "SharedX", _
                                             "ShowGrid", _
                                             "TraceBackground", _
                                             "TraceCount", _
                                             "CompressX", _
                                             "CompressY", _
                                             "PointCapacity", _
                                             "PointSymbol", _
                                             "TraceLabel", _
                                             "TracePen", _
                                             "TraceVisible", _
                                             "ValidPoints", _
                                             "XData", _
                                             "YData", _
                                             "AutoScale", _
                                             "AutoTick", _
                                             "AxisLabel", _
                                             "LogTicks", _
                                             "Logarithmic", _
                                             "MinorTicks", _
                                             "NumberFormat", _
                                             "Origin", _
                                             "Pen", _
                                             "Range", _
                                             "ShowNumbering", _
                                             "ShowTicks", _
                                             "TickOrigin", _
                                             "TickSpacing", _
                                             "Size", _
                                             "Location"}
#End Region

#Region "IGenericAttributes Implementation"

    '********************************************************
    ' MISC Required Methods
    '********************************************************
    Public Shared ReadOnly Property CreatesWindow() As Boolean
        Get
            ' The widget reports that it owns a window of its own, whatever the instance.
            Return True
        End Get
    End Property
    'The ADDHWND method is called to tell your user control to set its parent to pWND. This is needed to have modal windows
    'on top of the contained form (if application is contained) under NT.
    Public Function AddToParent(ByVal parent As Object) As WidgetControl.Errors Implements WidgetControl.IWidget.AddToParent
        ' Add code to change the parent of the control using the SetParent API.
        Return WidgetControl.Errors.ParentWidgetDoesNotSupportChild
    End Function

    '********************************************************
    ' BASIC Attribute Properties
    '********************************************************
    Public Shared ReadOnly Property WidgetName() As String
        Get
            ' You will need to update IXX to be the base for the name of
            ' your user control. Always prefix this control with an I.
            Return "XY GRAPH"
        End Get
    End Property
    ''' <summary>
    ''' Gives the framework the same VisibleProperties array that FilterProperties uses, returned as
    ''' the field itself rather than a copy, so the listed names match what the property grid shows.
    ''' </summary>
    Public ReadOnly Property PropertyNames() As String() Implements WidgetControl.IWidget.PropertyNames
        Get
            Return VisibleProperties
        End Get
    End Property
    ''' <summary>
    ''' Keeps only the descriptors whose Name appears in VisibleProperties, in the order the
    ''' incoming collection has them. A name in the array with no matching property is never
    ''' matched. Properties absent from the array, such as Digits, MinimumScroll and the
    ''' MARKER1IX-style aliases, drop out of the grid.
    ''' </summary>
    Private Function FilterProperties(ByVal pdc As System.ComponentModel.PropertyDescriptorCollection) As System.ComponentModel.PropertyDescriptorCollection

        ' Starts from an empty collection and adds to it, so the collection passed in is read but
        ' not changed.
        Dim filteredProperties As New System.ComponentModel.PropertyDescriptorCollection(New System.ComponentModel.PropertyDescriptor() {})

        ' The names are copied to a list only to use List.Contains, whose default string
        ' comparison is exact and case-sensitive, so "Marker1X" would not match "MARKER1X".
        Dim attributes As New List(Of String)
        For Each propertyName As String In VisibleProperties
            attributes.Add(propertyName)
        Next

        Dim pd As System.ComponentModel.PropertyDescriptor
        For Each pd In pdc
            If attributes.Contains(pd.Name) Then
                filteredProperties.Add(pd)
            End If
        Next pd

        Return filteredProperties

    End Function

    '********************************************************
    ' BASIC SUPPORT Methods REQUIRED For ICustomTypeDescriptor
    '********************************************************
    'Get a collection of the attributes for the control
    Public Function GetAttributes() As System.ComponentModel.AttributeCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetAttributes
        ' Each ICustomTypeDescriptor member below asks TypeDescriptor with noCustomTypeDesc set to
        ' True. That makes it read the type's plain metadata instead of calling back into these
        ' same members, so there is no recursion.
        Return System.ComponentModel.TypeDescriptor.GetAttributes(Me, True)
    End Function
    'Get the classname of the control(universal method in each OCX) (Can NOT hide/remove this from properties box)
    Public Function GetClassName() As String Implements System.ComponentModel.ICustomTypeDescriptor.GetClassName
        Return System.ComponentModel.TypeDescriptor.GetClassName(Me, True)
    End Function
    'Get the component name of the control(universal method in each OCX) (Can NOT hide/remove this from properties box)
    Public Function GetComponentName() As String Implements System.ComponentModel.ICustomTypeDescriptor.GetComponentName
        Return System.ComponentModel.TypeDescriptor.GetComponentName(Me, True)
    End Function
    'Get the TypeConverter for the control
    Public Function GetConverter() As System.ComponentModel.TypeConverter Implements System.ComponentModel.ICustomTypeDescriptor.GetConverter
        Return System.ComponentModel.TypeDescriptor.GetConverter(Me, True)
    End Function
    'Gets the default event for the control
    Public Function GetDefaultEvent() As System.ComponentModel.EventDescriptor Implements System.ComponentModel.ICustomTypeDescriptor.GetDefaultEvent
        Return System.ComponentModel.TypeDescriptor.GetDefaultEvent(Me, True)
    End Function
    'Gets the default Property for the control(usually left blank)
    Public Function GetDefaultProperty() As System.ComponentModel.PropertyDescriptor Implements System.ComponentModel.ICustomTypeDescriptor.GetDefaultProperty
        Return System.ComponentModel.TypeDescriptor.GetDefaultProperty(Me, True)
    End Function
    'Gets the editor for the control
    Public Function GetEditor(ByVal editorBaseType As System.Type) As Object Implements System.ComponentModel.ICustomTypeDescriptor.GetEditor
        Return System.ComponentModel.TypeDescriptor.GetEditor(Me, editorBaseType, True)
    End Function
    'Gets the available events for the control
    Public Function GetEvents(ByVal attributes() As System.Attribute) As System.ComponentModel.EventDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetEvents
        Return System.ComponentModel.TypeDescriptor.GetEvents(Me, attributes, True)
    End Function
    'Gets the available events for the control
    Public Function GetEvents() As System.ComponentModel.EventDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetEvents
        Return System.ComponentModel.TypeDescriptor.GetEvents(Me, True)
    End Function
    'Gets the available properties for the control
    Public Function GetProperties(ByVal attributes() As System.Attribute) As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties
        ' Both GetProperties overloads send the reflected descriptors through FilterProperties,
        ' which is where the grid's list is cut down; TypeDescriptor applies the attributes filter
        ' first.
        Return FilterProperties(System.ComponentModel.TypeDescriptor.GetProperties(Me, attributes, True))
    End Function
    'Gets the available properties for the control
    Public Function GetProperties() As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties
        Return FilterProperties(System.ComponentModel.TypeDescriptor.GetProperties(Me, True))
    End Function
    'Get the 'parent' object that owns the specific property of an instance of the current 'child' object.
    Public Function GetPropertyOwner(ByVal pd As System.ComponentModel.PropertyDescriptor) As Object Implements System.ComponentModel.ICustomTypeDescriptor.GetPropertyOwner
        ' Every property, including the per-axis and per-trace ones, is read from this control;
        ' the axis and trace objects are reached only through it.
        Return Me
    End Function

    '********************************************************
    ' Other Basic Attribute Properties
    '********************************************************
    Public Property Background() As System.Drawing.Color Implements WidgetControl.IGenericAttributes.Background
        Get
            ' Background is the control's BackColor; OnPaint fills the whole client rectangle with
            ' it before drawing anything else.
            Return MyBase.BackColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            'Add additional code to set background color.
            MyBase.BackColor = value
            Invalidate()
        End Set
    End Property
    Property Border() As Boolean Implements WidgetControl.IGenericAttributes.Border
        Get
            Return m_border
        End Get
        Set(ByVal value As Boolean)
            m_border = value
            'Add additional code to draw/remove the border.
            'Optional: Raise the EventSize event, since changing the border can change the inside width and height.
        End Set
    End Property
    ''' <summary>
    ''' The getter reports keyboard focus on this control, but the setter acts on the form. In a
    ''' ContainedForm it sets ApplicationFocus either way; otherwise only True does anything, by
    ''' focusing the parent form, and False is ignored.
    ''' </summary>
    Public Property Focus() As Boolean Implements WidgetControl.IGenericAttributes.Focus
        Get
            'Add additional code to return whether the control has the focus.
            Return MyBase.Focused
        End Get
        Set(ByVal value As Boolean)
            'Add additional code to set the focus in or out of the control.
            Dim contained As WidgetControl.ContainedForm = TryCast(ImmediateParentForm, WidgetControl.ContainedForm)
            If contained IsNot Nothing Then
                contained.ApplicationFocus = value
            Else
                If value AndAlso ImmediateParentForm IsNot Nothing Then
                    ImmediateParentForm.Focus()
                End If
            End If
        End Set
    End Property

    ' Members HEIGHT, WIDTH, X and Y are scaling output properties 
    ' regardless of the value of ScaleMode. They have their units
    ' in Fortran points, and must be scaled accordingly, if they
    ' are used for dimensioning the control or its window.

    Public Property Height() As Integer Implements WidgetControl.IGenericAttributes.Height
        Get
            ' Height, Width, X and Y are read and written through WidgetSharedLibrary rather than
            ' Control; the constructor's Height = 300 and Width = 400 also go through these
            ' setters.
            Return WidgetControl.WidgetSharedLibrary.DialogHeight(Me)
        End Get
        Set(ByVal value As Integer)
            'Add additional code to send message to parent manager to change height (only if parent is a 18 gen manager).
            WidgetControl.WidgetSharedLibrary.DialogHeight(Me) = value
        End Set
    End Property
    Public Property HelpFile() As String Implements WidgetControl.IGenericAttributes.HelpFile
        Get
            Return m_helpFile
        End Get
        Set(ByVal value As String)
            m_helpFile = value
        End Set
    End Property
    Public Property HelpTopic() As String Implements WidgetControl.IGenericAttributes.HelpTopic
        Get
            Return m_helpTopic
        End Get
        Set(ByVal value As String)
            m_helpTopic = value
        End Set
    End Property
    ''' <summary>
    ''' This is normally the control's own client height. For a level-0 widget, as judged by
    ''' WidgetSharedLibrary.IsLevel0Widget, it reports the parent form's client height instead;
    ''' InsideWidth below follows the same rule.
    ''' </summary>
    Public ReadOnly Property InsideHeight() As Integer Implements WidgetControl.IGenericAttributes.InsideHeight
        Get
            'Get the position and dimensions of the control manager containing the widget (Note the inside height of the control manager is implied).
            Dim clientHeight As Integer = Me.ClientSize.Height

            'Adjust if I'm a level 0 control.
            If WidgetControl.WidgetSharedLibrary.IsLevel0Widget(Me) Then
                clientHeight = ImmediateParentForm.ClientSize.Height
            End If

            Return clientHeight
        End Get
    End Property
    Public ReadOnly Property InsideWidth() As Integer Implements WidgetControl.IGenericAttributes.InsideWidth
        Get
            'Get the position and dimensions of the control manager containing the widget (Note the inside width of the control manager is implied).
            Dim clientWidth As Integer = Me.ClientSize.Width

            'Adjust if I'm a level 0 control.
            If WidgetControl.WidgetSharedLibrary.IsLevel0Widget(Me) Then
                clientWidth = ImmediateParentForm.ClientSize.Width
            End If

            Return clientWidth
        End Get
    End Property
    Public Property RestoreScreen() As Boolean Implements WidgetControl.IGenericAttributes.RestoreScreen
        Get
            'Add code to get whether screen restore is enabled.
            Return False
        End Get
        Set(ByVal value As Boolean)
            'Add code to set whether screen restore is enabled.
        End Set
    End Property
    ''' <summary>
    ''' The stacking order is this control's index in its parent's Controls collection, where index
    ''' 0 is the front of the z-order. Without a parent, the getter reaches End Get and returns the
    ''' default 0, and the setter does nothing.
    ''' </summary>
    Public Property StackingOrder() As Integer Implements WidgetControl.IGenericAttributes.StackingOrder
        Get
            'Add additional code to get stacking order.
            If Me.Parent IsNot Nothing AndAlso Me.Parent.Controls IsNot Nothing Then
                Return Me.Parent.Controls.IndexOf(Me)
            End If
        End Get
        Set(ByVal value As Integer)
            'Add additional code to set stacking order.
            If Me.Parent IsNot Nothing AndAlso Me.Parent.Controls IsNot Nothing Then
                Me.Parent.Controls.SetChildIndex(Me, value)
            End If
        End Set
    End Property
    Public Property UserData() As String Implements WidgetControl.IGenericAttributes.UserData
        Get
            Return m_userData
        End Get
        Set(ByVal value As String)
            m_userData = value
        End Set
    End Property
    ''' <summary>
    ''' Comes from the m_Version constant in the control half of the class.
    ''' </summary>
    Public ReadOnly Property Version() As String Implements WidgetControl.IGenericAttributes.Version
        Get
            Return m_Version
        End Get
    End Property
    ''' <summary>
    ''' The getter reads Control.Visible directly, while the setter goes through
    ''' WidgetSharedLibrary.Visible.
    ''' </summary>
    Public Overloads Property Visible() As Boolean Implements WidgetControl.IGenericAttributes.Visible
        Get
            'Return visible.
            Return MyBase.Visible
        End Get
        Set(ByVal value As Boolean)
            WidgetControl.WidgetSharedLibrary.Visible(Me) = value
        End Set
    End Property
    Public Property Width() As Integer Implements WidgetControl.IGenericAttributes.Width
        Get
            Return WidgetControl.WidgetSharedLibrary.DialogWidth(Me)
        End Get
        Set(ByVal value As Integer)
            'Add additional code to send message to parent manager to change width (only if parent is a 18 gen manager).
            WidgetControl.WidgetSharedLibrary.DialogWidth(Me) = value
        End Set
    End Property
    Public Property X() As Integer Implements WidgetControl.IGenericAttributes.X
        Get
            'Add additional code to get X.
            Return WidgetControl.WidgetSharedLibrary.DialogX(Me)
        End Get
        Set(ByVal value As Integer)
            'Add additional code to set the X coordinate of the control. This is in the units of the parent, (i.e. points for 18 gen, pixel for 19 gen).
            WidgetControl.WidgetSharedLibrary.DialogX(Me) = value
        End Set
    End Property
    Public Property Y() As Integer Implements WidgetControl.IGenericAttributes.Y
        Get
            'Add additional code to get Y.
            Return WidgetControl.WidgetSharedLibrary.DialogY(Me)
        End Get
        Set(ByVal value As Integer)
            'Add additional code to set the Y coordinate of the control. This is in the units of the parent, (i.e. points for 18 gen, pixel for 19 gen).
            WidgetControl.WidgetSharedLibrary.DialogY(Me) = value
        End Set
    End Property


#End Region

#Region "21 gen Dialog Members"

    ''' <summary>
    ''' The window-style members in this region all delegate to WidgetSharedLibrary with the control
    ''' itself as the key, so this class keeps no state for them.
    ''' </summary>
    Public Property Maximizable() As Boolean Implements WidgetControl.IDialogAttributes.Maximizable
        Get
            Return WidgetControl.WidgetSharedLibrary.Maximizable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetControl.WidgetSharedLibrary.Maximizable(Me) = value
        End Set
    End Property
    Public Property Minimizable() As Boolean Implements WidgetControl.IDialogAttributes.Minimizable
        Get
            Return WidgetControl.WidgetSharedLibrary.Minimizable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetControl.WidgetSharedLibrary.Minimizable(Me) = value
        End Set
    End Property
    Public Property Movable() As Boolean Implements WidgetControl.IDialogAttributes.Movable
        Get
            Return WidgetControl.WidgetSharedLibrary.Movable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetControl.WidgetSharedLibrary.Movable(Me) = value
        End Set
    End Property
    Public Property Resizable() As Boolean Implements WidgetControl.IDialogAttributes.Resizable
        Get
            Return WidgetControl.WidgetSharedLibrary.Resizable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetControl.WidgetSharedLibrary.Resizable(Me) = value
        End Set
    End Property
    Public Property SystemMenu() As String() Implements WidgetControl.IDialogAttributes.SystemMenu
        Get
            Return WidgetControl.WidgetSharedLibrary.SystemMenu(Me)
        End Get
        Set(ByVal value As String())
            WidgetControl.WidgetSharedLibrary.SystemMenu(Me) = value
        End Set
    End Property

    ' S_SYS_MENU - reference to SystemMenu property - for TB/18 compatibility
    Public Property [S_SYS_MENU]() As String Implements WidgetControl.IDialogAttributes.S_SYS_MENU
        Get
            ' S_SYS_MENU is a single-string view of SystemMenu: the getter returns the first
            ' entry, or an empty string when the menu is empty.
            If Me.SystemMenu.Length = 0 Then
                Return String.Empty
            Else
                Return Me.SystemMenu(0)
            End If
        End Get
        Set(ByVal value As String)
            ' Setting it replaces the whole menu with a one-entry array, so a menu of three items
            ' becomes just the new value.
            Dim sysMenu As New List(Of String)
            sysMenu.Add(value)
            Me.SystemMenu = sysMenu.ToArray
        End Set
    End Property

    ' A_SYS_MENU - reference to SystemMenu property - for TB/18 compatibility
    Public Property [A_SYS_MENU]() As String() Implements WidgetControl.IDialogAttributes.A_SYS_MENU
        Get
            Return Me.SystemMenu
        End Get
        Set(ByVal value As String())
            Me.SystemMenu = value
        End Set
    End Property

    Public ReadOnly Property SystemMenuCount() As Integer Implements WidgetControl.IDialogAttributes.SystemMenuCount
        Get
            Return WidgetControl.WidgetSharedLibrary.SystemMenuCount(Me)
        End Get
    End Property
    Public ReadOnly Property SystemMenuEvent() As Integer Implements WidgetControl.IDialogAttributes.SystemMenuEvent
        Get
            Return WidgetControl.WidgetSharedLibrary.SystemMenuEvent(Me)
        End Get
    End Property
    ''' <summary>
    ''' The constructor and Initialize both set this to "XYGraph".
    ''' </summary>
    Public Property Title() As String Implements WidgetControl.IDialogAttributes.Title
        Get
            Return WidgetControl.WidgetSharedLibrary.DialogTitle(Me)
        End Get
        Set(ByVal value As String)
            WidgetControl.WidgetSharedLibrary.DialogTitle(Me) = value
        End Set
    End Property

#End Region

#Region "Public Properties"
    ''' <summary>
    ''' Standard makes DrawGrid and DrawTraceLabels fill with a diagonal gradient from a very light
    ''' tint of TraceBackground to TraceBackground itself; any other value gives a flat fill.
    ''' </summary>
    <System.ComponentModel.Category("Appearance")> _
    Public Property Appearance() As WidgetControl.Appearance
        Get
            Return Me.m_appearance
        End Get
        Set(ByVal value As WidgetControl.Appearance)
            Me.m_appearance = value
            Me.Invalidate()
        End Set
    End Property
    <System.ComponentModel.Category("WindowStyle")> _
    Public Property Closeable() As Boolean
        Get
            Return WidgetControl.WidgetSharedLibrary.Closable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetControl.WidgetSharedLibrary.Closable(Me) = value
        End Set
    End Property

    ''' <summary>
    ''' CurrentAxis picks which axis the axis-wide properties below (AutoScale through TickSpacing,
    ''' and Digits) read and write. The setter treats any value other than X as Y. The constructor
    ''' switches it to set NumberFormat on both axes in turn.
    ''' </summary>
    <System.ComponentModel.Category("Behavior")> _
    Public Property CurrentAxis() As XYGraphAxisType
        Get
            If m_currentAxis Is m_XAxis Then
                Return XYGraphAxisType.X
            End If
            Return XYGraphAxisType.Y
        End Get
        Set(ByVal value As XYGraphAxisType)
            If value = XYGraphAxisType.X Then
                m_currentAxis = m_XAxis
            Else
                m_currentAxis = m_YAxis
            End If
        End Set
    End Property

    ''' <summary>
    ''' CurrentTrace is 1-based, and 0 means no trace is selected. With none selected, the per-trace
    ''' getters return defaults (0, empty, Color.Empty or Nothing) and the per-trace setters apply
    ''' the value to every trace.
    ''' </summary>
    <System.ComponentModel.Category("Behavior")> _
    Public Property CurrentTrace() As Integer
        Get
            If m_traces.Count = 0 Then
                Return 0
            End If
            If m_currentTrace Is Nothing Then
                Return 0
            End If
            Return m_traces.IndexOf(m_currentTrace) + 1
        End Get
        Set(ByVal value As Integer)
            ' The check allows 0, which clears the selection; with 4 traces, for example, 0 to 4
            ' are accepted and 5 is reported as out of range.
            If value < 0 Or value > m_traces.Count Then
                WidgetControl.WidgetManagement.Report_Error(WidgetControl.Errors.ValueOutOfRange)
                Exit Property
            End If

            If value = 0 Then
                m_currentTrace = Nothing
            ElseIf m_traces.Count >= value Then
                ' The trace object is stored rather than its number, so after TraceCount rebuilds
                ' the list the getter still finds its position through IndexOf.
                m_currentTrace = m_traces.Item(value - 1)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only DrawGrid uses this color: major lines are drawn in it as is, and dotted minor lines in
    ''' a lighter shade, so only the grid needs repainting.
    ''' </summary>
    <System.ComponentModel.Category("Appearance")> _
    Public Property GridPen() As System.Drawing.Color
        Get
            Return m_GridPen
        End Get
        Set(ByVal value As System.Drawing.Color)
            m_GridPen = value
            Invalidate(m_gridRect)
        End Set
    End Property

    ''' <summary>
    ''' The marker mode sets how many rows the marker panel takes (One takes 1, Two takes 2, Delta
    ''' or Ratio take 3), so the layout is rebuilt rather than just repainted.
    ''' </summary>
    <System.ComponentModel.Category("Behavior")> _
    Public Property Marker() As XYGraphGraphMarker
        Get
            Return m_Marker
        End Get
        Set(ByVal value As XYGraphGraphMarker)
            m_Marker = value
            CreateRectangles()
        End Set
    End Property

    ''' <summary>
    ''' Marker trace numbers are 1-based. The drawing, keyboard and mouse code use number minus 1 as
    ''' the index into m_traces, and this range check keeps that index valid for the current trace
    ''' count.
    ''' </summary>
    <System.ComponentModel.Category("Data")> _
    Public Property Marker1Trace() As Integer
        Get
            Return m_Marker1Trace
        End Get
        Set(ByVal value As Integer)
            If value < 1 Or value > m_traces.Count Then
                WidgetControl.WidgetManagement.Report_Error(WidgetControl.Errors.ValueOutOfRange)
                Exit Property
            End If
            ' Only the trace number changes here; the marker keeps its X and Y. A click on the
            ' marker panel or the Return key also moves the marker to the trace's first point.
            m_Marker1Trace = value
            Invalidate(Rectangle.Union(m_gridRect, m_markerRect))
        End Set
    End Property

    <System.ComponentModel.Category("Data")> _
    Public Property Marker2Trace() As Integer
        Get
            Return m_Marker2Trace
        End Get
        Set(ByVal value As Integer)
            If value < 1 Or value > m_traces.Count Then
                WidgetControl.WidgetManagement.Report_Error(WidgetControl.Errors.ValueOutOfRange)
                Exit Property
            End If
            m_Marker2Trace = value
            Invalidate(Rectangle.Union(m_gridRect, m_markerRect))
        End Set
    End Property

    ''' <summary>
    ''' The public marker setters only store and repaint. The MARKER1_MOVED and MARKER2_MOVED events
    ''' come only from the InternalMarker Y setters used for mouse and keyboard moves.
    ''' </summary>
    <System.ComponentModel.Category("Data")> _
         Public Property Marker1X() As Double
        Get
            Return m_Marker1X
        End Get
        Set(ByVal value As Double)
            m_Marker1X = value
            Invalidate(Rectangle.Union(m_gridRect, m_markerRect))
        End Set
    End Property
    ''' <summary>
    ''' Integer alias of Marker1X. The getter narrows the Double with CInt, which rounds half to
    ''' even, so 2.5 reads as 2 and 3.5 as 4; the setter widens the value and goes through Marker1X.
    ''' </summary>
    <ComponentModel.Browsable(False)> _
    Public Property MARKER1IX() As Integer
        Get
            Return m_Marker1X
        End Get
        Set(ByVal value As Integer)
            Marker1X = value
        End Set
    End Property
    ''' <summary>
    ''' Double alias of Marker1X; it reads the field and writes through Marker1X, so it repaints the
    ''' same way.
    ''' </summary>
    <ComponentModel.Browsable(False)> _
    Public Property MARKER1RX() As Double
        Get
            Return m_Marker1X
        End Get
        Set(ByVal value As Double)
            Marker1X = value
        End Set
    End Property

    <System.ComponentModel.Category("Data")> _
         Public Property Marker1Y() As Double
        Get
            Return m_Marker1Y
        End Get
        Set(ByVal value As Double)
            m_Marker1Y = value
            Invalidate(Rectangle.Union(m_gridRect, m_markerRect))
        End Set
    End Property
    ''' <summary>
    ''' Uses the same rounding as MARKER1IX, so a Y of -1.5 reads as -2.
    ''' </summary>
    <ComponentModel.Browsable(False)> _
    Public Property MARKER1IY() As Integer
        Get
            Return m_Marker1Y
        End Get
        Set(ByVal value As Integer)
            Marker1Y = value
        End Set
    End Property
    <ComponentModel.Browsable(False)> _
    Public Property MARKER1RY() As Double
        Get
            Return m_Marker1Y
        End Get
        Set(ByVal value As Double)
            Marker1Y = value
        End Set
    End Property

    <System.ComponentModel.Category("Data")> _
         Public Property Marker2X() As Double
        Get
            Return m_Marker2X
        End Get
        Set(ByVal value As Double)
            m_Marker2X = value
            Invalidate(Rectangle.Union(m_gridRect, m_markerRect))
        End Set
    End Property
    <ComponentModel.Browsable(False)> _
    Public Property MARKER2IX() As Integer
        Get
            Return m_Marker2X
        End Get
        Set(ByVal value As Integer)
            m_Marker2X = value
        End Set
    End Property
    <ComponentModel.Browsable(False)> _
    Public Property MARKER2RX() As Double
        Get
            Return m_Marker2X
        End Get
        Set(ByVal value As Double)
            Marker2X = value
        End Set
    End Property

    <System.ComponentModel.Category("Data")> _
         Public Property Marker2Y() As Double
        Get
            Return m_Marker2Y
        End Get
        Set(ByVal value As Double)
            m_Marker2Y = value
            Invalidate(Rectangle.Union(m_gridRect, m_markerRect))
        End Set
    End Property
    ''' <summary>
    ''' MARKER2IY and MARKER2RY mirror MARKER1IY and MARKER1RY for marker 2, writing through
    ''' Marker2Y.
    ''' </summary>
    Public Property MARKER2IY() As Integer
        Get
            Return m_Marker2Y
        End Get
        Set(ByVal value As Integer)
            Marker2Y = value
        End Set
    End Property
    Public Property MARKER2RY() As Double
        Get
            Return m_Marker2Y
        End Get
        Set(ByVal value As Double)
            Marker2Y = value
        End Set
    End Property

    ''' <summary>
    ''' Up and Down lay the X axis across the screen, numbered at the bottom, with Y on the side;
    ''' Left and Right swap them. GraphPointToScreenPoint reads the orientation itself and
    ''' CreateRectangles reads m_horizontal, so both are set here before the layout is rebuilt.
    ''' </summary>
    <System.ComponentModel.Category("Appearance")> _
    Public Property Orientation() As XYGraphOrientation
        Get
            Return m_Orientation
        End Get
        Set(ByVal value As XYGraphOrientation)
            m_Orientation = value
            If value = XYGraphOrientation.Up Or value = XYGraphOrientation.Down Then
                m_horizontal = True
            Else
                m_horizontal = False
            End If
            CreateRectangles()
        End Set
    End Property


    ''' <summary>
    ''' With SharedX set, XData writes only trace 1, and each trace pairs its own YData with trace
    ''' 1's X values when its points are rebuilt.
    ''' </summary>
    <System.ComponentModel.Category("Behavior"), System.ComponentModel.Browsable(False)> _
    Public Property SharedX() As Boolean
        Get
            Return m_SharedX
        End Get
        Set(ByVal value As Boolean)
            m_SharedX = value
        End Set
    End Property

    ''' <summary>
    ''' None draws no grid lines, Major draws the major lines, and Minor adds dotted minor lines;
    ''' tick bars and numbering are drawn either way.
    ''' </summary>
    <System.ComponentModel.Category("Appearance")> _
    Public Property ShowGrid() As XYGraphShowGrid
        Get
            Return m_ShowGrid
        End Get
        Set(ByVal value As XYGraphShowGrid)
            m_ShowGrid = value
            Invalidate(m_gridRect)
        End Set
    End Property

    ''' <summary>
    ''' Used for the grid, the trace-label legend and the marker buttons, which lie in different
    ''' parts of the control, so the whole control is repainted.
    ''' </summary>
    <System.ComponentModel.Category("Appearance")> _
    Public Property TraceBackground() As System.Drawing.Color
        Get
            Return m_TraceBackground
        End Get
        Set(ByVal value As System.Drawing.Color)
            m_TraceBackground = value
            Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Rebuilds the trace list at the new size. Traces at indexes below the new count are kept as
    ''' they are, new ones take their color from the logical pen GraphTraceN (N is the 1-based
    ''' number), and the rest are disposed. Going from 4 to 2 keeps traces 1 and 2 and disposes 3
    ''' and 4; going from 2 to 4 adds traces 3 and 4.
    ''' </summary>
    <System.ComponentModel.Category("Data")> _
    Public Property TraceCount() As Integer
        Get
            Return m_traces.Count
        End Get
        Set(ByVal value As Integer)
            Dim existingTraces As New List(Of XYGraphTrace)

            ' Counts from 1 to 100 are accepted; anything else is reported and the list is left
            ' untouched.
            If value < 1 Or value > 100 Then
                WidgetControl.WidgetManagement.Report_Error(WidgetControl.Errors.ValueOutOfRange)
                Exit Property
            End If

            For i As Integer = 0 To value - 1
                ' When m_traces.Count - 1 is less than i, index i does not exist yet, so a new
                ' trace is made.
                If m_traces.Count - 1 < i Then
                    'Not enough traces currently.
                    existingTraces.Add(New XYGraphTrace(Me))
                    ' existingTraces holds exactly i items before this Add, so Item(i) is the
                    ' trace just added.
                    Dim temp As XYGraphTrace = existingTraces.Item(i)
                    temp.TracePen = WidgetControl.WidgetManagement.pen_color(WidgetControl.Configuration.LogicalPen("GraphTrace" & (i + 1).ToString, 256))
                Else
                    existingTraces.Add(m_traces.Item(i))
                End If
            Next

            ' Disposing releases each dropped trace's pen and brush. The kept traces are the same
            ' objects, so their data and settings carry over.
            For Each Trace As XYGraphTrace In m_traces
                If Not existingTraces.Contains(Trace) Then
                    Trace.Dispose()
                End If
            Next

            ' A selected trace that was dropped is deselected, which makes the per-trace setters
            ' act on all traces until CurrentTrace is set again.
            If m_currentTrace IsNot Nothing AndAlso Not existingTraces.Contains(m_currentTrace) Then
                m_currentTrace = Nothing
            End If
            ' A marker on a dropped trace goes back to trace 1, as stepping past the last does.
            If m_Marker1Trace > value Then m_Marker1Trace = 1
            If m_Marker2Trace > value Then m_Marker2Trace = 1

            ' The list is cleared and refilled in place rather than replaced, so the same List
            ' instance keeps serving XYGraphTrace.UpdatePoints, which reads trace 1 through it for
            ' SharedX.
            m_traces.Clear()
            m_traces.AddRange(existingTraces)
        End Set
    End Property

    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.Category("Behavior")> _
    Public Property CompressX() As Boolean
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.Category("Behavior")> _
     Public Property CompressY() As Boolean
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    ''' <summary>
    ''' PointCapacity ranges from 0 to 1,000,000 and applies to the current trace or, with none
    ''' selected, to every trace. ValidPoints below checks its value against this getter.
    ''' </summary>
    <System.ComponentModel.Category("Data")> _
    Public Property PointCapacity() As Long
        Get
            If m_currentTrace IsNot Nothing Then
                Return m_currentTrace.PointCapacity
            End If
            Return 0
        End Get
        Set(ByVal value As Long)
            If value < 0 Or value > 1000000 Then
                WidgetControl.WidgetManagement.Report_Error(WidgetControl.Errors.ValueOutOfRange)
                Exit Property
            End If
            If m_currentTrace IsNot Nothing Then
                m_currentTrace.PointCapacity = value
            Else
                For Each Trace As XYGraphTrace In m_traces
                    Trace.PointCapacity = value
                Next
            End If
        End Set
    End Property
    ''' <summary>
    ''' The symbol ranges from -15 to 15. Its absolute value picks the point image (0 means none),
    ''' and its sign decides whether DrawTrace joins the points with lines: 0 or above draws lines,
    ''' a negative value draws the images alone. So 3 gives lines with image 3, -3 gives image 3
    ''' alone, and 0 gives plain lines.
    ''' </summary>
    <System.ComponentModel.Category("Data")> _
    Public Property PointSymbol() As Short
        Get
            If m_currentTrace IsNot Nothing Then
                Return m_currentTrace.PointSymbol
            End If
            Return 0
        End Get
        Set(ByVal value As Short)
            If value < -15 Or value > 15 Then
                WidgetControl.WidgetManagement.Report_Error(WidgetControl.Errors.ValueOutOfRange)
                Exit Property
            End If
            If m_currentTrace IsNot Nothing Then
                m_currentTrace.PointSymbol = value
            Else
                For Each Trace As XYGraphTrace In m_traces
                    Trace.PointSymbol = value
                Next
            End If
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Labels set the legend's row count, since CreateRectangles fits up to four labelled traces
    ''' per row, so the layout is rebuilt. An empty label removes the trace from the legend.
    ''' </summary>
    <System.ComponentModel.Category("Data")> _
    Public Property TraceLabel() As String
        Get
            If m_currentTrace IsNot Nothing Then
                Return m_currentTrace.TraceLabel
            End If
            Return String.Empty
        End Get
        Set(ByVal value As String)
            If m_currentTrace IsNot Nothing Then
                m_currentTrace.TraceLabel = value
            Else
                For Each t As XYGraphTrace In m_traces
                    t.TraceLabel = value
                Next
            End If
            CreateRectangles()
        End Set
    End Property

    ''' <summary>
    ''' Setting a trace's color also replaces its pen and brush, which the trace, legend and marker
    ''' drawing all use.
    ''' </summary>
    <System.ComponentModel.Category("Appearance")> _
    Public Property TracePen() As System.Drawing.Color
        Get
            If m_currentTrace IsNot Nothing Then
                Return m_currentTrace.TracePen
            End If
            Return Color.Empty
        End Get
        Set(ByVal value As System.Drawing.Color)
            If m_currentTrace IsNot Nothing Then
                m_currentTrace.TracePen = value
            Else
                For Each t As XYGraphTrace In m_traces
                    t.TracePen = value
                Next
            End If

            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' The getter is False when no trace is selected. DrawGrid skips hidden traces, but they still
    ''' appear in the legend and can still carry markers.
    ''' </summary>
    <System.ComponentModel.Category("Appearance")> _
    Public Property TraceVisible() As Boolean
        Get
            Return m_currentTrace IsNot Nothing AndAlso m_currentTrace.TraceVisible
        End Get
        Set(ByVal value As Boolean)
            If m_currentTrace IsNot Nothing Then
                m_currentTrace.TraceVisible = value
            Else
                For Each t As XYGraphTrace In m_traces
                    t.TraceVisible = value
                Next
            End If
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Truncates the stored points of the current trace, or of every trace when none is selected,
    ''' keeping the first ValidPoints of them; it cannot add points. Besides the PointCapacity check
    ''' here, the trace reports an error if the value exceeds its current point count.
    ''' </summary>
    <System.ComponentModel.Category("Data")> _
    Public Property ValidPoints() As Integer
        Get
            If m_currentTrace IsNot Nothing Then
                Return m_currentTrace.ValidPoints
            End If
            Return 0
        End Get
        Set(ByVal value As Integer)
            If value < 0 Or value > PointCapacity Then
                WidgetControl.WidgetManagement.Report_Error(WidgetControl.Errors.ValueOutOfRange)
                Exit Property
            End If
            If m_currentTrace IsNot Nothing Then
                m_currentTrace.ValidPoints = value
            Else
                For Each Trace As XYGraphTrace In m_traces
                    Trace.ValidPoints = value
                Next
            End If
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' With AutoScale on, XData and YData widen this axis's origin and range to take in new data.
    ''' Turning it on does not rescale data given earlier.
    ''' </summary>
    <System.ComponentModel.Category("Behavior")> _
    Public Property AutoScale() As Boolean
        Get
            Return m_currentAxis.AutoScale
        End Get
        Set(ByVal value As Boolean)
            m_currentAxis.AutoScale = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Turning AutoTick on recomputes the tick spacing from the range and pixel length at once;
    ''' while it stays on, every Range or Size change recomputes it again.
    ''' </summary>
    <System.ComponentModel.Category("Behavior")> _
    Public Property AutoTick() As Boolean
        Get
            Return m_currentAxis.AutoTick
        End Get
        Set(ByVal value As Boolean)
            m_currentAxis.AutoTick = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' A non-empty label reserves a text band beside that axis in CreateRectangles, so the layout
    ''' is rebuilt.
    ''' </summary>
    <System.ComponentModel.Category("Data")> _
    Public Property AxisLabel() As String
        Get
            Return m_currentAxis.AxisLabel
        End Get
        Set(ByVal value As String)
            m_currentAxis.AxisLabel = value
            CreateRectangles()
        End Set
    End Property
    ''' <summary>
    ''' Digits ranges from 1 to 18 and sizes the numbering band as Digits character widths: the
    ''' width on the side axis, and the height for the bottom axis, whose labels run vertically. For
    ''' example, 6 digits at 7 pixels a character give a 42-pixel band.
    ''' </summary>
    <System.ComponentModel.Category("Data")> _
    Public Property Digits() As Integer
        Get
            Return m_currentAxis.Digits
        End Get
        Set(ByVal value As Integer)
            If value < 1 Or value > 18 Then
                WidgetControl.WidgetManagement.Report_Error(WidgetControl.Errors.ValueOutOfRange)
                Exit Property
            End If
            m_currentAxis.Digits = value
            CreateRectangles()
        End Set
    End Property

    ''' <summary>
    ''' LogTicks ranges from 1 to 5 and selects the multiplier sets that UpdateTicks repeats in each
    ''' decade of a logarithmic axis; a linear axis does not use it.
    ''' </summary>
    <System.ComponentModel.Category("Behavior")> _
    Public Property LogTicks() As Short
        Get
            Return m_currentAxis.LogTicks
        End Get
        Set(ByVal value As Short)
            If value < 1 Or value > 5 Then
                WidgetControl.WidgetManagement.Report_Error(WidgetControl.Errors.ValueOutOfRange)
                Exit Property
            End If
            m_currentAxis.LogTicks = value
            Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Inside XYGraphAxis, turning the axis logarithmic forces its origin positive and its tick
    ''' spacing to 1. Here the marker coordinates on that axis are also raised to 1 if not positive,
    ''' since GraphPointToScreenPoint takes their Log10.
    ''' </summary>
    <System.ComponentModel.Category("Behavior")> _
    Public Property Logarithmic() As Boolean
        Get
            Return m_currentAxis.Logarithmic
        End Get
        Set(ByVal value As Boolean)
            m_currentAxis.Logarithmic = value
            If m_currentAxis Is m_XAxis Then
                If m_Marker1X <= 0 Then
                    m_Marker1X = 1
                End If
                If m_Marker2X <= 0 Then
                    m_Marker2X = 1
                End If
            ElseIf m_currentAxis Is m_YAxis Then
                If m_Marker1Y <= 0 Then
                    m_Marker1Y = 1
                End If
                If m_Marker2Y <= 0 Then
                    m_Marker2Y = 1
                End If
            End If

            Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' MinorTicks is the number of minor ticks inside each major interval, from 0 to 100; for
    ''' example, spacing 1 with 4 minor ticks puts them 0.2 apart.
    ''' </summary>
    <System.ComponentModel.Category("Data")> _
    Public Property MinorTicks() As Short
        Get
            Return m_currentAxis.MinorTicks
        End Get
        Set(ByVal value As Short)
            If value < 0 Or value > 100 Then
                WidgetControl.WidgetManagement.Report_Error(WidgetControl.Errors.ValueOutOfRange)
                Exit Property
            End If
            m_currentAxis.MinorTicks = value
            Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Auto leaves the choice to chosenFormat, which GetTickLabel uses for any axis set to Auto.
    ''' </summary>
    <System.ComponentModel.Category("Appearance")> _
    Public Property NumberFormat() As XYGraphNumberFormat
        Get
            Return m_currentAxis.NumberFormat
        End Get
        Set(ByVal value As XYGraphNumberFormat)
            m_currentAxis.NumberFormat = value
            If (m_currentAxis.NumberFormat = XYGraphNumberFormat.Auto) Then
                ' The best fit is judged on a sample value of 100, with as many decimal places as
                ' the tick spacing has. With spacing 1 that gives Fixed "100", Engineering "100"
                ' and Scientific "1E+002", so Fixed, the first of the shortest, wins. chosenFormat
                ' is one field for both axes, so the latest choice from either axis serves both.
                chosenFormat = FindBestFitFormat(100, _
              m_currentAxis.Logarithmic, DecimalPoints(m_currentAxis.TickSpacing))
            End If
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Origin is the axis value at the grid's starting edge. On a logarithmic axis it must be
    ''' positive, since the mapping takes its Log10. Only the data area needs repainting.
    ''' </summary>
    <System.ComponentModel.Category("Data")> _
    Public Property Origin() As Double
        Get
            Return m_currentAxis.Origin
        End Get
        Set(ByVal value As Double)
            If Logarithmic AndAlso value <= 0 Then
                WidgetControl.WidgetManagement.Report_Error(WidgetControl.Errors.InvalidValue)
                Exit Property
            End If
            m_currentAxis.Origin = value
            Invalidate(m_dataRect)
        End Set
    End Property

    ''' <summary>
    ''' Pen is the color of the numbering, axis labels, tick lines and marker readouts. The pen and
    ''' brush made from it are disposed and recreated here, so drawing code reads m_truePen and
    ''' m_trueBrush afresh each time rather than holding them.
    ''' </summary>
    <System.ComponentModel.Category("Appearance")> _
    Public Property Pen() As System.Drawing.Color
        Get
            Return m_Pen
        End Get
        Set(ByVal value As System.Drawing.Color)
            If m_truePen IsNot Nothing Then
                m_truePen.Dispose()
            End If
            If m_trueBrush IsNot Nothing Then
                m_trueBrush.Dispose()
            End If
            m_Pen = value
            m_truePen = New Pen(m_Pen)
            m_trueBrush = New SolidBrush(m_Pen)

            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Range is the axis length in axis units, or in decades on a logarithmic axis. Zero is refused
    ''' because UpdateRatio divides by its absolute value; a negative range is accepted.
    ''' </summary>
    <System.ComponentModel.Category("Data")> _
    Public Property Range() As Double
        Get
            Return m_currentAxis.Range
        End Get
        Set(ByVal value As Double)
            If value = 0 Then
                WidgetControl.WidgetManagement.Report_Error(WidgetControl.Errors.ValueOutOfRange)
                Exit Property
            End If
            m_currentAxis.Range = value
            Invalidate(m_dataRect)
        End Set
    End Property
    ''' <summary>
    ''' Numbering sets the numbering band's size and keeps the grid half a label height clear of the
    ''' ends, so the layout is rebuilt.
    ''' </summary>
    <System.ComponentModel.Category("Appearance")> _
    Public Property ShowNumbering() As Boolean
        Get
            Return m_currentAxis.ShowNumbering
        End Get
        Set(ByVal value As Boolean)
            m_currentAxis.ShowNumbering = value
            CreateRectangles()
        End Set
    End Property
    ''' <summary>
    ''' Each axis's TickHeight follows the other axis's ShowTicks. UpdatePerpAxisTickHeight must
    ''' therefore run before CreateRectangles, which uses TickHeight to turn the grid size into each
    ''' axis's pixel length.
    ''' </summary>
    <System.ComponentModel.Category("Appearance")> _
    Public Property ShowTicks() As Boolean
        Get
            Return m_currentAxis.ShowTicks
        End Get
        Set(ByVal value As Boolean)
            m_currentAxis.ShowTicks = value
            UpdatePerpAxisTickHeight()
            CreateRectangles()
        End Set
    End Property
    ''' <summary>
    ''' TickOrigin shifts where majors fall, so that a major lands on TickOrigin plus any whole
    ''' number of spacings; for example, origin 0, spacing 2 and TickOrigin 1 give majors at 1, 3
    ''' and 5. A logarithmic axis ignores it.
    ''' </summary>
    <System.ComponentModel.Category("Data")> _
    Public Property TickOrigin() As Double
        Get
            Return m_currentAxis.TickOrigin
        End Get
        Set(ByVal value As Double)
            m_currentAxis.TickOrigin = value
            Invalidate(m_dataRect)
        End Set
    End Property
    ''' <summary>
    ''' The major tick interval; a logarithmic axis keeps it at 1. While AutoTick is on, which is
    ''' the default, a later Range or Size change replaces it.
    ''' </summary>
    <System.ComponentModel.Category("Data")> _
    Public Property TickSpacing() As Double
        Get
            Return m_currentAxis.TickSpacing
        End Get
        Set(ByVal value As Double)
            m_currentAxis.TickSpacing = value
            Invalidate(m_dataRect)
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property BigNumbering() As Boolean
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    <System.ComponentModel.Category("Behavior")> _
    Public Property MinimumScroll() As Integer
        Get
            Return m_minimumScroll
        End Get
        Set(ByVal value As Integer)
            If value < 0 Or value > 10000 Then
                WidgetControl.WidgetManagement.Report_Error(WidgetControl.Errors.ValueOutOfRange)
                Exit Property
            End If
            m_minimumScroll = value
        End Set
    End Property

    ''' <summary>
    ''' XData and YData feed the traces' point lists. The target is trace 1 when SharedX is set,
    ''' otherwise the current trace, or every trace when none is selected. With AutoScale on for the
    ''' X axis, the values then widen that axis.
    ''' </summary>
    Public Property XData() As Single()
        Get
            If m_currentTrace IsNot Nothing Then
                Return m_currentTrace.XData
            End If
            Return Nothing
        End Get
        Set(ByVal value As Single())
            If m_SharedX Then
                m_traces(0).XData = value
            ElseIf m_currentTrace IsNot Nothing Then
                m_currentTrace.XData = value
            Else
                For Each t As XYGraphTrace In m_traces
                    t.XData = value
                Next
            End If

            ' On the first data, origin is set to the first value and range to one tick spacing.
            ' Each later value above the top grows the range to reach it, and each value below the
            ' origin lowers the origin and grows the range by the same amount. For example,
            ' spacing 1 and values 5, 8, 3 give origin 5 and range 1, then range 3, then origin 3
            ' and range 5, covering 3 to 8.
            If m_XAxis.AutoScale AndAlso value.Length > 0 Then
                ' AutoScaleInitialized is set once per axis, so later arrays only widen the range
                ' and never shrink it.
                If Not m_XAxis.AutoScaleInitialized Then
                    m_XAxis.AutoScaleInitialized = True
                    m_XAxis.Origin = value(0)
                    m_XAxis.Range = m_XAxis.TickSpacing
                End If
                For Each dataValue As Double In value
                    If dataValue > m_XAxis.Origin + m_XAxis.Range Then
                        m_XAxis.SetRange(dataValue - (m_XAxis.Origin + m_XAxis.Range))
                    ElseIf dataValue < m_XAxis.Origin Then
                        m_XAxis.SetRange(m_XAxis.Origin - dataValue)
                        m_XAxis.Origin = dataValue
                    End If
                Next
                If m_XAxis.NumberFormat = XYGraphNumberFormat.Auto Then
                    ' The Auto format is chosen again from the axis's new top value, origin plus
                    ' range.
                    chosenFormat = FindBestFitFormat(m_XAxis.Origin + m_XAxis.Range, m_XAxis.Logarithmic, DecimalPoints(m_XAxis.TickSpacing))
                End If
            End If
        End Set
    End Property

    Public Property RXDATA() As Single()
        Get
            Return XData
        End Get
        Set(ByVal value As Single())
            XData = value
        End Set
    End Property

    ''' <summary>
    ''' Integer view of XData. Reading rounds each Single with CInt (half to even). Writing widens
    ''' each Integer to Single and goes through XData, so SharedX, the trace target and auto-scaling
    ''' apply as usual. Integers larger than 16,777,216 may not be held exactly as Single.
    ''' </summary>
    Public Property IXDATA() As Integer()
        Get
            Dim values As New List(Of Integer)
            Dim data As Single() = XData
            If data Is Nothing Then
                Return Nothing
            End If
            For Each dataValue As Single In data
                values.Add(CInt(dataValue))
            Next
            Return values.ToArray
        End Get
        Set(ByVal value As Integer())
            ' VB declares an array by its upper bound, so this gives value.Length items; an empty
            ' input gives data(-1), an empty array.
            Dim data(value.Length - 1) As Single
            For i As Integer = 0 To value.Length - 1
                data(i) = value(i)
            Next
            XData = data
        End Set
    End Property

    ''' <summary>
    ''' Goes to the current trace or to every trace. Unlike XData it ignores SharedX, since each
    ''' trace keeps its own Y values.
    ''' </summary>
    Public Property YData() As Single()
        Get
            If m_currentTrace IsNot Nothing Then
                Return m_currentTrace.YData
            End If
            Return Nothing
        End Get
        Set(ByVal value As Single())
            If m_currentTrace IsNot Nothing Then
                m_currentTrace.YData = value
            Else
                For Each t As XYGraphTrace In m_traces
                    t.YData = value
                Next
            End If

            ' Uses the same auto-scaling as XData, applied to the Y axis.
            If m_YAxis.AutoScale AndAlso value.Length > 0 Then
                If Not m_YAxis.AutoScaleInitialized Then
                    m_YAxis.AutoScaleInitialized = True
                    m_YAxis.Origin = value(0)
                    m_YAxis.Range = m_YAxis.TickSpacing
                End If
                For Each dataValue As Double In value
                    If dataValue > m_YAxis.Origin + m_YAxis.Range Then
                        m_YAxis.SetRange(dataValue - (m_YAxis.Origin + m_YAxis.Range))
                    ElseIf dataValue < m_YAxis.Origin Then
                        m_YAxis.SetRange(m_YAxis.Origin - dataValue)
                        m_YAxis.Origin = dataValue
                    End If
                Next
                If m_YAxis.NumberFormat = XYGraphNumberFormat.Auto Then
                    chosenFormat = FindBestFitFormat(m_YAxis.Origin + m_YAxis.Range, m_YAxis.Logarithmic, DecimalPoints(m_YAxis.TickSpacing))
                End If
            End If
        End Set
    End Property

    Public Property RYDATA() As Single()
        Get
            Return YData
        End Get
        Set(ByVal value As Single())
            YData = value
        End Set
    End Property

    ''' <summary>
    ''' Uses the same conversions as IXDATA, applied to YData.
    ''' </summary>
    Public Property IYDATA() As Integer()
        Get
            Dim values As New List(Of Integer)
            If YData Is Nothing Then
                Return Nothing
            End If
            For Each dataValue As Single In YData
                values.Add(CInt(dataValue))
            Next
            Return values.ToArray
        End Get
        Set(ByVal value As Integer())
            Dim data(value.Length - 1) As Single
            For i As Integer = 0 To value.Length - 1
                data(i) = value(i)
            Next
            YData = data
        End Set
    End Property

#End Region

#Region "Axis classes"
    ''' <summary>
    ''' Holds one axis's scale: origin, range, spacing and pixel length. Every setter that changes
    ''' these recomputes the pixels-per-unit ratio and the major and minor tick arrays at once, so
    ''' painting can read Ratio, GetMajorTicks and GetMinorTicks without further work.
    ''' </summary>
    Friend Class XYGraphAxis

#Region "Fields"
        ''' <summary>
        ''' Target distance in pixels between major ticks when AutoTick picks the spacing.
        ''' </summary>
        Private Const MAJOR_TICK_PIXEL_SPACING As Integer = 40

        Private m_AutoScale As Boolean

        ''' <summary>
        ''' False until the first auto-scaled data arrives. XData and YData then set origin and
        ''' range once, and from then on only widen them.
        ''' </summary>
        Public AutoScaleInitialized As Boolean

        Private m_autoTick As Boolean = True
        Public AxisLabel As String = String.Empty
        ''' <summary>
        ''' Size of the numbering band in characters, used by CreateRectangles.
        ''' </summary>
        Public Digits As Integer = 6

        ''' <summary>
        ''' Selects the log multiplier sets in GetMajorLogTicks and GetMinorLogTicks; the default 4
        ''' gives majors at 3 and 10 in each decade.
        ''' </summary>
        Public LogTicks As Short = 4

        Private m_logarithmic As Boolean
        Private m_minorTickCount As Short = 1
        Private m_numberFormat As XYGraphNumberFormat = XYGraphNumberFormat.Auto
        Private m_origin As Double
        ''' <summary>
        ''' Axis length in units. On a logarithmic axis it counts decades, so GetRange returns 10 to
        ''' this power.
        ''' </summary>
        Private m_range As Double = 1
        Public ShowNumbering As Boolean = True
        Public ShowTicks As Boolean = True
        Private m_tickOrigin As Double
        Private m_tickSpacing As Double = 1
        ''' <summary>
        ''' Only Y is used, as the axis length in pixels including a tick height at each end;
        ''' CreateRectangles sets it from the grid size.
        ''' </summary>
        Private m_Size As System.Drawing.Point
        ''' <summary>
        ''' CreateRectangles adds two of these to the grid extent and UpdateRatio takes them off
        ''' again, so the ratio spans the grid exactly.
        ''' </summary>
        Private m_tickHeight As Integer
        ''' <summary>
        ''' Pixels per axis unit, or per decade on a logarithmic axis; the coordinate mapping reads
        ''' it through Ratio.
        ''' </summary>
        Private m_ratio As Double
        Private m_majorTicks() As Double
        Private m_minorTicks() As Double
#End Region

#Region "Properties"
        Public Property AutoScale() As Boolean
            Get
                Return m_AutoScale
            End Get
            Set(ByVal value As Boolean)
                m_AutoScale = value
            End Set
        End Property

        ''' <summary>
        ''' Turning AutoTick off keeps the current spacing; either way the ticks are rebuilt.
        ''' </summary>
        Public Property AutoTick() As Boolean
            Get
                Return m_autoTick
            End Get
            Set(ByVal value As Boolean)
                m_autoTick = value
                If value Then
                    CalculateAutoTick()
                End If
                UpdateTicks()
            End Set
        End Property
        Public Property Logarithmic() As Boolean
            Get
                Return m_logarithmic
            End Get
            Set(ByVal value As Boolean)
                m_logarithmic = value

                'Change the original tick spacing to 1 if logarithmic
                If value Then
                    ' A log axis always ticks by decade, and a non-positive origin is raised to 1
                    ' because UpdateTicks and the coordinate mapping take its Log10.
                    m_tickSpacing = 1
                    If m_origin <= 0 Then
                        m_origin = 1
                    End If
                End If
                ' The tick origin is reset on every change, in either direction, since logarithmic
                ' ticks fall on decades and TickOrigin is ignored there.
                m_tickOrigin = 0

                UpdateRatio()
                UpdateTicks()
            End Set
        End Property
        Public Property MinorTicks() As Short
            Get
                Return m_minorTickCount
            End Get
            Set(ByVal value As Short)
                m_minorTickCount = value
                UpdateTicks()
            End Set
        End Property
        Public Property NumberFormat() As XYGraphNumberFormat
            Get
                Return m_numberFormat
            End Get
            Set(ByVal value As XYGraphNumberFormat)
                m_numberFormat = value
                UpdateTicks()
            End Set
        End Property
        ''' <summary>
        ''' Changing the origin moves the ticks but not the ratio, which depends only on range and
        ''' pixel length.
        ''' </summary>
        Public Property Origin() As Double
            Get
                Return m_origin
            End Get
            Set(ByVal value As Double)
                m_origin = value

                UpdateTicks()
            End Set
        End Property
        ''' <summary>
        ''' CalculateAutoTick runs before UpdateTicks because the ticks are laid out with the
        ''' spacing it picks.
        ''' </summary>
        Public Property Range() As Double
            Get
                Return m_range
            End Get
            Set(ByVal value As Double)
                m_range = value
                UpdateRatio()
                If AutoTick Then
                    CalculateAutoTick()
                End If
                UpdateTicks()
            End Set
        End Property

        'Used for auto-scale to set Range without modifying it to allow for logarithmic axis.
        Public Function SetRange(ByVal value As Double) As Double
            ' On a log axis the value is a linear span, compared as its Log10 against the decades
            ' in Range, and the range only grows: range 2 with value 1000 becomes 3. On a linear
            ' axis the value is added, so range 3 with value 2 becomes 5. Either way the Range
            ' setter recomputes the ratio and ticks.
            If Logarithmic Then
                If Math.Log10(value) > Range Then
                    Range = Math.Log10(value)
                End If
            Else
                Range += value
            End If
        End Function

        ''' <summary>
        ''' The axis span in linear units: the range itself on a linear axis, or 10 to the range on
        ''' a logarithmic one, so range 2 gives 100. DrawTrace and the marker searches use it, with
        ''' Origin, as the X window.
        ''' </summary>
        Public Function GetRange() As Double
            If Logarithmic Then
                Return 10.0 ^ m_range
            Else
                Return m_range
            End If
        End Function

        ''' <summary>
        ''' Ignored on a logarithmic axis, which keeps the value at 0.
        ''' </summary>
        Public Property TickOrigin() As Double
            Get
                Return m_tickOrigin
            End Get
            Set(ByVal value As Double)
                If Not Logarithmic Then
                    m_tickOrigin = value
                    UpdateTicks()
                End If

            End Set
        End Property
        ''' <summary>
        ''' A logarithmic axis keeps a spacing of one decade whatever value is asked for.
        ''' </summary>
        Public Property TickSpacing() As Double
            Get
                Return m_tickSpacing
            End Get
            Set(ByVal value As Double)
                If m_logarithmic = False Then
                    m_tickSpacing = value
                Else
                    m_tickSpacing = 1
                End If

                UpdateTicks()
            End Set
        End Property
        ''' <summary>
        ''' A new pixel length changes the ratio and, with AutoTick on, the spacing, and then the
        ''' ticks are rebuilt.
        ''' </summary>
        Public Property Size() As System.Drawing.Point
            Get
                Return m_Size
            End Get
            Set(ByVal value As System.Drawing.Point)
                m_Size = value
                UpdateRatio()

                If AutoTick Then
                    CalculateAutoTick()
                End If

                UpdateTicks()
            End Set
        End Property
        ''' <summary>
        ''' Set by UpdatePerpAxisTickHeight in the control. It changes the ratio but not the ticks,
        ''' which are in axis units.
        ''' </summary>
        Public Property TickHeight() As Integer
            Get
                Return m_tickHeight
            End Get
            Set(ByVal value As Integer)
                m_tickHeight = value
                UpdateRatio()
            End Set
        End Property

        ''' <summary>
        ''' Rebuilds m_majorTicks and m_minorTicks in axis units. The painting code maps them to
        ''' pixels, and the clip regions set while painting hide any that fall outside their bands.
        ''' </summary>
        Private Sub UpdateTicks()
            Try
                'If logarithmic then calculate the ticks a different way.
                If Logarithmic Then
                    'Find the number of decades
                    Dim decade As Double
                    ' Ticks are generated from the decade below the one holding the origin up to
                    ' the decade holding origin + GetRange(), so they fall on whole decades.
                    ' Multiplier 10 at decade d lands on 10^(d+1). For example, origin 1, a range
                    ' of 2 decades and LogTicks 4 give decades -1 to 2 and majors 0.3, 1, 3, 10,
                    ' 30, 100, 300 and 1000.
                    decade = Math.Floor(Math.Log10(m_origin)) - 1
                    ' upperLimit is the decade exponent of the axis end, origin plus GetRange.
                    Dim upperLimit As Double
                    upperLimit = Math.Log10(m_origin + GetRange())

                    'Create major tick marks.
                    Dim majorTicks As New List(Of Double)
                    Dim minorTickValues As New List(Of Double)
                    ' An origin of 0 gives Log10 = negative infinity, which skips the loop and
                    ' leaves no log ticks. This is why the Logarithmic setters force the origin to
                    ' be positive. A range past about 308 decades (a linear range kept when the
                    ' axis turns logarithmic) makes upperLimit infinite, which no count reaches.
                    While decade <= upperLimit AndAlso Not Double.IsNegativeInfinity(decade) AndAlso Not Double.IsInfinity(upperLimit)
                        ' Each pass adds every multiplier times this decade's power of ten, then
                        ' moves to the next decade.
                        Dim base As Double = 10 ^ decade
                        For Each mult As Double In GetMajorLogTicks(LogTicks)
                            majorTicks.Add(mult * base)
                        Next
                        For Each mult As Double In GetMinorLogTicks(LogTicks)
                            minorTickValues.Add(mult * base)
                        Next
                        decade += 1
                    End While

                    'Set major and minor ticks.
                    m_majorTicks = majorTicks.ToArray
                    If m_minorTickCount <> 0 Then
                        m_minorTicks = minorTickValues.ToArray
                    End If

                    ' This Return, inside the Try, skips the linear branch below.
                    Return
                End If

                'Create major ticks
                Dim majorTickList As New List(Of Double)(CInt(Math.Abs(m_range / m_tickSpacing)) + 1)
                ' Both lists are sized from the expected major count, range over spacing plus one.
                ' A zero spacing makes that count overflow CInt, and the Catch then keeps the
                ' previous tick arrays.
                Dim minorTickList As New List(Of Double)(majorTickList.Capacity * m_minorTickCount)
                ' Minor ticks split each major interval into MinorTicks + 1 equal parts.
                Dim minorSpacing As Double = m_tickSpacing / (m_minorTickCount + 1)

                ' For a positive origin, the first major is the origin rounded down to a multiple
                ' of the spacing, then moved by TickOrigin mod spacing, so majors line up with
                ' TickOrigin. For example, origin 3, spacing 2, TickOrigin 0 and range 6 give i
                ' from -1 in steps of 2, so majors fall at 2, 4, 6 and 8.
                For i As Double = 0 - m_origin Mod m_tickSpacing + m_tickOrigin Mod m_tickSpacing To m_range Step m_tickSpacing
                    Dim n As Double = i + m_origin
                    majorTickList.Add(n)
                    ' Minors are placed below each major, so with MinorTicks 1 and the majors
                    ' above they fall at 1, 3, 5 and 7.
                    For j As Integer = 1 To m_minorTickCount
                        minorTickList.Add(n - j * minorSpacing)
                    Next
                Next

                m_majorTicks = majorTickList.ToArray
                m_minorTicks = minorTickList.ToArray
            Catch ex As Exception
                ' Expected exception from large loops.
            End Try
        End Sub

        ''' <summary>
        ''' Picks the major spacing so that majors come about every MAJOR_TICK_PIXEL_SPACING pixels
        ''' along the axis.
        ''' </summary>
        Private Sub CalculateAutoTick()
            If Logarithmic Then
                m_tickSpacing = 1
            ElseIf m_Size.Y <> 0 Then
                ' An axis with no pixel length yet keeps its spacing until the Size setter runs.
                ' This aims for one major tick per MAJOR_TICK_PIXEL_SPACING pixels and then snaps
                ' to a 1-2-5 step. For example, range 7 over 400 pixels gives 0.7, then
                ' optimalTickMultiplier 7 with fraction 0.1, which snaps to a spacing of 0.5.
                Dim TickSpacing As Double = m_range / (m_Size.Y / MAJOR_TICK_PIXEL_SPACING)
                ' This is a power of ten taken from the digit count of the rounded spacing. For
                ' example, 250 gives "250", then 100, then optimalTickMultiplier 2.5, which snaps
                ' to 2 for a spacing of 200.
                Dim powerOfTen As Double = 10 ^ (CInt(TickSpacing).ToString().Length - 1)
                ' The spacing is split here into a multiplier and a power of ten. A zero range
                ' gives multiplier 0, which lands in the lowest band below and yields a spacing of
                ' 0.1.
                Dim optimalTickMultiplier As Double = TickSpacing / powerOfTen
                Dim fraction As Double = 1

                ' Spacings below 1 are scaled up into the 1 to 10 band, and fraction records the
                ' scale so it can be undone in the final product. A zero range never scales up.
                While optimalTickMultiplier < 1 AndAlso Not Double.IsNegativeInfinity(optimalTickMultiplier) AndAlso optimalTickMultiplier <> 0
                    optimalTickMultiplier *= 10
                    fraction /= 10
                End While
                While optimalTickMultiplier > 10 AndAlso Not Double.IsPositiveInfinity(optimalTickMultiplier)
                    optimalTickMultiplier /= 10
                    optimalTickMultiplier *= 10
                End While

                If (optimalTickMultiplier < 0.5) Then
                    optimalTickMultiplier = 0.1
                ElseIf (optimalTickMultiplier > 0.5 AndAlso optimalTickMultiplier < 1.5) Then
                    optimalTickMultiplier = 1
                ElseIf (optimalTickMultiplier >= 1.5 AndAlso optimalTickMultiplier < 3.5) Then
                    optimalTickMultiplier = 2
                ElseIf (optimalTickMultiplier >= 3.5 AndAlso optimalTickMultiplier < 7.5) Then
                    optimalTickMultiplier = 5
                Else
                    optimalTickMultiplier = 10
                End If
                ' The snapped step is scaled back by the power of ten and by the fraction from the
                ' loop above.
                m_tickSpacing = optimalTickMultiplier * powerOfTen * fraction
            End If
        End Sub
        ''' <summary>
        ''' Gives pixels per unit over the usable length, Size.Y less a tick height at each end. For
        ''' example, Size.Y 412 and TickHeight 6 leave 400 pixels. A linear range of 8 then gives 50
        ''' pixels per unit, and a logarithmic range of 2 gives 200 pixels per decade, since Log10
        ''' of GetRange returns the decade count.
        ''' </summary>
        Private Sub UpdateRatio()
            If Logarithmic Then
                m_ratio = (m_Size.Y - (m_tickHeight * 2)) / Math.Log10(Math.Abs(GetRange()))
            Else
                m_ratio = (m_Size.Y - (m_tickHeight * 2)) / Math.Abs(m_range)
            End If
        End Sub
#End Region

#Region "Methods"
        Public Function Ratio() As Double
            Return m_ratio
        End Function
        ''' <summary>
        ''' GetMajorTicks and GetMinorTicks return the arrays themselves, which stay Nothing until
        ''' UpdateTicks first fills them.
        ''' </summary>
        Public Function GetMajorTicks() As Double()
            Return m_majorTicks
        End Function
        Public Function GetMinorTicks() As Double()
            Return m_minorTicks
        End Function

        ''' <summary>
        ''' Gives the multipliers for major ticks in each decade, where 10 marks the start of the
        ''' next decade. Styles 1 to 3 put majors at decades only, 4 adds 3, and any other style
        ''' gives 2, 5 and 10.
        ''' </summary>
        Private Shared Function GetMajorLogTicks(ByVal style As Short) As Double()
            Select Case style
                Case 1
                    Return New Double() {10.0}
                Case 2
                    Return New Double() {10.0}
                Case 3
                    Return New Double() {10.0}
                Case 4
                    Return New Double() {3.0, 10.0}
                Case Else
                    Return New Double() {2.0, 5.0, 10.0}
            End Select
        End Function

        ''' <summary>
        ''' Gives the multipliers for minor ticks in each decade, ranging from the single 3 of style
        ''' 1 to every whole step from 2 to 9 in style 3.
        ''' </summary>
        Private Shared Function GetMinorLogTicks(ByVal style As Short) As Double()
            Select Case style
                Case 1
                    Return New Double() {3.0}
                Case 2
                    Return New Double() {2.0, 5.0}
                Case 3
                    Return New Double() {2.0, 3.0, 4.0, 5.0, 6.0, 7.0, 8.0, 9.0}
                Case 4
                    Return New Double() {1.5, 2.0, 2.5, 4.0, 5.0, 6.0, 7.0, 8.0, 9.0}
                Case Else
                    Return New Double() {1.5, 3.0, 4.0, 6.0, 7.0, 8.0, 9.0}
            End Select
        End Function
#End Region

    End Class
#End Region

#Region "Trace Class"
    ''' <summary>
    ''' Holds one trace's data and style. XData and YData are kept as given and paired into m_value
    ''' whenever both have the same length. Drawing, the markers and the legend read that point list
    ''' and the pen and brush made from TracePen.
    ''' </summary>
    Friend Class XYGraphTrace

#Region "Fields"
        ''' <summary>
        ''' Serves as the bound for the control's ValidPoints check and as the capacity
        ''' GetVisiblePoints preallocates; UpdatePoints pairs every given value whatever this is.
        ''' </summary>
        Public PointCapacity As Long = 100

        ''' <summary>
        ''' The owning graph, read for SharedX and for trace 1's X data, and told to repaint its
        ''' data area when the points change.
        ''' </summary>
        Private m_graph As WXYGraph = Nothing
        Private m_pointSymbol As Short
        Private m_pointImage As Bitmap
        Public TraceLabel As String = String.Empty
        Private m_TracePen As System.Drawing.Color = Drawing.Color.Black

        ''' <summary>
        ''' These are made from TracePen and replaced along with it; DrawTrace, the legend and the
        ''' marker pointers draw with these objects.
        ''' </summary>
        Public TrueTracePen As New System.Drawing.Pen(Drawing.Color.Black)
        Public TrueTraceBrush As System.Drawing.Brush = New SolidBrush(Drawing.Color.Black)
        Public TraceVisible As Boolean = True

        ''' <summary>
        ''' Both arrays start empty, so an untouched trace has equal lengths and pairs to no points.
        ''' </summary>
        Private m_xdata() As Single = {}
        Private m_yData() As Single = {}

        ''' <summary>
        ''' Holds the paired points; ValidPoints is its count.
        ''' </summary>
        Private m_value As New List(Of System.Drawing.PointF)
#End Region

#Region "Constructors"
        Friend Sub New(ByVal graph As WXYGraph)
            m_graph = graph
        End Sub
#End Region

#Region "Properties"
        Public Property PointSymbol() As Short
            Get
                Return m_pointSymbol
            End Get
            Set(ByVal value As Short)
                ' Uses the same -15 to 15 range as the control's PointSymbol, but reports an
                ' out-of-range value as InvalidValue.
                If value > -16 AndAlso value < 16 Then
                    m_pointSymbol = value
                    SetPointImage()
                Else
                    WidgetControl.WidgetManagement.Report_Error(WidgetControl.Errors.InvalidValue)
                End If
            End Set
        End Property
        Public ReadOnly Property PointImage() As System.Drawing.Image
            Get
                Return m_pointImage
            End Get
        End Property
        Private Sub SetPointImage()
            ' The absolute value picks the image, so 7 and -7 share an image and 0 clears it. The
            ' sign matters only to DrawTrace and the legend, which draw lines only for symbols of
            ' 0 or more.
            Select Case Math.Abs(m_pointSymbol)
                Case 1
                    m_pointImage = My.Resources.PointSymbol1
                Case 2
                    m_pointImage = My.Resources.PointSymbol2
                Case 3
                    m_pointImage = My.Resources.PointSymbol3
                Case 4
                    m_pointImage = My.Resources.PointSymbol4
                Case 5
                    m_pointImage = My.Resources.PointSymbol5
                Case 6
                    m_pointImage = My.Resources.PointSymbol6
                Case 7
                    m_pointImage = My.Resources.PointSymbol7
                Case 8
                    m_pointImage = My.Resources.PointSymbol8
                Case 9
                    m_pointImage = My.Resources.PointSymbol9
                Case 10
                    m_pointImage = My.Resources.PointSymbol10
                Case 11
                    m_pointImage = My.Resources.PointSymbol11
                Case 12
                    m_pointImage = My.Resources.PointSymbol12
                Case 13
                    m_pointImage = My.Resources.PointSymbol13
                Case 14
                    m_pointImage = My.Resources.PointSymbol14
                Case 15
                    m_pointImage = My.Resources.PointSymbol15
                Case Else
                    m_pointImage = Nothing
            End Select
            ' DrawTrace and the legend map black in this image to the trace color, so black parts
            ' of the image take the trace color when drawn.
            If m_pointImage IsNot Nothing Then
                m_pointImage.MakeTransparent()
            End If
        End Sub
#End Region

#Region "Dispose"
        ''' <summary>
        ''' Releases the trace's pen and brush. The control calls this for traces dropped by
        ''' TraceCount and for every trace when it is disposed itself.
        ''' </summary>
        Public Sub Dispose()
            TrueTracePen.Dispose()
            TrueTraceBrush.Dispose()
        End Sub
#End Region

#Region "Properties"
        ''' <summary>
        ''' The old pen and brush are disposed before new ones are made from the color, so no caller
        ''' should keep TrueTracePen or TrueTraceBrush across a color change.
        ''' </summary>
        Public Property TracePen() As System.Drawing.Color
            Get
                Return m_TracePen
            End Get
            Set(ByVal value As System.Drawing.Color)
                m_TracePen = value
                If TrueTracePen IsNot Nothing Then
                    TrueTracePen.Dispose()
                End If
                If TrueTraceBrush IsNot Nothing Then
                    TrueTraceBrush.Dispose()
                End If
                TrueTraceBrush = New SolidBrush(m_TracePen)
                TrueTracePen = New Pen(m_TracePen)
            End Set
        End Property
        Public Property ValidPoints() As Integer
            Get
                Return m_value.Count
            End Get
            Set(ByVal value As Integer)
                ' Only shrinking is allowed: a count above the stored points is reported and
                ' ignored. For example, with 10 points, a value of 4 keeps points 0 to 3.
                If value > m_value.Count Then
                    WidgetControl.WidgetManagement.Report_Error(WidgetControl.Errors.ValueOutOfRange)
                    Exit Property
                End If

                Dim newList As New List(Of PointF)

                ' The kept points are copied into a new list, so a list taken from Values before
                ' this call no longer belongs to the trace.
                newList.AddRange(m_value.GetRange(0, value))
                m_value = newList

            End Set
        End Property

        Public Property XData() As Single()
            Get
                Return m_xdata
            End Get
            Set(ByVal value As Single())
                ' Setting either array rebuilds the points only when the lengths then match. For
                ' example, 5 points stay 5 after a 10-item XData and become 10 only once a 10-item
                ' YData is also set.
                m_xdata = value
                UpdatePoints()
            End Set
        End Property
        Public Property YData() As Single()
            Get
                Return m_yData
            End Get
            Set(ByVal value As Single())
                m_yData = value
                UpdatePoints()
            End Set
        End Property

#End Region

#Region "Methods - Update Points"
        ''' <summary>
        ''' Rebuilds m_value from the two arrays when their lengths agree and asks the graph to
        ''' repaint its data area; on a mismatch the old points are kept.
        ''' </summary>
        Private Sub UpdatePoints()
            'If SharedX use first traces XData for all values.
            If m_graph.SharedX Then
                ' In SharedX mode the X values come from trace 1, paired index by index with this
                ' trace's Y values. Changing trace 1's XData rebuilds only trace 1; the other
                ' traces pick up the new X values when their own YData is next set.
                If m_graph.m_traces(0).m_xdata.Length = m_yData.Length Then
                    m_value.Clear()
                    For k As Integer = 0 To m_yData.Length - 1
                        m_value.Add(New System.Drawing.PointF(m_graph.m_traces(0).m_xdata(k), m_yData(k)))
                    Next
                    If m_graph IsNot Nothing Then
                        m_graph.InvalidateGrid()
                    End If
                End If
            Else
                If m_xdata.Length = m_yData.Length Then
                    m_value.Clear()
                    For k As Integer = 0 To m_xdata.Length - 1
                        m_value.Add(New System.Drawing.PointF(m_xdata(k), m_yData(k)))
                    Next
                    If m_graph IsNot Nothing Then
                        m_graph.InvalidateGrid()
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns the live list itself; callers index it with numbers from GetVisiblePoints and
        ''' GetStartEndPoint.
        ''' </summary>
        Friend ReadOnly Property Values() As List(Of PointF)
            Get
                Return m_value
            End Get
        End Property

        ''' <summary>
        ''' Returns the indexes of points whose X lies strictly between origin and origin + range,
        ''' so points exactly on either edge are left out. The marker searches choose only from
        ''' these.
        ''' </summary>
        Public Function GetVisiblePoints(ByVal range As Double, ByVal origin As Double) As List(Of Integer)
            Dim VisiblePoints As New List(Of Integer)(CInt(PointCapacity))
            Dim EndX As Double = origin + range
            For i As Integer = 0 To m_value.Count - 1
                If m_value.Item(i).X > origin AndAlso m_value.Item(i).X < EndX Then
                    VisiblePoints.Add(i)
                End If
            Next
            Return VisiblePoints
        End Function
        ''' <summary>
        ''' Returns the first and last in-range indexes packed as the Width and Height of a Size,
        ''' with -1 when absent; points between the two are included whatever their X. For example,
        ''' X values 0 to 4 with origin 0.5 and range 3 give Size(1, 3). With a single in-range
        ''' point Height stays -1, so DrawTrace's loop runs no times.
        ''' </summary>
        Public Function GetStartEndPoint(ByVal range As Double, ByVal origin As Double) As System.Drawing.Size
            Dim StartPoint As Integer = -1
            Dim EndPoint As Integer = -1
            Dim EndX As Double = origin + range
            For i As Integer = 0 To m_value.Count - 1
                If m_value.Item(i).X > origin AndAlso m_value.Item(i).X < EndX Then
                    If StartPoint = -1 Then
                        StartPoint = i
                    Else
                        EndPoint = i
                    End If
                End If
            Next

            Return New System.Drawing.Size(StartPoint, EndPoint)
        End Function
#End Region

    End Class
#End Region

#Region "Enumerations"
    ''' <summary>
    ''' Names the two axes for CurrentAxis.
    ''' </summary>
    Enum XYGraphAxisType
        X
        Y
    End Enum
    ''' <summary>
    ''' Lists the marker modes. CreateRectangles gives None no panel row, One 1, Two 2, and Delta
    ''' and Ratio 3, whose last row shows the difference or quotient of the two markers.
    ''' </summary>
    Enum XYGraphGraphMarker
        None
        One
        Two
        Delta
        Ratio
    End Enum
    ''' <summary>
    ''' Auto, at 0, means choose. FindBestFitFormat tries the values from 1 up to Scientific, so
    ''' only Fixed, Engineering and Scientific can be chosen, with ties going to the earlier one.
    ''' The time formats read the value as seconds.
    ''' </summary>
    Enum XYGraphNumberFormat
        Auto
        Fixed
        Engineering
        Scientific
        Minutes
        Hours
        Days
        Clock12
        Clock24
    End Enum
    ''' <summary>
    ''' Up and Down make the graph horizontal, with X across; Left and Right put X on the side. Up
    ''' maps X rightward and Y upward, and Down mirrors both.
    ''' </summary>
    Enum XYGraphOrientation
        Up
        Down
        Left
        Right
    End Enum
    ''' <summary>
    ''' None, Major and Minor set how many grid line sets DrawGrid draws: none, majors only, or
    ''' majors plus dotted minors.
    ''' </summary>
    Enum XYGraphShowGrid
        None
        Major
        Minor
    End Enum
#End Region

End Class
