' A Windows Forms slider control that draws a track, a draggable thumb, an arrow button at each
' end and, optionally, boxes showing the limits, and maps mouse input to a numeric Value on a
' linear or base-10 logarithmic scale. Property setters store state in fields and call Invalidate.
' OnPaint then calls the draw helpers, which read the rectangles that UpdateRects computes on
' Load, on Resize and when Orientation or ShowLimits changes. Mouse handlers and the repeat timer
' change Value only through its setter, which clamps the value and logs a CHANGED event; ending a
' thumb drag logs DONE. Through ICustomTypeDescriptor, the property grid sees only the names in
' VisibleProperties, and most generic and dialog attributes are delegated to WidgetSharedLibrary.
Imports System.Drawing.Design
Imports WidgetControl

''' <summary>
''' Implementing ICustomTypeDescriptor lets GetProperties filter what designers and property grids
''' see, while the three widget interfaces expose the slider to the widget layer by ID, by attribute
''' name and through generic dialog attributes.
''' </summary>
<ToolboxBitmap(GetType(WSlider), "Slider.ico")> _
Public Class WSlider
    Inherits UserControl
    Implements System.ComponentModel.ICustomTypeDescriptor
    Implements WidgetControl.IWidget
    Implements WidgetControl.IGenericAttributes
    Implements WidgetControl.IDialogAttributes

#Region " Widget Variables"

    ''' <summary>
    ''' Created disabled with a placeholder interval. Every press on the track or a button resets
    ''' the interval to InitialDelay, but the timer starts only when AutoRepeat is on. The Tick
    ''' handler switches to RepeatDelay after the first tick.
    ''' </summary>
    Private WithEvents m_repeatTimer As New Timer
    ''' <summary>
    ''' Becomes True only when a press lands inside ThumbRect. MouseMove ignores the pointer while
    ''' it is False, and MouseUp clears it and logs DONE.
    ''' </summary>
    Private m_dragging As Boolean = False
    ''' <summary>
    ''' The signed step that each timer tick adds to Value: plus or minus MajorIncrement for track
    ''' paging, and plus or minus MinorIncrement for the buttons. MouseUp zeroes it only when the
    ''' timer is still running.
    ''' </summary>
    Private m_repeatJump As Double = 0

    ' Since each widget may be customized by the application programmer, the BPW
    ' uses a unique identifier to control the widget.
    Private m_ID As Short = 0
    ''' <summary>
    ''' Both IDs are plain storage here; the widget layer reads and writes them through IWidget.
    ''' </summary>
    Private m_SysID As Short = 0

    ''' <summary>
    ''' UserPaint, AllPaintingInWmPaint and OptimizedDoubleBuffer make OnPaint the only drawing path
    ''' and avoid flicker, and ResizeRedraw repaints the whole control after a resize. The layout
    ''' rectangles are not computed here; that happens on Load and Resize.
    ''' </summary>
    Public Sub New()
        Me.SetStyle(ControlStyles.UserPaint Or ControlStyles.ResizeRedraw Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)
        Me.DoubleBuffered = True
        ' The interval is overwritten on each press before the timer can start.
        m_repeatTimer.Interval = 1000
        m_repeatTimer.Enabled = False
    End Sub

    ''' <summary>
    ''' Sets the default title and width. Columns converts its count to pixels using the current
    ''' font's width, so a font set before this call changes the resulting width. The dialog row
    ''' count goes through WidgetSharedLibrary.
    ''' </summary>
    Public Sub Initialize() Implements WidgetControl.IWidget.Initialize
        Title = "Slider"
        Columns = 7
        WidgetControl.WidgetSharedLibrary.DialogRows(Me) = 13
    End Sub

    ''' <summary>
    ''' FindForm returns Nothing when the control is not placed on a form.
    ''' </summary>
    Private ReadOnly Property ImmediateParentForm() As Form
        Get
            Return Me.FindForm()
        End Get
    End Property

    Public Property ID() As Short Implements WidgetControl.IWidget.ID
        Get
            Return m_ID
        End Get
        Set(ByVal value As Short)
            m_ID = value
        End Set
    End Property
    Public Property SysID() As Short Implements WidgetControl.IWidget.SysID
        Get
            Return m_SysID
        End Get
        Set(ByVal value As Short)
            m_SysID = value
        End Set
    End Property
    ''' <summary>
    ''' Attribute access by name is delegated entirely to WidgetSharedLibrary, which receives this
    ''' control so it can reach the typed properties.
    ''' </summary>
    Public Property Attribute(ByVal name As String) As Object Implements WidgetControl.IWidget.Attribute
        Get
            Return WidgetControl.WidgetSharedLibrary.Attribute(Me, name)
        End Get
        Set(ByVal Value As Object)
            WidgetControl.WidgetSharedLibrary.Attribute(Me, name) = Value
        End Set
    End Property
    Public ReadOnly Property AttributeType(ByVal name As String) As System.Type Implements WidgetControl.IWidget.AttributeType
        Get
            Return WidgetControl.WidgetSharedLibrary.AttributeType(Me, name)
        End Get
    End Property
    Public ReadOnly Property HasAttribute(ByVal name As String) As Boolean Implements WidgetControl.IWidget.HasAttribute
        Get
            Return WidgetControl.WidgetSharedLibrary.HasAttribute(Me, name)
        End Get
    End Property
    ''' <summary>
    ''' Return true if the widget can own windows and should be on a window stack.
    ''' Return false if the widget is a child widget and should be on a control stack.
    ''' </summary>
    ''' <value> GET only</value>
    ''' <returns>True, False</returns>
    ''' <remarks>Not used in .Net version.</remarks>
    Public Shared ReadOnly Property CreatesWindow() As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Attach a child widget to a parent widget.  
    ''' Called by the BPW when a window or other container adds a child widget to its display stack.
    ''' </summary>
    ''' <param name="parent">WidgetForm, WidgetMDI, or WidgetUserControl; Passes the parent or owner of the widget as an IWidget object.</param>
    ''' <remarks>
    ''' Eliminated first two arguments of add_to_parent 
    '''     class_name, (* the widget's object-class name *)
    '''     child,        ( * Handle of widget to add * )
    '''     
    ''' Returning 562 returns "Attempt to add widget to nonexistent dialog"
    ''' </remarks>
    Public Function AddToParent(ByVal parent As Object) As WidgetControl.Errors Implements WidgetControl.IWidget.AddToParent
        Return WidgetControl.Errors.ParentWidgetDoesNotSupportChild  'Returning this return code adds the control to the default dialog
    End Function
    ''' <summary>
    ''' Read only name of the widget.  WidgetClass should = Widgetname except that WidgetName is Shared and WidgetClass is not.
    ''' </summary>
    Public Shared ReadOnly Property WidgetName() As String
        Get
            Return "Slider"
        End Get
    End Property

    ''' <summary>
    ''' Returns the VisibleProperties array itself rather than a copy, so callers see the same names
    ''' that FilterProperties uses.
    ''' </summary>
    Public ReadOnly Property PropertyNames() As String() Implements WidgetControl.IWidget.PropertyNames
        Get
            Return VisibleProperties
        End Get
    End Property
    ''' <summary>
    ''' Make only the visible properties appear in the property grid.
    ''' </summary>
    Private Function FilterProperties(ByVal pdc As System.ComponentModel.PropertyDescriptorCollection) As System.ComponentModel.PropertyDescriptorCollection
        ' The names are copied into a list for Contains lookups. Matching is exact and
        ' case-sensitive, so "Font" selects the inherited Font property, not FONTS.
        Dim vProps As New List(Of String)
        Dim s As String
        Dim p As System.ComponentModel.PropertyDescriptor
        For Each s In VisibleProperties
            vProps.Add(s)
        Next

        ' A fresh, writable collection built from an empty array, so Add works. The kept
        ' descriptors stay in the order that pdc supplies them, not the order of
        ' VisibleProperties.
        Dim choosenProps As New System.ComponentModel.PropertyDescriptorCollection(New System.ComponentModel.PropertyDescriptor() {})
        For Each p In pdc
            If vProps.Contains(p.Name) Then
                choosenProps.Add(p)
            End If
        Next
        Return choosenProps
    End Function


#End Region

#Region " Widget Definition"

    ''' <summary>
    ''' The whitelist for the property grid and for PropertyNames. A new public property stays
    ''' hidden from the grid until its exact name is added here. The field is per instance, not
    ''' Shared.
    ''' </summary>
    Private VisibleProperties() As String = { _
        "AutoRepeat", _
        "Background", _
        "Border", _
        "Closeable", _
        "Columns", _
        "DecimalDigits", _
        "DirectMove", _
        "DisplayBackground", _
        "Exponentialformat", _
        "Font", _
        "Height", _
        "HelpFile", _
        "HelpTopic", _
        "InsideHeight", _
        "InsideWidth", _
        "Logarithmic", _
        "MajorIncrement", _
        "Maximizable", _
        "Maximum", _
        "Minimizable", _
        "Minimum", _
        "MinorIncrement", _
        "Movable", _
        "Orientation", _
        "Pen", _
        "Resizable", _
        "RestoreScreen", _
        "ShowLimits", _
        "ShowValue", _
        "StackingOrder", _
        "SystemMenu", _
        "SystemMenuCount", _
        "SystemMenuEvent", _
        "TabStop", _
        "Title", _
        "UserData", _
        "Value", _
        "Version", _
        "Visible", _
        "Width", _
        "X", _
        "Y", _
        "Location", _
        "Size" _
    }

#End Region

#Region " Widget IDialogAttributes"
    Private m_border As Boolean = True
    Private m_helpFile As String
    Private m_helpTopic As String
    Private m_userData As String
    Private Const m_Version As String = "10.0"

    Private m_Reversed As Boolean = False
    Private m_autoRepeat As Boolean = False
    ''' <summary>
    ''' A default of 1 gives the format string "F1", so a value of 1 displays as "1.0".
    ''' </summary>
    Private m_decimalDigits As Short = 1
    Private m_directMove As Boolean = False
    ''' <summary>
    ''' Fill colour for the thumb and limit boxes. Background, by contrast, sets the control's
    ''' BackColor.
    ''' </summary>
    Private m_displayBackground As Color = SystemColors.ControlLightLight
    Private m_exponentialFormat As Boolean = False
    ''' <summary>
    ''' A font handle filled by WidgetCreateFont in the FONTS setter and read back by the FONTS
    ''' getter to rebuild the spec.
    ''' </summary>
    Private m_hFont As IntPtr
    Private m_logarithmic As Boolean = False
    ''' <summary>
    ''' The major step is used for track paging; the minor step below is used for the arrow buttons.
    ''' </summary>
    Private m_majorIncrement As Double = 10

    Private m_minorIncrement As Double = 1
    ''' <summary>
    ''' False by default, so a new slider is vertical.
    ''' </summary>
    Private m_horizontal As Boolean = False
    Private m_Pen As Color = SystemColors.ControlText

    Private m_minimum As Double = 0
    Private m_maximum As Double = 100
    ''' <summary>
    ''' The default of 1 lies inside the default 0 to 100 range, and is still valid when logarithmic
    ''' mode is switched on.
    ''' </summary>
    Private m_value As Double = 1
    Private m_showLimits As Boolean = True
    Private m_showValue As Boolean = True

    ' Orientation
    Public Enum SliderOrientation
        Horizontal
        Vertical
        Up = Vertical
        Right = Horizontal
    End Enum

#End Region
    ''' <summary>
    ''' These ICustomTypeDescriptor members pass straight through to TypeDescriptor with
    ''' noCustomTypeDesc set to True, which makes it skip this class's own descriptor and so avoids
    ''' calling back into these methods. Only the GetProperties pair alters the result.
    ''' </summary>
    Public Function GetAttributes() As System.ComponentModel.AttributeCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetAttributes
        Return ComponentModel.TypeDescriptor.GetAttributes(Me, True)
    End Function
    Public Function GetClassName() As String Implements System.ComponentModel.ICustomTypeDescriptor.GetClassName
        Return ComponentModel.TypeDescriptor.GetClassName(Me, True)
    End Function
    Public Function GetComponentName() As String Implements System.ComponentModel.ICustomTypeDescriptor.GetComponentName
        Return ComponentModel.TypeDescriptor.GetComponentName(Me, True)

    End Function
    Public Function GetConverter() As System.ComponentModel.TypeConverter Implements System.ComponentModel.ICustomTypeDescriptor.GetConverter
        Return ComponentModel.TypeDescriptor.GetConverter(Me, True)

    End Function
    Public Function GetDefaultEvent() As System.ComponentModel.EventDescriptor Implements System.ComponentModel.ICustomTypeDescriptor.GetDefaultEvent
        Return ComponentModel.TypeDescriptor.GetDefaultEvent(Me, True)

    End Function
    Public Function GetDefaultProperty() As System.ComponentModel.PropertyDescriptor Implements System.ComponentModel.ICustomTypeDescriptor.GetDefaultProperty
        Return ComponentModel.TypeDescriptor.GetDefaultProperty(Me, True)

    End Function
    Public Function GetEditor(ByVal editorBaseType As System.Type) As Object Implements System.ComponentModel.ICustomTypeDescriptor.GetEditor
        Return ComponentModel.TypeDescriptor.GetEditor(Me, editorBaseType, True)

    End Function
    Public Overloads Function GetEvents(ByVal attributes() As System.Attribute) As System.ComponentModel.EventDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetEvents
        Return ComponentModel.TypeDescriptor.GetEvents(Me, attributes, True)
    End Function
    Public Overloads Function GetEvents() As System.ComponentModel.EventDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetEvents
        Return ComponentModel.TypeDescriptor.GetEvents(Me, True)
    End Function
    ''' <summary>
    ''' Both GetProperties overloads go through FilterProperties, so attribute-filtered queries are
    ''' also limited to VisibleProperties.
    ''' </summary>
    Public Overloads Function GetProperties(ByVal attributes() As System.Attribute) As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties
        Return FilterProperties(ComponentModel.TypeDescriptor.GetProperties(Me, attributes, True))
    End Function
    Public Overloads Function GetProperties() As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties
        Return FilterProperties(ComponentModel.TypeDescriptor.GetProperties(Me, True))
    End Function
    ''' <summary>
    ''' Every descriptor returned by GetProperties belongs to this control itself.
    ''' </summary>
    Public Function GetPropertyOwner(ByVal pd As System.ComponentModel.PropertyDescriptor) As Object Implements System.ComponentModel.ICustomTypeDescriptor.GetPropertyOwner
        Return Me
    End Function

    Public Property Background() As System.Drawing.Color Implements IGenericAttributes.Background
        Get
            Return Me.BackColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            Me.BackColor = value
        End Set
    End Property

    ''' <summary>
    ''' The invalidation is needed because OnPaint decides whether to draw the border on each paint.
    ''' </summary>
    Public Property Border() As Boolean Implements IGenericAttributes.Border
        Get
            Return m_border
        End Get
        Set(ByVal value As Boolean)
            m_border = value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' The getter reports the control's own focus, but the setter acts on the containing form. A
    ''' ContainedForm has ApplicationFocus set to the value either way. Any other form is only
    ''' focused when the value is True and a form exists, so setting False has no effect there.
    ''' </summary>
    Public Property Focus() As Boolean Implements IGenericAttributes.Focus
        Get
            Return Me.Focused
        End Get
        Set(ByVal value As Boolean)
            If TypeOf Me.ImmediateParentForm Is WidgetControl.ContainedForm Then
                CType(Me.ImmediateParentForm, WidgetControl.ContainedForm).ApplicationFocus = value
            Else
                If value AndAlso Me.ImmediateParentForm IsNot Nothing Then
                    Me.ImmediateParentForm.Focus()
                End If
            End If

        End Set
    End Property

    ''' <summary>
    ''' Me.Height and Me.Width inside this class resolve to these properties, so they go through the
    ''' dialog geometry in WidgetSharedLibrary rather than straight to the control's size.
    ''' </summary>
    Public Property Height() As Integer Implements IGenericAttributes.Height
        Get
            Return WidgetControl.WidgetSharedLibrary.DialogHeight(Me)
        End Get
        Set(ByVal value As Integer)
            WidgetControl.WidgetSharedLibrary.DialogHeight(Me) = value
        End Set
    End Property

    Public Property HelpFile() As String Implements IGenericAttributes.HelpFile
        Get
            Return m_helpFile
        End Get
        Set(ByVal value As String)
            m_helpFile = value
        End Set
    End Property

    Public Property HelpTopic() As String Implements IGenericAttributes.HelpTopic
        Get
            Return m_helpTopic
        End Get
        Set(ByVal value As String)
            m_helpTopic = value
        End Set
    End Property

    ''' <summary>
    ''' Normally the control's own client height. For a level-0 widget it is the client height of
    ''' the hosting form instead.
    ''' </summary>
    Public ReadOnly Property InsideHeight() As Integer Implements IGenericAttributes.InsideHeight
        Get
            Dim iheight As Integer = Me.ClientSize.Height
            If WidgetControl.WidgetSharedLibrary.IsLevel0Widget(Me) Then
                iheight = Me.ImmediateParentForm.ClientSize.Height
            End If
            Return iheight
        End Get

    End Property

    Public ReadOnly Property InsideWidth() As Integer Implements IGenericAttributes.InsideWidth
        Get
            Dim iWidth As Integer = Me.ClientSize.Width
            If WidgetControl.WidgetSharedLibrary.IsLevel0Widget(Me) Then
                iWidth = Me.ImmediateParentForm.ClientSize.Width
            End If
            Return iWidth
        End Get
    End Property
    Public Property RestoreScreen() As Boolean Implements IGenericAttributes.RestoreScreen
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' The index in the parent's Controls collection, where index 0 is the front of the z-order.
    ''' Without a parent the getter returns 0 and the setter does nothing.
    ''' </summary>
    Public Property StackingOrder() As Integer Implements IGenericAttributes.StackingOrder
        Get
            Dim I As Integer
            If Me.Parent IsNot Nothing AndAlso Me.Parent.Controls IsNot Nothing Then
                I = Me.Parent.Controls.IndexOf(Me)
            End If
            Return I
        End Get
        Set(ByVal value As Integer)
            If Me.Parent IsNot Nothing AndAlso Me.Parent.Controls IsNot Nothing Then
                Me.Parent.Controls.SetChildIndex(Me, value)
            End If
        End Set
    End Property

    Public Property UserData() As String Implements IGenericAttributes.UserData
        Get
            Return m_userData
        End Get
        Set(ByVal value As String)
            m_userData = value
        End Set
    End Property

    Public ReadOnly Property Version() As String Implements IGenericAttributes.Version
        Get
            Return m_Version
        End Get
    End Property

    ''' <summary>
    ''' Reads the base visibility directly but routes writes through WidgetSharedLibrary.
    ''' </summary>
    Public Property Visible() As Boolean Implements IGenericAttributes.Visible
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal value As Boolean)
            WidgetControl.WidgetSharedLibrary.Visible(Me) = value
        End Set
    End Property

    Public Property Width() As Integer Implements IGenericAttributes.Width
        Get
            Return WidgetControl.WidgetSharedLibrary.DialogWidth(Me)
        End Get
        Set(ByVal value As Integer)
            WidgetControl.WidgetSharedLibrary.DialogWidth(Me) = value
        End Set
    End Property

    Public Property X() As Integer Implements IGenericAttributes.X
        Get
            Return WidgetControl.WidgetSharedLibrary.DialogX(Me)
        End Get
        Set(ByVal value As Integer)
            WidgetControl.WidgetSharedLibrary.DialogX(Me) = value
        End Set
    End Property

    Public Property Y() As Integer Implements IGenericAttributes.Y
        Get
            Return WidgetControl.WidgetSharedLibrary.DialogY(Me)
        End Get
        Set(ByVal value As Integer)
            WidgetControl.WidgetSharedLibrary.DialogY(Me) = value
        End Set
    End Property


    Public Property Maximizable() As Boolean Implements IDialogAttributes.Maximizable
        Get
            Return WidgetControl.WidgetSharedLibrary.Maximizable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetControl.WidgetSharedLibrary.Maximizable(Me) = value
        End Set
    End Property

    Public Property Minimizable() As Boolean Implements IDialogAttributes.Minimizable
        Get
            Return WidgetControl.WidgetSharedLibrary.Minimizable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetControl.WidgetSharedLibrary.Minimizable(Me) = value
        End Set
    End Property

    Public Property Movable() As Boolean Implements IDialogAttributes.Movable
        Get
            Return WidgetControl.WidgetSharedLibrary.Movable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetControl.WidgetSharedLibrary.Movable(Me) = value
        End Set
    End Property

    Public Property Resizable() As Boolean Implements IDialogAttributes.Resizable
        Get
            Return WidgetControl.WidgetSharedLibrary.Resizable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetControl.WidgetSharedLibrary.Resizable(Me) = value
        End Set
    End Property

    Public Property SystemMenu() As String() Implements IDialogAttributes.SystemMenu
        Get
            Return WidgetControl.WidgetSharedLibrary.SystemMenu(Me)
        End Get
        Set(ByVal value As String())
            WidgetControl.WidgetSharedLibrary.SystemMenu(Me) = value
        End Set
    End Property
    '------------------------------------------------------------
    ' Read the first string in the System Menu array
    '------------------------------------------------------------
    Public Property S_SYS_MENU() As String Implements IDialogAttributes.S_SYS_MENU
        Get
            Dim strRet As String = String.Empty
            If Me.SystemMenu.Length <> 0 Then
                strRet = Me.SystemMenu(0)
            End If
            Return strRet
        End Get
        Set(ByVal value As String)
            Dim syslist As New List(Of String)
            syslist.Add(value)
            Me.SystemMenu = syslist.ToArray
        End Set
    End Property

    '------------------------------------------------------------
    ' Read the entire System Menu array.
    '------------------------------------------------------------
    Public Property A_SYS_MENU() As String() Implements IDialogAttributes.A_SYS_MENU
        Get
            Return Me.SystemMenu
        End Get
        Set(ByVal value As String())
            Me.SystemMenu = value
        End Set
    End Property


    Public ReadOnly Property SystemMenuCount() As Integer Implements IDialogAttributes.SystemMenuCount
        Get
            Return WidgetControl.WidgetSharedLibrary.SystemMenuCount(Me)
        End Get
    End Property

    Public ReadOnly Property SystemMenuEvent() As Integer Implements IDialogAttributes.SystemMenuEvent
        Get
            Return WidgetControl.WidgetSharedLibrary.SystemMenuEvent(Me)
        End Get
    End Property

    Public Property Title() As String Implements IDialogAttributes.Title
        Get
            Return WidgetControl.WidgetSharedLibrary.DialogTitle(Me)
        End Get
        Set(ByVal value As String)
            WidgetControl.WidgetSharedLibrary.DialogTitle(Me) = value
        End Set
    End Property

#Region " Properties"

    Public Property AutoRepeat() As Boolean
        Get
            Return m_autoRepeat
        End Get
        Set(ByVal value As Boolean)
            m_autoRepeat = value
        End Set
    End Property

    ''' <summary>
    ''' Sets or gets the ability to close the widget either
    ''' through a system menu item or by clicking on an X button.
    ''' </summary>
    Public Property Closeable() As Boolean
        Get
            Return WidgetControl.WidgetSharedLibrary.Closable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetControl.WidgetSharedLibrary.Closable(Me) = value
        End Set
    End Property

    ''' <summary>
    ''' Converts between pixels and character columns using the font's character width, and CInt
    ''' rounds to the nearest whole number. For example, with a font width of 8, setting 7 columns
    ''' makes the width 56, and a width of 60 reads back as 60 / 8 = 7.5, which rounds to 8.
    ''' </summary>
    Public Property Columns() As Integer
        Get
            Return CInt(Me.Width / WidgetControl.CustomDrawing.FontWidth(Me, Me.Font))
        End Get
        Set(ByVal value As Integer)
            Me.Width = value * WidgetControl.CustomDrawing.FontWidth(Me, Me.Font)
        End Set
    End Property
    ''' <summary>
    ''' Values from 0 to 15 are accepted. Anything else reports ValueOutOfRange and keeps the old
    ''' digit count. No repaint is requested, so the new format appears at the next paint.
    ''' </summary>
    Public Property DecimalDigits() As Short
        Get
            Return m_decimalDigits
        End Get
        Set(ByVal value As Short)
            ' Add some range values
            If value >= 0 AndAlso value < 16 Then
                m_decimalDigits = value
            Else
                WidgetControl.WidgetManagement.Report_Error(WidgetControl.Errors.ValueOutOfRange)
            End If
        End Set
    End Property
    ''' <summary>
    ''' When True, a press on the track jumps the value to the pressed point instead of paging by
    ''' MajorIncrement.
    ''' </summary>
    Public Property DirectMove() As Boolean
        Get
            Return m_directMove
        End Get
        Set(ByVal value As Boolean)
            m_directMove = value
        End Set
    End Property

    Public Property DisplayBackground() As Color
        Get
            Return m_displayBackground
        End Get
        Set(ByVal value As Color)
            m_displayBackground = value
            Me.Invalidate()
        End Set
    End Property

    Public Property Exponentialformat() As Boolean
        Get
            Return m_exponentialFormat
        End Get
        Set(ByVal value As Boolean)
            m_exponentialFormat = value
        End Set
    End Property


    ''' <summary>
    ''' The setter builds a Font from the spec and keeps its handle for the getter. Thumb thickness,
    ''' the limit boxes and the button offset are all measured in FontHeight, so a font change
    ''' alters the slider's geometry.
    ''' </summary>
    Public Property FONTS() As String
        Get
            Return WidgetControl.WidgetManagement.WidgetGetFontSpec(m_hFont)
        End Get

        Set(ByVal value As String)
            Dim hFont As IntPtr
            Dim f As System.Drawing.Font = WidgetControl.WidgetManagement.WidgetCreateFont(value, hFont)
            Me.Font = f
            m_hFont = hFont
        End Set
    End Property


    Public Property Logarithmic() As Boolean
        Get
            Return m_logarithmic
        End Get
        Set(ByVal value As Boolean)
            ' Switching logarithmic mode on raises values below 1 to 1 so that Log10 stays
            ' defined and non-negative. These direct field writes skip the CHANGED event. The
            ' Minimum, Maximum and Value setters reject only values of 0 or less, so values
            ' between 0 and 1 can still be set afterwards.
            m_logarithmic = value
            If value Then
                If m_maximum < 1 Then m_maximum = 1
                If m_minimum < 1 Then m_minimum = 1
                If m_value < 1 Then m_value = 1
            End If
            ' Invalidating makes ThumbRect recompute the thumb position on the newly chosen scale.
            Me.Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' Not validated. The step is applied through the Value setter, so every page still ends up
    ''' clamped to the limits.
    ''' </summary>
    Public Property MajorIncrement() As Double
        Get
            Return m_majorIncrement
        End Get
        Set(ByVal value As Double)
            m_majorIncrement = value
        End Set
    End Property
    Public Property MinorIncrement() As Double
        Get
            Return m_minorIncrement
        End Get
        Set(ByVal value As Double)
            m_minorIncrement = value
        End Set
    End Property
    ''' <summary>
    ''' The getter is derived from m_horizontal. A value matching neither member leaves m_horizontal
    ''' unchanged, but the rectangles are still recomputed.
    ''' </summary>
    Public Property Orientation() As SliderOrientation
        Get
            If m_horizontal Then
                Return SliderOrientation.Horizontal
            Else
                Return SliderOrientation.Vertical
            End If
        End Get
        Set(ByVal value As SliderOrientation)
            Select Case value
                Case SliderOrientation.Horizontal
                    m_horizontal = True
                Case SliderOrientation.Vertical
                    m_horizontal = False
            End Select
            ' All four layout rectangles swap axis with orientation, so they must be rebuilt
            ' before the repaint.
            UpdateRects()
            Me.Invalidate()
        End Set
    End Property
    Public Property Pen() As Color
        Get
            Return m_Pen
        End Get
        Set(ByVal value As Color)
            m_Pen = value
            Me.Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' In logarithmic mode a limit of 0 or below is rejected with LogOfNonPositiveNumber and
    ''' nothing changes. Raising Minimum above Value pulls Value up by a direct field write, so no
    ''' CHANGED event is logged. Pixel scaling is recomputed at paint time, so the rectangles need
    ''' no update.
    ''' </summary>
    Public Property Minimum() As Double
        Get
            Return m_minimum
        End Get
        Set(ByVal value As Double)
            If Logarithmic AndAlso value <= 0 Then
                WidgetControl.WidgetManagement.Report_Error(WidgetControl.Errors.LogOfNonPositiveNumber)
                Exit Property
            End If

            m_minimum = value
            If m_value < m_minimum Then
                m_value = m_minimum
            End If
            If m_minimum > m_maximum Then
                m_Reversed = True
            End If
            Me.Invalidate()

        End Set
    End Property
    ''' <summary>
    ''' Mirrors Minimum. For example, setting Maximum to 50 while Value is 80 leaves Value at 50
    ''' without a CHANGED event.
    ''' </summary>
    Public Property Maximum() As Double
        Get
            Return m_maximum
        End Get
        Set(ByVal value As Double)
            If Logarithmic AndAlso value <= 0 Then
                WidgetControl.WidgetManagement.Report_Error(WidgetControl.Errors.LogOfNonPositiveNumber)
                Exit Property
            End If

            m_maximum = value
            If m_value > m_maximum Then
                m_value = m_maximum
            End If
            If m_maximum < m_minimum Then
                m_Reversed = True
            End If

            Me.Invalidate()
        End Set
    End Property
#End Region

#Region " Value Property"


    ''' <summary>
    ''' Every change made by a drag, a button, the track or the timer comes through this setter. In
    ''' logarithmic mode it rejects values of 0 or below. Otherwise it clamps to Minimum first and
    ''' Maximum second, then logs CHANGED even if the stored value did not change. For example, with
    ''' limits 0 to 100, setting 150 stores 100. With Minimum 10 and Maximum 5, setting 7 is raised
    ''' to 10 and then lowered to 5.
    ''' </summary>
    Public Property Value() As Double
        Get
            Return m_value
        End Get
        Set(ByVal value As Double)
            If Logarithmic AndAlso value <= 0 Then
                WidgetControl.WidgetManagement.Report_Error(WidgetControl.Errors.LogOfNonPositiveNumber)
                Exit Property
            End If
            m_value = value
            If m_value < m_minimum Then
                m_value = m_minimum
            End If
            If m_value > m_maximum Then
                m_value = m_maximum
            End If
            ValueChanged()
            Me.Invalidate()
        End Set
    End Property


#End Region

#Region " ShowLimits Property"

    ''' <summary>
    ''' ButtonOffset depends on this flag, so the buttons and track move and the rectangles must be
    ''' rebuilt.
    ''' </summary>
    Public Property ShowLimits() As Boolean
        Get
            Return m_showLimits
        End Get
        Set(ByVal value As Boolean)
            m_showLimits = value
            UpdateRects()
            Me.Invalidate()
        End Set
    End Property

#End Region

#Region " ShowValue Property"

    Public Property ShowValue() As Boolean
        Get
            Return m_showValue
        End Get
        Set(ByVal value As Boolean)
            m_showValue = value
            Me.Invalidate()
        End Set
    End Property

#End Region

#Region " Events"

    ''' <summary>
    ''' Event codes passed to BPW_log_event together with their names.
    ''' </summary>
    Const DONEEVENT As Integer = 0
    Const CHANGEDEVENT As Integer = 1


    ''' <summary>
    ''' Called only from the Value setter, so limit changes that adjust m_value directly do not log
    ''' CHANGED.
    ''' </summary>
    Private Sub ValueChanged()
        WidgetControl.WidgetManagement.BPW_log_event(Me, CHANGEDEVENT, "CHANGED")
    End Sub
    ''' <summary>
    ''' Called only when MouseUp ends a thumb drag. Button and track presses never log DONE.
    ''' </summary>
    Private Sub MoveDone()
        WidgetControl.WidgetManagement.BPW_log_event(Me, DONEEVENT, "DONE")
    End Sub

#End Region

#Region " Helper Methods"

    ''' <summary>
    ''' Recomputed from the current value and layout on each call. The thumb is two font heights
    ''' long along the track and spans the control's cross axis with a 4 px margin. On the log
    ''' scale, tick_height is the number of decades per pixel of travel, where travel is the track
    ''' length minus the thumb length. For example, Minimum 1, Maximum 1000, a track width of 320
    ''' and FontHeight 10 give 3 / 300 = 0.01. A value of 100 then gives 2 / 0.01 = 200 px from the
    ''' track start.
    ''' </summary>
    Private Function ThumbRect() As Rectangle
        ' Determine the rectangle that encloses the thumb itself.
        Dim pos As Integer
        If Logarithmic Then
            If m_horizontal Then
                ' Get the tick helper.
                Dim tick_height As Double = (Math.Log10(m_maximum) - Math.Log10(m_minimum)) / _
                    (m_trackRect.Width - Me.FontHeight * 2)

                ' Get the thumb position.
                If tick_height = 0 Then
                    ' Equal limits make tick_height zero, so the thumb is placed at the middle of
                    ' the track instead of dividing by zero.
                    pos = m_trackRect.X + (m_trackRect.Width / 2)
                Else
                    pos = m_trackRect.X + (Math.Log10(m_value) - Math.Log10(m_minimum)) / tick_height
                End If
                Return New Rectangle(pos, 4, Me.FontHeight * 2, Me.ClientRectangle.Height - 8)
            Else    ' Vertical.
                ' Get the tick helper.
                Dim tick_height As Double = (Math.Log10(m_maximum) - Math.Log10(m_minimum)) / _
                    (m_trackRect.Height - Me.FontHeight * 2)

                ' Get the thumb position.
                If tick_height = 0 Then
                    pos = m_trackRect.Bottom - Me.FontHeight * 2 - (m_trackRect.Height / 2)
                Else
                    ' The vertical log scale measures upward from the track bottom, less the thumb
                    ' length, so Minimum sits at the bottom. With the track bottom at 400,
                    ' FontHeight 10 and the numbers above, a value of 100 gives 400 - 20 - 200 =
                    ' 180. The Double result is rounded into the Integer pos.
                    pos = m_trackRect.Bottom - Me.FontHeight * 2 - (Math.Log10(m_value) - Math.Log10(m_minimum)) / tick_height
                End If

                Return New Rectangle(4, pos, Me.ClientRectangle.Width - 8, Me.FontHeight * 2)
            End If
        Else
            If m_horizontal Then
                ' Maximum equal to Minimum makes Ratio infinite; the thumb then stays at the start.
                pos = m_trackRect.X + If(m_maximum = m_minimum, 0, (m_value - m_minimum) * Ratio())
                Return New Rectangle(pos, 4, Me.FontHeight * 2, Me.ClientRectangle.Height - 8)
            Else
                ' The vertical layout measures from the top with InvertedValue, so larger values
                ' sit nearer the top. With limits 0 to 100, a value of 25 is 75 units down the
                ' track.
                pos = m_trackRect.Y + If(m_maximum = m_minimum, 0, InvertedValue() * Ratio())
                Return New Rectangle(4, pos, Me.ClientRectangle.Width - 8, Me.FontHeight * 2)
            End If
        End If
    End Function
    ''' <summary>
    ''' Reduces to m_maximum - m_value: the distance in units from the top end of a vertical track.
    ''' </summary>
    Private Function InvertedValue() As Double
        Return m_maximum - m_minimum - (m_value - m_minimum)
    End Function
    ''' <summary>
    ''' Pixels per value unit. The numerator is the track length between the end spans (the end span
    ''' is doubled because the layout is symmetric) minus the thumb length. For example, 400 - 54 *
    ''' 2 - 20 = 272 px over a range of 100 gives 2.72. When Minimum equals Maximum the result is
    ''' infinite, so the mouse mappings that divide by it return Minimum.
    ''' </summary>
    Private Function Ratio() As Double
        If m_horizontal Then
            Return (Me.ClientRectangle.Width - m_decrementRect.Right * 2 - Me.FontHeight * 2) / (m_maximum - m_minimum)
        Else
            Return (Me.ClientRectangle.Height - m_incrementRect.Bottom * 2 - Me.FontHeight * 2) / (m_maximum - m_minimum)
        End If
    End Function

    ''' <summary>
    ''' The increment and decrement rectangles must come first because the track is derived from
    ''' them.
    ''' </summary>
    Private Sub UpdateRects()
        ' Update the rectangles.
        UpdateIncrementRect()
        UpdateDecrementRect()
        UpdateTrackPressRect()
        UpdateTrackRect()
    End Sub

    ''' <summary>
    ''' With ShowLimits on, the buttons sit just inside the limit boxes, which are 4 px in from
    ''' each end and two font heights long.
    ''' </summary>
    Private Function ButtonOffset() As Integer
        ' With FontHeight 10 the offset is 4 + 20 = 24 px. With ShowLimits off, the buttons sit
        ' flush against the ends.
        If m_showLimits Then Return 4 + Me.FontHeight * 2
        Return 0
    End Function

    ''' <summary>
    ''' The increment button is at the right end, or at the top when vertical.
    ''' </summary>
    Private Sub UpdateIncrementRect()
        ' For example, with width 400 and an offset of 24, the button starts at 400 - 24 - 30 =
        ' 346. Vertically it occupies y = 24 to 54.
        If m_horizontal Then
            m_incrementRect = New Rectangle(Me.ClientRectangle.Width - ButtonOffset() - IncrementButtonSize, 4, IncrementButtonSize, Me.ClientRectangle.Height - 8)
        Else
            m_incrementRect = New Rectangle(4, ButtonOffset(), Me.ClientRectangle.Width - 8, IncrementButtonSize)
        End If
    End Sub

    ''' <summary>
    ''' The decrement button is at the left end, or at the bottom when vertical.
    ''' </summary>
    Private Sub UpdateDecrementRect()
        If m_horizontal Then
            ' For example, with an offset of 24 the button covers x = 24 to 54, so its Right of 54
            ' is where the track starts.
            m_decrementRect = New Rectangle(ButtonOffset(), 4, IncrementButtonSize, Me.ClientRectangle.Height - 8)
        Else
            m_decrementRect = New Rectangle(4, Me.ClientRectangle.Height - ButtonOffset() - IncrementButtonSize, Me.ClientRectangle.Width - 8, IncrementButtonSize)
        End If
    End Sub

    ''' <summary>
    ''' The track lies between the two buttons, as Ratio and the drag mapping assume.
    ''' </summary>
    Private Sub UpdateTrackRect()
        If m_horizontal Then
            ' Uses the decrement span on both sides. With width 400 and Right at 54, the track is
            ' 292 px wide and ends at 346, exactly where the increment button begins. Vertically
            ' the increment span plays the same role.
            m_trackRect = New Rectangle(m_decrementRect.Right, 4, Me.ClientRectangle.Width - m_decrementRect.Right * 2, Me.ClientRectangle.Height - 8)
        Else
            m_trackRect = New Rectangle(4, m_incrementRect.Bottom, Me.ClientRectangle.Width - 8, Me.ClientRectangle.Height - m_incrementRect.Bottom * 2)
        End If
    End Sub

    ''' <summary>
    ''' A press anywhere on the track pages or, with DirectMove, jumps.
    ''' </summary>
    Private Sub UpdateTrackPressRect()
        ' The press area equals the track. MouseDown tests the thumb first, so a press on the
        ' thumb starts a drag rather than paging.
        UpdateTrackRect()
        m_trackPressRect = m_trackRect
    End Sub


#End Region

#Region " Drawing"

    ''' <summary>
    ''' Length of each button along the track; the arrow glyph is drawn 18 px square at its centre.
    ''' </summary>
    Private Const IncrementButtonSize As Int32 = 30
    Private m_incrementRect As Rectangle
    Private m_decrementRect As Rectangle
    Private m_trackRect As Rectangle
    Private m_trackPressRect As Rectangle


    ''' <summary>
    ''' The track is drawn first so the thumb paints over it, and the border last so it sits on top.
    ''' The border rectangle is one pixel smaller so its far edges stay inside the client area.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' Draw the various parts of the control.
        DrawTrack(e.Graphics)
        DrawThumb(e.Graphics)
        DrawIncrementButton(e.Graphics)
        DrawDecrementButton(e.Graphics)
        DrawLowLimit(e.Graphics)
        DrawHighLimit(e.Graphics)
        If Border Then
            WidgetControl.CustomDrawing.RenderBorder(e.Graphics, New Rectangle(Me.DisplayRectangle.X, Me.DisplayRectangle.Y, Me.DisplayRectangle.Width - 1, Me.DisplayRectangle.Height - 1), Color.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Uses the visual-style trackbar background when the theme supports it. Otherwise it draws a
    ''' plain outline in the Pen colour.
    ''' </summary>
    Private Sub DrawTrack(ByVal g As Graphics)
        ' Draw the track.
        If System.Windows.Forms.VisualStyles.VisualStyleRenderer.IsSupported AndAlso _
            System.Windows.Forms.VisualStyles.VisualStyleRenderer.IsElementDefined(System.Windows.Forms.VisualStyles.VisualStyleElement.TrackBar.Track.Normal) Then

            If m_horizontal Then
                Dim renderer As New System.Windows.Forms.VisualStyles.VisualStyleRenderer(System.Windows.Forms.VisualStyles.VisualStyleElement.TrackBar.Track.Normal)
                renderer.DrawBackground(g, m_trackRect)

            Else
                Dim renderer As New System.Windows.Forms.VisualStyles.VisualStyleRenderer(System.Windows.Forms.VisualStyles.VisualStyleElement.TrackBar.TrackVertical.Normal)
                renderer.DrawBackground(g, m_trackRect)
            End If

        Else

            Using track_pen As New System.Drawing.Pen(Me.Pen)
                ' Draw the track.
                g.DrawRectangle(track_pen, m_trackRect)
            End Using

        End If
    End Sub

    ''' <summary>
    ''' A horizontal thumb is narrow along x, so its text is drawn with DirectionVertical to run
    ''' along its long side. ThumbRect is recomputed for the text and yields the same rectangle as
    ''' for the button.
    ''' </summary>
    Private Sub DrawThumb(ByVal g As Graphics)
        ' Draw the thumb.
        If m_horizontal Then
            WidgetControl.CustomDrawing.RenderButton(g, ThumbRect(), Me.DisplayBackground, ButtonState.Normal, True)
            If Me.ShowValue Then
                Using textBrush As New SolidBrush(Me.ForeColor)
                    Using string_format As New StringFormat(StringFormatFlags.DirectionVertical Or StringFormatFlags.NoWrap)
                        string_format.Alignment = StringAlignment.Center
                        string_format.LineAlignment = StringAlignment.Center
                        string_format.Trimming = StringTrimming.None
                        g.DrawString(m_value.ToString(GetFormatString), Me.Font, textBrush, ThumbRect, string_format)

                    End Using
                End Using

            End If
        Else
            WidgetControl.CustomDrawing.RenderButton(g, ThumbRect(), Me.DisplayBackground, ButtonState.Normal, True)
            If Me.ShowValue Then
                Using textBrush As New SolidBrush(Me.ForeColor)
                    Using string_format As New StringFormat(StringFormatFlags.NoWrap)
                        string_format.Alignment = StringAlignment.Center
                        string_format.LineAlignment = StringAlignment.Center
                        string_format.Trimming = StringTrimming.None
                        g.DrawString(m_value.ToString(GetFormatString), Me.Font, textBrush, ThumbRect, string_format)

                    End Using
                End Using
            End If
        End If


    End Sub

    Private Sub DrawIncrementButton(ByVal g As Graphics)
        ' Centres the 18 px glyph in the button. For example, an X of 346 and a width of 30 give
        ' 346 + 15 - 9 = 352.
        Dim iButtonRect As New Rectangle(CInt(m_incrementRect.X + m_incrementRect.Width / 2 - 9), CInt(m_incrementRect.Y + m_incrementRect.Height / 2 - 9), 18, 18)
        If m_horizontal Then
            WidgetControl.CustomDrawing.RenderArrowButton(g, iButtonRect, ScrollButton.Right, ButtonState.Normal)
        Else
            WidgetControl.CustomDrawing.RenderArrowButton(g, iButtonRect, ScrollButton.Up, ButtonState.Normal)
        End If
    End Sub

    Private Sub DrawDecrementButton(ByVal g As Graphics)
        Dim iButtonRect As New Rectangle(CInt(m_decrementRect.X + m_decrementRect.Width / 2 - 9), CInt(m_decrementRect.Y + m_decrementRect.Height / 2 - 9), 18, 18)

        If m_horizontal Then
            WidgetControl.CustomDrawing.RenderArrowButton(g, iButtonRect, ScrollButton.Left, ButtonState.Normal)
        Else
            WidgetControl.CustomDrawing.RenderArrowButton(g, iButtonRect, ScrollButton.Down, ButtonState.Normal)
        End If
    End Sub

    ''' <summary>
    ''' The maximum box sits at the right end, or at the top when vertical, inset 4 px and two font
    ''' heights long. It fills the space that ButtonOffset leaves outside the increment button.
    ''' </summary>
    Public Sub DrawHighLimit(ByVal g As Graphics)
        ' Draw the maximum limit.
        If Not ShowLimits Then Return
        Dim rect1 As Rectangle
        Using textBrush As New SolidBrush(Me.ForeColor)
            ' Draw the maximum.

            If m_horizontal Then
                ' Draw the maximum at the right.

                rect1 = New Rectangle( _
                    Me.ClientRectangle.Right - Me.FontHeight * 2 - 4, _
                    Me.ClientRectangle.Top + 4, _
                    Me.FontHeight * 2, _
                    Me.ClientRectangle.Height - 8)
                Using string_format As New StringFormat( _
                    StringFormatFlags.DirectionVertical Or StringFormatFlags.NoWrap)
                    string_format.Alignment = StringAlignment.Center
                    string_format.LineAlignment = StringAlignment.Center
                    string_format.Trimming = StringTrimming.None
                    WidgetControl.CustomDrawing.RenderButton(g, rect1, Me.DisplayBackground, ButtonState.Normal, True)
                    g.DrawString(m_maximum.ToString(GetFormatString), Me.Font, textBrush, rect1, string_format)
                End Using

            Else
                ' Draw the maximum at the top.
                rect1 = New Rectangle( _
                    Me.ClientRectangle.Left + 4, _
                    Me.ClientRectangle.Top + 3, _
                    Me.ClientRectangle.Width - 8, _
                    Me.FontHeight * 2)
                Using string_format As New StringFormat( _
                    StringFormatFlags.NoWrap)
                    string_format.Alignment = StringAlignment.Center
                    string_format.LineAlignment = StringAlignment.Center
                    string_format.Trimming = StringTrimming.None
                    WidgetControl.CustomDrawing.RenderButton(g, rect1, Me.DisplayBackground, ButtonState.Normal, True)
                    g.DrawString(m_maximum.ToString(GetFormatString), Me.Font, textBrush, rect1, string_format)
                End Using

            End If
        End Using

    End Sub

    ''' <summary>
    ''' The minimum box sits at the left end, or at the bottom when vertical. Vertically its top is
    ''' the client height minus two font heights minus 4, which mirrors the maximum box.
    ''' </summary>
    Public Sub DrawLowLimit(ByVal g As Graphics)
        ' Draw the minimum limit.
        If Not ShowLimits Then Return
        Dim rect1 As Rectangle
        Using textBrush As New SolidBrush(Me.ForeColor)

            ' Draw the minimum.

            If m_horizontal Then
                ' Draw the minimum at the left.

                rect1 = New Rectangle( _
                    Me.ClientRectangle.X + 4, _
                    Me.ClientRectangle.Top + 4, _
                    Me.FontHeight * 2, _
                    Me.ClientRectangle.Height - 8)
                Using string_format As New StringFormat( _
                    StringFormatFlags.DirectionVertical Or StringFormatFlags.NoWrap)
                    string_format.Alignment = StringAlignment.Center
                    string_format.LineAlignment = StringAlignment.Center
                    string_format.Trimming = StringTrimming.None
                    WidgetControl.CustomDrawing.RenderButton(g, rect1, Me.DisplayBackground, ButtonState.Normal, True)
                    g.DrawString(m_minimum.ToString(GetFormatString), Me.Font, textBrush, rect1, string_format)
                End Using

            Else
                ' Draw the minimum at the bottom.
                rect1 = New Rectangle( _
                    Me.ClientRectangle.X + 4, _
                    Me.ClientRectangle.Height - Me.FontHeight * 2 - 4, _
                    Me.ClientRectangle.Width - 8, _
                    Me.FontHeight * 2)
                Using string_format As New StringFormat( _
                    StringFormatFlags.NoWrap)
                    string_format.Alignment = StringAlignment.Center
                    string_format.LineAlignment = StringAlignment.Center
                    string_format.Trimming = StringTrimming.None
                    WidgetControl.CustomDrawing.RenderButton(g, rect1, Me.DisplayBackground, ButtonState.Normal, True)
                    g.DrawString(m_minimum.ToString(GetFormatString), Me.Font, textBrush, rect1, string_format)
                End Using

            End If
        End Using

    End Sub
    ''' <summary>
    ''' Builds a standard .NET numeric format from DecimalDigits. With 2 digits, 1234.5 shows as
    ''' "1234.50" under F2, or as "1.23E+003" under E2.
    ''' </summary>
    Private Function GetFormatString() As String
        If Exponentialformat Then
            Return "E" & m_decimalDigits.ToString
        Else
            Return "F" & m_decimalDigits.ToString
        End If
    End Function
#End Region

#Region " Event Handlers"

    Private Sub SliderControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' UserControl raises Load before the control is first shown, so the rectangles exist
        ' before the first paint; Resize keeps them current afterwards.
        UpdateRects()
    End Sub

    ''' <summary>
    ''' Hit tests run in order: thumb, then track, then increment button, then decrement button. The
    ''' track lies between the buttons, so at most one of the last three can match. The mouse button
    ''' is not checked.
    ''' </summary>
    Private Sub SliderControl_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        ' See what we've clicked on.
        If ThumbRect.Contains(e.X, e.Y) Then
            ' We're dragging the thumb.
            m_dragging = True
        ElseIf m_trackPressRect.Contains(e.X, e.Y) Then
            If m_horizontal Then
                ' See if we're past the thumb.
                If DirectMove Then
                    ' Jump directly to the clicked position, with the mapping MouseMove uses.
                    If m_logarithmic Then
                        ' Inverts the ThumbRect log mapping, treating the cursor as the thumb
                        ' centre, which is why FontHeight (half the thumb length) is subtracted.
                        ' For example, with a track X of 50, width 320, FontHeight 10 and limits 1
                        ' to 1000, e.X = 260 gives 200 * 0.01 + 0 = 2, so Value = 100.
                        Value = 10 ^ ((e.X - Me.FontHeight - m_trackRect.X) * (Math.Log10(m_maximum) - Math.Log10(m_minimum)) / (m_trackRect.Width - Me.FontHeight * 2) + Math.Log10(m_minimum))
                    Else
                        ' The linear inverse. With the track starting at 54 and Ratio 2.72, e.X =
                        ' 200 gives (200 - 54 - 10) / 2.72 = 50. Points beyond the track are
                        ' clamped by the Value setter.
                        Value = m_minimum + (e.X - m_decrementRect.Right - Me.FontHeight) / Ratio()
                    End If
                ElseIf e.X < ThumbRect.X Then
                    ' We're left of the thumb. Move left.
                    Value = Value - m_majorIncrement
                    ' The signed step is kept so each timer tick repeats the same page in the same
                    ' direction.
                    m_repeatJump = -m_majorIncrement
                Else
                    ' We're right of the thumb. Move right.
                    Value = Value + m_majorIncrement
                    m_repeatJump = m_majorIncrement
                End If
            Else
                ' Vertical.
                ' See if we're past the thumb.
                If DirectMove Then
                    If m_logarithmic Then
                        Value = 10 ^ ((m_trackRect.Bottom - e.Y - Me.FontHeight) * (Math.Log10(m_maximum) - Math.Log10(m_minimum)) / (m_trackRect.Height - Me.FontHeight * 2) + Math.Log10(m_minimum))
                    Else
                        ' Measured upward from the decrement button's top. With height 400 and
                        ' FontHeight 10 that top is 346 and Ratio is 2.72, so e.Y = 200 gives (346
                        ' - 200 - 10) / 2.72 = 50.
                        Value = m_minimum + (m_decrementRect.Top - e.Y - Me.FontHeight) / Ratio()
                    End If
                ElseIf e.Y < ThumbRect.Y Then
                    ' We're above the thumb. Move up.
                    Value = Value + m_majorIncrement
                    ' Larger values sit nearer the top, so a press above the thumb increases the
                    ' value.
                    m_repeatJump = m_majorIncrement
                Else
                    ' We're below the thumb. Move down.
                    Value = Value - m_majorIncrement
                    m_repeatJump = -m_majorIncrement
                End If
            End If

            ' Prepare m_timer to repeat.
            m_repeatTimer.Interval = WidgetControl.Configuration.InitialDelay
            ' The interval is reset to InitialDelay before starting because the Tick handler
            ' compares against it to spot the first tick. With AutoRepeat off, a press gives a
            ' single step.
            If m_autoRepeat Then
                m_repeatTimer.Start()
            End If
        ElseIf m_incrementRect.Contains(e.X, e.Y) Then

            ' The increment button steps by MinorIncrement, clamped by the Value setter.
            Value += m_minorIncrement
            m_repeatJump = m_minorIncrement

            ' Prepare m_timer to repeat.
            m_repeatTimer.Interval = WidgetControl.Configuration.InitialDelay
            If m_autoRepeat Then
                m_repeatTimer.Start()
            End If

        ElseIf m_decrementRect.Contains(e.X, e.Y) Then
            ' The decrement button steps down by MinorIncrement; at Minimum the setter holds the
            ' value there but still logs CHANGED.
            Value -= m_minorIncrement
            m_repeatJump = -m_minorIncrement

            ' Prepare m_timer to repeat.
            m_repeatTimer.Interval = WidgetControl.Configuration.InitialDelay
            If m_autoRepeat Then
                m_repeatTimer.Start()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Uses the same mappings as DirectMove. Each move event during a drag sets Value, so each one
    ''' logs CHANGED, and positions outside the track are clamped to the limits.
    ''' </summary>
    Private Sub SliderControl_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        If Not m_dragging Then Return

        If m_logarithmic Then
            If m_horizontal Then
                Dim tick_height As Double = (Math.Log10(m_maximum) - Math.Log10(m_minimum)) / _
                    (m_trackRect.Width - Me.FontHeight * 2)
                Value = 10 ^ ((e.X - Me.FontHeight - m_trackRect.X) * tick_height + Math.Log10(m_minimum))


            Else
                Dim tick_height As Double = (Math.Log10(m_maximum) - Math.Log10(m_minimum)) / _
                    (m_trackRect.Height - Me.FontHeight * 2)
                Value = 10 ^ ((m_trackRect.Bottom - e.Y - Me.FontHeight) * tick_height + Math.Log10(m_minimum))

            End If

        Else
            If m_horizontal Then
                Value = m_minimum + (e.X - m_decrementRect.Right - Me.FontHeight) / Ratio()

            Else
                Value = m_minimum + (m_decrementRect.Top - e.Y - Me.FontHeight) / Ratio()

            End If
        End If
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Stops any repeat. Only a drag that started on the thumb ends with a DONE event.
    ''' </summary>
    Private Sub SliderControl_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        ' Stop the m_timer.
        If m_repeatTimer.Enabled Then
            m_repeatTimer.Stop()
            m_repeatJump = 0
        End If

        ' See if we're dragging the thumb.
        If Not m_dragging Then Return
        m_dragging = False
        MoveDone()
    End Sub

    Private Sub SliderControl_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Every layout rectangle is derived from ClientRectangle, so each resize rebuilds them.
        UpdateRects()
    End Sub


    Private Sub WSlider_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' F1 shows context help for this widget's name, but only when WidgetManagement reports
        ' that F1 help is enabled.
        If e.KeyData = Keys.F1 Then
            ' Can display HELP.
            If WidgetControl.WidgetManagement.ShowContextHelpOnF1() Then

                WidgetControl.WidgetSharedLibrary.ShowContextHelp(Me, WidgetName)

            End If
        End If
    End Sub

    Private Sub WSlider_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        ' A right click shows the same help, gated by its own setting. The same click also passes
        ' through the MouseDown hit tests.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            If WidgetControl.WidgetManagement.ShowContextHelpOnRightClick() Then
                WidgetControl.WidgetSharedLibrary.ShowContextHelp(Me, WidgetName)
            End If
        End If
    End Sub

    Private Sub m_repeatTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_repeatTimer.Tick
        ' The step goes through the Value setter, so it clamps and logs CHANGED on every tick.
        Value += m_repeatJump

        ' See if the cursor has reached the thumb.
        Dim pt As Point = Me.PointToClient(System.Windows.Forms.Control.MousePosition)
        ' Paging stops once the thumb reaches the cursor. A cursor over a button is never inside
        ' the thumb, because the track lies between the buttons, so button repeats continue until
        ' MouseUp. Only the first tick switches the interval to RepeatDelay.
        If ThumbRect.Contains(pt) Then
            ' Stop the m_timer.
            m_repeatTimer.Stop()
        ElseIf m_repeatTimer.Interval = WidgetControl.Configuration.InitialDelay Then
            ' Speed up the m_timer.
            m_repeatTimer.Interval = WidgetControl.Configuration.RepeatDelay
        End If
    End Sub

#End Region

End Class
