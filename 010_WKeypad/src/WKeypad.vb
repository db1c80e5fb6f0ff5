' Implements a numeric keypad widget: a text box plus on-screen keys for entering real, integer,
' binary, octal or hexadecimal numbers. Format, RealNotation, FormatLength and RealResolution
' choose a number type, its input pattern, its range and its display format. Each change reads the
' current text as a number under the old type, redraws it through SetText and enables only the
' keys that the type can use. Keys and keyboard input pass the same KeyPress filter, and every
' text change runs ValidateNumber, which parses the text into m_Number and checks it against the
' pattern and the Minimum/Maximum range. Keystroke, Return and, with CheckForDone, Done results
' are reported as numbered events while m_PassEvents is set; position, size, title and system menu
' go through WidgetSharedLibrary, and the property sheet sees only the names in VisibleProperties.
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports WidgetControl

<ToolboxBitmap(GetType(WKeypad), "Keypad.ico")> _
Partial Public Class WKeypad
    Inherits System.Windows.Forms.UserControl
    Implements System.ComponentModel.ICustomTypeDescriptor
    Implements IWidget, IGenericAttributes, IDialogAttributes
    '--------------------------------------------------------------------------------
    ' REQUIRED BY WIDGET
    '--------------------------------------------------------------------------------
    ' DESCRIPTION
    '   Force to not distroy what the user created as different options created by the designer
    '   (when you set up a like property - the items don't destroy the users choice)
    Private m_Initializing As Boolean

    ''' <summary>
    ''' Sets up a keypad in the REAL type with scientific notation. SetNumberFormat runs before the
    ''' format templates are assigned; this is fine because it only sets the pattern, the type and
    ''' the range, and no text is drawn until a value or a format property is set.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Events are logged by default; the New(DoEvents) overload can turn this off.
        m_PassEvents = True
        ' FilterProperties compares these names case-sensitively with the real property names, so
        ' an entry must match a property exactly (for example "FONTS", not "Fonts") or it will not
        ' appear on the sheet.
        VisibleProperties = New String() {"Background", "Border", "CheckForDone", "Closeable", "Columns", _
            "ErrorState", "Focus", "FONTS", "Format", "FormatLength", "Height", "HelpFile", "HelpTopic", _
            "Increment", "InsideHeight", "InsideWidth", "KeyBackground", "KeyPen", "LastGoodValue", _
            "Maximizable", "Maximum", "MaximumLength", "Minimizable", "Minimum", "Modified", "Movable", _
            "NVALUE", "Pen", "RealNotation", "RealResolution", "Resizable", "RestoreScreen", "ShowEdit", _
            "StackingOrder", "SVALUE", "SystemMenu", "SystemMenuCount", "SystemMenuEvent", "TextLength", _
            "Title", "UserData", "Value", "Version", "Visible", "Width", "X", "Y"}
        ' A fresh control starts as the REAL format leaves it: scientific pattern, full range.
        SetNumberFormat("REAL")
        ' SetText fills {0} with FormatLength (the width) and {1} with RealResolution. A custom
        ' exponent format is used for the real notations because the standard "E" one writes
        ' "E+003", which the real patterns refuse; it cannot take RealResolution as a digit count.
        ' Integers are zero-filled by "D" (SetText does not turn their padding into zeros).
        m_FormatRealScientific = "{{0,{0}:0.################E0}}"
        m_DefaultRealScientific = m_FormatRealScientific
        ' Engineering notation uses the same template as scientific, so both notations currently
        ' render a value identically.
        m_FormatRealEngineering = m_FormatRealScientific
        ' After the first String.Format this becomes, for FormatLength 8 and RealResolution 2,
        ' "{0,8:F2}", so 3.14159 renders as "    3.14" and SetText turns the padding into
        ' "00003.14".
        m_FormatRealFixed = "{{0,{0}:F{1}}}"
        ' With FormatLength 5 this becomes "{0:D5}", so 42 renders as "00042"; with FormatLength 0
        ' it is "{0:D0}" and 42 stays "42".
        m_FormatShortInteger = "{{0:D{0}}}"
        m_FormatInteger = "{{0:D{0}}}"
        ' These templates only right-align; SetText passes in the digits already converted to base
        ' 2, 8 or 16 and then swaps the padding spaces for zeros, so 5 in binary with width 8
        ' becomes "00000101".
        m_FormatBinary = "{{0,{0}}}"
        m_FormatOctal = "{{0,{0}}}"
        m_FormatHexadecimal = "{{0,{0}}}"
    End Sub

    ''' <summary>
    ''' Chains to the parameterless constructor first, so all defaults are in place before the event
    ''' switch is overridden.
    ''' </summary>
    Public Sub New(ByVal DoEvents As Boolean)
        Me.New()
        m_PassEvents = DoEvents
    End Sub


    ''' <summary>
    ''' Gives the window title the runtime type name, "WKeypad" for this class.
    ''' </summary>
    Public Sub Initialize() Implements IWidget.Initialize
        Title = Me.GetType.Name  ' Sets the Control Window Title Attribute
    End Sub

    ''' <summary>
    ''' FindForm walks up the parent chain to the containing form; Focus and the Inside sizes use it
    ''' to act on the window rather than on the control.
    ''' </summary>
    Private ReadOnly Property ImmediateParentForm() As System.Windows.Forms.Form
        Get
            Return Me.FindForm
        End Get
    End Property

    Private m_ID As Short
    Property ID() As Short Implements IWidget.ID
        Get
            Return Me.m_ID
        End Get
        Set(ByVal Value As Short)
            Me.m_ID = Value
        End Set
    End Property

    Private m_SysID As Short
    Property SysID() As Short Implements IWidget.SysID
        Get
            Return Me.m_SysID
        End Get
        Set(ByVal Value As Short)
            Me.m_SysID = Value
        End Set
    End Property

    '--------------------------------------------------------------------------------
    ' REQUIRED BY WIDGET - ATTRIBUTE SUPPORT (ICustomTypeDescriptor, IGenericAttributes)
    '--------------------------------------------------------------------------------
    Private VisibleProperties As String()

    ''' <summary>
    ''' Reads and writes any attribute by name through the shared library, which works on this
    ''' instance, so the named properties below are what it ultimately reaches.
    ''' </summary>
    Property Attribute(ByVal name As String) As Object Implements IWidget.Attribute
        Get
            Return WidgetSharedLibrary.Attribute(Me, name)
        End Get
        Set(ByVal value As Object)
            WidgetSharedLibrary.Attribute(Me, name) = value
        End Set
    End Property

    ReadOnly Property AttributeType(ByVal name As String) As Type Implements IWidget.AttributeType
        Get
            Return WidgetSharedLibrary.AttributeType(Me, name)
        End Get
    End Property

    ReadOnly Property HasAttribute(ByVal name As String) As Boolean Implements IWidget.HasAttribute
        Get
            Return WidgetSharedLibrary.HasAttribute(Me, name)
        End Get
    End Property

    ''' <summary>
    ''' Tells the widget framework that a keypad opens a window of its own.
    ''' </summary>
    Public Shared ReadOnly Property CreatesWindow() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' A keypad cannot hold child widgets, so every request to add one returns this error and
    ''' nothing is attached.
    ''' </summary>
    Public Function AddToParent(ByVal parent As Object) As Errors Implements IWidget.AddToParent
        Return Errors.ParentWidgetDoesNotSupportChild
    End Function

    ' The names of the properties shown in the property sheet.
    Public ReadOnly Property PropertyNames() As String() Implements IWidget.PropertyNames
        Get
            Return VisibleProperties
        End Get
    End Property

    ' This value must match the name of the New menu item used in the Sheet Control
    Public Shared ReadOnly Property WidgetName() As String
        Get
            Return "Keypad"
        End Get
    End Property

    ' Keeps only the properties listed in VisibleProperties
    Private Function FilterProperties(ByVal pdc As PropertyDescriptorCollection) As PropertyDescriptorCollection
        ' Sets visible properties for Property Sheet
        Dim lstProps As New List(Of String)
        ' The names are copied into a list so each descriptor can be looked up with Contains.
        For Each prop As String In VisibleProperties
            lstProps.Add(prop)
        Next

        Dim pdcFiltered As New PropertyDescriptorCollection(New PropertyDescriptor() {})
        ' Descriptors keep the order in which TypeDescriptor returned them, not the order of
        ' VisibleProperties; names in the list with no matching property are simply absent.
        For Each pd As PropertyDescriptor In pdc
            If lstProps.Contains(pd.Name) Then
                pdcFiltered.Add(pd)
            End If
        Next
        Return pdcFiltered
    End Function

    ''' <summary>
    ''' Passing True for noCustomTypeDesc makes TypeDescriptor read the class's metadata directly
    ''' instead of calling back into this ICustomTypeDescriptor implementation, which would
    ''' otherwise recurse without end; every method below uses the same flag.
    ''' </summary>
    Public Function GetAttributes() As System.ComponentModel.AttributeCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetAttributes
        Return System.ComponentModel.TypeDescriptor.GetAttributes(Me, True)
    End Function

    Public Function GetClassName() As String Implements System.ComponentModel.ICustomTypeDescriptor.GetClassName
        Return System.ComponentModel.TypeDescriptor.GetClassName(Me, True)
    End Function

    Public Function GetComponentName() As String Implements System.ComponentModel.ICustomTypeDescriptor.GetComponentName
        Return System.ComponentModel.TypeDescriptor.GetComponentName(Me, True)
    End Function

    Public Function GetConverter() As System.ComponentModel.TypeConverter Implements System.ComponentModel.ICustomTypeDescriptor.GetConverter
        Return System.ComponentModel.TypeDescriptor.GetConverter(Me, True)
    End Function

    Public Function GetDefaultEvent() As System.ComponentModel.EventDescriptor Implements System.ComponentModel.ICustomTypeDescriptor.GetDefaultEvent
        Return System.ComponentModel.TypeDescriptor.GetDefaultEvent(Me, True)
    End Function

    Public Function GetDefaultProperty() As System.ComponentModel.PropertyDescriptor Implements System.ComponentModel.ICustomTypeDescriptor.GetDefaultProperty
        Return System.ComponentModel.TypeDescriptor.GetDefaultProperty(Me, True)
    End Function

    Public Function GetEditor(ByVal editorBaseType As System.Type) As Object Implements System.ComponentModel.ICustomTypeDescriptor.GetEditor
        Return System.ComponentModel.TypeDescriptor.GetEditor(Me, editorBaseType, True)
    End Function

    Public Function GetEvents(ByVal attributes() As System.Attribute) As System.ComponentModel.EventDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetEvents
        Return System.ComponentModel.TypeDescriptor.GetEvents(Me, attributes, True)
    End Function

    Public Function GetEvents() As System.ComponentModel.EventDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetEvents
        Return System.ComponentModel.TypeDescriptor.GetEvents(Me, True)
    End Function

    ''' <summary>
    ''' Only the two GetProperties overloads filter; attributes, events, converter and editor are
    ''' reported unfiltered.
    ''' </summary>
    Public Function GetProperties(ByVal attributes() As System.Attribute) As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties
        Return FilterProperties( _
            System.ComponentModel.TypeDescriptor.GetProperties(Me, attributes, True))
    End Function

    Public Function GetProperties() As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties
        Return FilterProperties( _
            System.ComponentModel.TypeDescriptor.GetProperties(Me, True))
    End Function

    ''' <summary>
    ''' Every descriptor, including those of the UserControl base, is resolved against this
    ''' instance.
    ''' </summary>
    Public Function GetPropertyOwner(ByVal pd As System.ComponentModel.PropertyDescriptor) As Object Implements System.ComponentModel.ICustomTypeDescriptor.GetPropertyOwner
        Return Me
    End Function


    ' The background color of the control.
    Public Property Background() As System.Drawing.Color Implements WidgetControl.IGenericAttributes.Background
        Get
            Return Me.BackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            Me.BackColor = Value
        End Set
    End Property

    ' Whether the control has a single border.
    Public Property Border() As Boolean Implements WidgetControl.IGenericAttributes.Border
        Get
            ' Only FixedSingle reads as True; a Fixed3D border set elsewhere would read as False.
            Return Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            Else
                Me.BorderStyle = System.Windows.Forms.BorderStyle.None
            End If
        End Set
    End Property

    ' True if the control currently has the focus.
    Public Property Focus() As Boolean Implements WidgetControl.IGenericAttributes.Focus
        Get
            Return MyBase.Focused
        End Get
        Set(ByVal Value As Boolean)
            ' Showing focus also shows the whole parent form; removing it hides that form and
            ' hands focus to BPW_FocusHTBasicWindow.
            If Value Then
                Me.ImmediateParentForm.Show()
                MyBase.Focus()
            Else
                Me.ImmediateParentForm.Hide()
                WidgetManagement.BPW_FocusHTBasicWindow()
            End If
        End Set
    End Property

    ' The control's full height.
    Public Property Height() As Integer Implements WidgetControl.IGenericAttributes.Height
        Get
            ' Size and position are kept by the shared library, which sizes the dialog rather than
            ' only this control.
            Return WidgetSharedLibrary.DialogHeight(Me)
        End Get
        Set(ByVal Value As Integer)
            WidgetSharedLibrary.DialogHeight(Me) = Value
        End Set
    End Property

    ' The name of the Windows help file (including its path) that is to be associated with the control.
    Private m_helpFile As String
    Public Property HelpFile() As String Implements WidgetControl.IGenericAttributes.HelpFile
        Get
            Return m_helpFile
        End Get
        Set(ByVal Value As String)
            m_helpFile = Value
        End Set
    End Property

    ' The help file keyword associated with the control.
    Private m_helpTopic As String
    Public Property HelpTopic() As String Implements WidgetControl.IGenericAttributes.HelpTopic
        Get
            Return Me.m_helpTopic
        End Get
        Set(ByVal Value As String)
            Me.m_helpTopic = Value
        End Set
    End Property

    ' The inside height of the control's client area.
    Public ReadOnly Property InsideHeight() As Integer Implements WidgetControl.IGenericAttributes.InsideHeight
        Get
            ' For a level 0 widget, return height of the parent form
            InsideHeight = Me.ClientSize.Height
            ' The ClientSize value was already put in the property's return slot by assigning to
            ' the property name; for a level 0 widget it is replaced by the parent form's client
            ' height.
            If WidgetSharedLibrary.IsLevel0Widget(Me) Then
                Return Me.ImmediateParentForm.ClientSize.Height
            End If
        End Get
    End Property

    ' The inside width of the control's client area.
    Public ReadOnly Property InsideWidth() As Integer Implements WidgetControl.IGenericAttributes.InsideWidth
        Get
            ' For a level 0 widget, return width of the parent form
            InsideWidth = Me.ClientSize.Width
            If WidgetSharedLibrary.IsLevel0Widget(Me) Then
                Return Me.ImmediateParentForm.ClientSize.Width
            End If
        End Get
    End Property

    ' Restoring the background on moves is not supported.
    Public Property RestoreScreen() As Boolean Implements WidgetControl.IGenericAttributes.RestoreScreen
        Get
            ' Always False; the setter accepts and discards any value so callers setting it get no
            ' error.
            Return False
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    ' The control's position in the z-order of its parent's controls.
    Public Property StackingOrder() As Integer Implements WidgetControl.IGenericAttributes.StackingOrder
        Get
            ' Without a parent the getter falls through and returns the Integer default of 0.
            If Not (Me.Parent Is Nothing) AndAlso Not (Me.Parent.Controls Is Nothing) Then
                Return Me.Parent.Controls.IndexOf(Me)
            End If
        End Get
        Set(ByVal Value As Integer)
            ' Moves the control within its parent's collection; index 0 is the front of the
            ' z-order.
            Me.Parent.Controls.SetChildIndex(Me, Value)
        End Set
    End Property

    ' This property allows the user to save and restore data in the control.
    Private m_userData As String
    Public Property UserData() As String Implements WidgetControl.IGenericAttributes.UserData
        Get
            Return Me.m_userData
        End Get
        Set(ByVal Value As String)
            Me.m_userData = Value
        End Set
    End Property

    ' The version string of the control.
    Private Const m_Version As String = "10.0"
    Public ReadOnly Property Version() As String Implements WidgetControl.IGenericAttributes.Version
        Get
            Return m_Version
        End Get
    End Property

    ' When True, the control is currently visible; otherwise the window is not displayed.
    Public Property Visible() As Boolean Implements WidgetControl.IGenericAttributes.Visible
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal Value As Boolean)
            WidgetSharedLibrary.Visible(Me) = Value
        End Set
    End Property

    ' The control's full width.
    Public Property Width() As Integer Implements WidgetControl.IGenericAttributes.Width
        Get
            Return WidgetSharedLibrary.DialogWidth(Me)
        End Get
        Set(ByVal Value As Integer)
            WidgetSharedLibrary.DialogWidth(Me) = Value
        End Set
    End Property

    ' The horizontal location of the upper-left corner of the control.
    Public Property X() As Integer Implements WidgetControl.IGenericAttributes.X
        Get
            Return WidgetSharedLibrary.DialogX(Me)
        End Get
        Set(ByVal Value As Integer)
            WidgetSharedLibrary.DialogX(Me) = Value
        End Set
    End Property

    ' The vertical location of the upper-left corner of the control.
    Public Property Y() As Integer Implements WidgetControl.IGenericAttributes.Y
        Get
            Return WidgetSharedLibrary.DialogY(Me)
        End Get
        Set(ByVal Value As Integer)
            WidgetSharedLibrary.DialogY(Me) = Value
        End Set
    End Property

    ' Whether the control can be maximized.
    Public Property Maximizable() As Boolean Implements WidgetControl.IDialogAttributes.Maximizable
        Get
            Return WidgetSharedLibrary.Maximizable(Me)
        End Get
        Set(ByVal Value As Boolean)
            WidgetSharedLibrary.Maximizable(Me) = Value
        End Set
    End Property

    ' Whether the control can be minimized.
    Public Property Minimizable() As Boolean Implements WidgetControl.IDialogAttributes.Minimizable
        Get
            Return WidgetSharedLibrary.Minimizable(Me)
        End Get
        Set(ByVal Value As Boolean)
            WidgetSharedLibrary.Minimizable(Me) = Value
        End Set
    End Property

    ' Whether the control can be moved.
    Public Property Movable() As Boolean Implements WidgetControl.IDialogAttributes.Movable
        Get
            Return WidgetSharedLibrary.Movable(Me)
        End Get
        Set(ByVal Value As Boolean)
            WidgetSharedLibrary.Movable(Me) = Value
        End Set
    End Property

    ' Whether the control can be resized.
    Public Property Resizable() As Boolean Implements WidgetControl.IDialogAttributes.Resizable
        Get
            Return WidgetSharedLibrary.Resizable(Me)
        End Get
        Set(ByVal Value As Boolean)
            WidgetSharedLibrary.Resizable(Me) = Value
        End Set
    End Property

    ' The list of system menu item captions.
    Public Property SystemMenu() As String() Implements WidgetControl.IDialogAttributes.SystemMenu
        Get
            Return WidgetSharedLibrary.SystemMenu(Me)
        End Get
        Set(ByVal Value As String())
            WidgetSharedLibrary.SystemMenu(Me) = Value
        End Set
    End Property

    ' Gets the first system menu item; setting it replaces the menu with a single item
    Public Property S_SYS_MENU() As String Implements WidgetControl.IDialogAttributes.S_SYS_MENU
        Get
            ' An empty menu gives an empty string rather than an index error.
            If SystemMenu.Length = 0 Then Return String.Empty
            Return SystemMenu(0)
        End Get
        Set(ByVal Value As String)
            ' Assigning a one-element array drops every other menu item, so setting "Close" leaves
            ' a menu of exactly that one caption.
            Dim lstItems As New List(Of String)
            lstItems.Add(Value)
            SystemMenu = lstItems.ToArray
        End Set
    End Property

    ' Gets/sets the system menu items as an array
    Public Property A_SYS_MENU() As String() Implements WidgetControl.IDialogAttributes.A_SYS_MENU
        Get
            Return SystemMenu
        End Get
        Set(ByVal Value As String())
            SystemMenu = Value
        End Set
    End Property

    ' The number of items in the system menu.
    Public ReadOnly Property SystemMenuCount() As Integer Implements WidgetControl.IDialogAttributes.SystemMenuCount
        Get
            Return WidgetSharedLibrary.SystemMenuCount(Me)
        End Get
    End Property

    ' The index of the system menu item selected by the user.
    Public ReadOnly Property SystemMenuEvent() As Integer Implements WidgetControl.IDialogAttributes.SystemMenuEvent
        Get
            Return WidgetSharedLibrary.SystemMenuEvent(Me)
        End Get
    End Property

    ' The control's title to be displayed in the title bar/top of window.
    Public Property Title() As String Implements WidgetControl.IDialogAttributes.Title
        Get
            Return WidgetSharedLibrary.DialogTitle(Me)
        End Get
        Set(ByVal Value As String)
            WidgetSharedLibrary.DialogTitle(Me) = Value
        End Set
    End Property

    '--------------------------------------------------------------------------------
    '--------------------------------------------------------------------------------

    Enum Events_Type
        ''' <summary>
        ''' Same numbers as the EVENT_ constants passed to BPW_log_event below.
        ''' </summary>
        Done = 0
        Keystroke = 1
        Return_Key = 2
        Invalid_Number = 3
    End Enum

    ''' <summary>
    ''' ValidNumber is the first member and so the default, which is what ErrorState reports before
    ''' any validation.
    ''' </summary>
    Enum ValidateReturnTypes
        ValidNumber
        InvalidNumber
    End Enum

    ''' <summary>
    ''' The order matters: RealNotation and RealResolution test m_numType &lt;= RealFixed to mean
    ''' "one of the three real types", so new real kinds must stay at the top.
    ''' </summary>
    Private Enum numTypes
        RealScientific
        RealEngineering
        RealFixed
        ShortInteger
        Integer32
        LongInteger
        Binary
        Octal
        Hexadecimal
    End Enum

    'Event numbers
    Private Const EVENT_DONE As Integer = 0
    ''' <summary>
    ''' Event numbers sent with BPW_log_event: 0 Done when leaving with CheckForDone, 1 a valid
    ''' keystroke, 2 Return or the Enter key, 3 any invalid text.
    ''' </summary>
    Private Const EVENT_KEYSTROKE As Integer = 1
    Private Const EVENT_RETURN As Integer = 2
    Private Const EVENT_INVALID_NUMBER As Integer = 3

    'Maximum format lengths
    Private Const m_RealFormatLenMax As Integer = 64 + 255 + 5 + 4
    ''' <summary>
    ''' Per-type width caps applied in SetText with Math.Min, so a FormatLength of 20 still draws a
    ''' short integer at most 6 wide and a hex value at most 8 wide.
    ''' </summary>
    Private Const m_ShortFormatLenMax As Integer = 6
    Private Const m_IntFormatLenMax As Integer = 11
    Private Const m_LongFormatLenMax As Integer = 20
    Private Const m_BinaryFormatLenMax As Integer = 32
    Private Const m_OctalFormatLenMax As Integer = 12
    Private Const m_HexFormatLenMax As Integer = 8

    ''' <summary>
    ''' Flipped by ToggleInsertMode together with the Insert key's FlatStyle.
    ''' </summary>
    Private m_InsertMode As Boolean
    Private m_PassEvents As Boolean
    Private m_numType As numTypes
    ''' <summary>
    ''' Accepts "12", "-1.5" and "1.5E-3"; rejects ".5", "1." and "1.5E+3", and the empty
    ''' alternative lets a cleared box pass the pattern.
    ''' </summary>
    Private m_RegExRealScientific As String = "(^-?(\d+)(\.\d+)?(E-?\d+)?$)|(^$)"
    Private m_RegExRealEngineering As String = "(^-?(\d+)(\.\d+)?(E-?\d+)?$)|(^$)"
    ''' <summary>
    ''' Fixed notation has no exponent, so "1.5E3" fails the pattern.
    ''' </summary>
    Private m_RegExRealFixed As String = "(^-?\d+(\.\d+)?$)|(^$)"
    ''' <summary>
    ''' The digits are optional, so a lone "-" passes the pattern; Convert.ToInt32 then throws and
    ''' ValidateNumber still returns InvalidNumber.
    ''' </summary>
    Private m_RegExInteger As String = "(^-?(\d+)?$)|(^$)"
    ''' <summary>
    ''' Binary and octal use "*", so their first alternative already matches empty text.
    ''' </summary>
    Private m_RegExBinary As String = "(^(0|1)*$)|(^$)"
    ''' <summary>
    ''' Only upper-case A to F match; KeyPress upper-cases hex letters so typed lower case still
    ''' validates.
    ''' </summary>
    Private m_RegExHexadecimal As String = "(^[\dABCDEF]+$)|(^$)"
    Private m_RegExOctal As String = "(^[01234567]*$)|(^$)"
    ''' <summary>
    ''' The pattern currently in force, chosen by SetNumberFormat or RealNotation together with
    ''' m_numType; ValidateNumber tests the text against it.
    ''' </summary>
    Private m_RegExString As String
    Private m_FORMAT As String()    'to be assigned by the application
    Private m_CheckForDone As Boolean
    ' Format strings
    '   Real
    Private m_DefaultRealScientific As String
    Private m_FormatRealScientific As String
    Private m_FormatRealEngineering As String
    Private m_FormatRealFixed As String
    '   Whole number
    Private m_FormatShortInteger As String
    Private m_FormatInteger As String
    Private m_FormatBinary As String
    Private m_FormatOctal As String
    Private m_FormatHexadecimal As String
    'local property values;
    Dim m_hFont As IntPtr
    Dim m_FormatLength As Integer
    Dim m_Increment As Integer
    Dim m_KeyBackground As Color
    Dim m_KeyPen As Color
    ''' <summary>
    ''' Minimum and Maximum are reset to the full range of the type each time SetNumberFormat
    ''' succeeds, so limits must be set after the format.
    ''' </summary>
    Private m_Maximum As Double
    Dim m_MaximumLength As Integer
    Dim m_Minimum As Double
    Dim m_RealNotation As String
    Dim m_RealResolution As Integer
    Dim m_ShowEdit As Boolean
    ''' <summary>
    ''' The double of the last text that passed ValidateNumber, or of the last Value assignment;
    ''' LastGoodValue wraps it.
    ''' </summary>
    Dim m_LastGoodNumber As Double

    ''' <summary>
    ''' When True, leaving the keypad validates the text and logs Done or Invalid Number.
    ''' </summary>
    Public Property CheckForDone() As Boolean
        Get
            Return m_CheckForDone
        End Get
        Set(ByVal Value As Boolean)
            m_CheckForDone = Value
        End Set
    End Property

    Public Property Columns() As Integer
        'returns: (control width)/(font character width)
        Get
            ' The width in character cells: a width of 205 with a font width of 8 gives 25.625,
            ' which the conversion to Integer rounds to 26.
            Return Me.Width / WidgetControl.CustomDrawing.FontWidth(Me, Me.Font)
        End Get
        Set(ByVal Value As Integer) 'set ALL values by modifying control width
            'Calc: Width = (desired characters) * (font width)
            WidgetSharedLibrary.DialogWidth(Me) = Value * WidgetControl.CustomDrawing.FontWidth(Me, Me.Font)
        End Set
    End Property

    Public Property Closeable() As Boolean
        Get
            Return WidgetSharedLibrary.Closable(Me)
        End Get
        Set(ByVal Value As Boolean)
            WidgetSharedLibrary.Closable(Me) = Value
        End Set
    End Property

    Public Property FONTS() As String
        Get
            ' The font spec is read back from the handle kept by the setter, not from Me.Font.
            FONTS = WidgetManagement.WidgetGetFontSpec(m_hFont)
        End Get

        Set(ByVal Value As String)
            Dim hFont As IntPtr
            ' WidgetCreateFont returns the .NET font and fills hFont by reference; the handle is
            ' stored so the getter can rebuild the spec.
            Me.Font = WidgetManagement.WidgetCreateFont(Value, hFont)
            m_hFont = hFont
        End Set
    End Property

    Public Function GetFormat(ByVal index As Integer) As String
        Try
            ' Any index outside the table, or a table that was never assigned, throws here and is
            ' turned into an empty string.
            Return m_FORMAT(index)
        Catch _e As System.Exception
            Return String.Empty
        End Try
    End Function

    Public Property Format() As String
        Get
            ' All three real notations read back as "REAL"; the notation itself is in
            ' RealNotation.
            Select Case m_numType
                Case WKeypad.numTypes.ShortInteger
                    Return "SHORT INTEGER"
                Case WKeypad.numTypes.Integer32
                    Return "INTEGER"
                Case WKeypad.numTypes.LongInteger
                    Return "LONG INTEGER"
                Case WKeypad.numTypes.Binary
                    Return "BINARY"
                Case WKeypad.numTypes.Octal
                    Return "OCTAL"
                Case WKeypad.numTypes.Hexadecimal
                    Return "HEX"
                Case WKeypad.numTypes.RealScientific, WKeypad.numTypes.RealEngineering, WKeypad.numTypes.RealFixed
                    Return "REAL"
                Case Else
                    Return Nothing
            End Select
        End Get
        Set(ByVal Value As String)
            ' The text is parsed under the old type before m_numType changes, so the same value is
            ' redrawn in the new type: "255" as INTEGER becomes "FF" after switching to HEX with
            ' FormatLength 0.
            Dim Val As Double = ConvertCurrentTextToDouble()
            Dim bSetOk As Boolean = SetNumberFormat(Value)
            If Not bSetOk Then
                ' When the name is not recognized and SysID is above 0, Value is taken as an index
                ' into m_FORMAT. GetFormat returns an empty string for a bad index or an unset
                ' table, and SetNumberFormat rejects the empty string, so that path also ends in
                ' InvalidValue.
                If SysID > 0 Then
                    'legacy method
                    Dim sVal As String = String.Empty
                    Dim iVal As Integer = -1
                    If Not Integer.TryParse(Value, iVal) Then
                        sVal = String.Empty
                    End If
                    sVal = GetFormat(iVal)
                    bSetOk = SetNumberFormat(sVal)
                    If Not bSetOk Then
                        'new method
                        WidgetManagement.Report_Error(Errors.InvalidValue)
                        Exit Property
                    End If
                Else
                    WidgetManagement.Report_Error(Errors.InvalidValue)
                    Exit Property
                End If
            End If
            ' Redraws the saved value in the new format; this changes the text box and so runs
            ' TextChanged validation and logging.
            If Not (m_Initializing) Then
                SetText(Val)
            End If
            ' Reached only after a format was accepted; every rejected path above leaves with Exit
            ' Property, keeping the old keys.
            ConfigureButtonPanel(m_numType)
        End Set
    End Property

    ''' <summary>
    ''' Maps a format name to pattern, type and range, matching names exactly and case-sensitively;
    ''' an unknown name returns False and changes nothing.
    ''' </summary>
    Private Function SetNumberFormat(ByVal value As String) As Boolean
        Dim Result As Boolean = True
        Select Case value
            Case "REAL"
                ' The real notation comes from m_RealNotation, which is Nothing until RealNotation
                ' is set, so a fresh control falls to the scientific branch.
                If m_RealNotation = "SCIENTIFIC" Then
                    m_RegExString = m_RegExRealScientific
                    m_numType = WKeypad.numTypes.RealScientific
                ElseIf m_RealNotation = "ENGINEERING" Then
                    m_RegExString = m_RegExRealEngineering
                    m_numType = WKeypad.numTypes.RealEngineering
                ElseIf m_RealNotation = "FIXED" Then
                    m_RegExString = m_RegExRealFixed
                    m_numType = WKeypad.numTypes.RealFixed
                Else
                    m_RegExString = m_RegExRealScientific
                    m_numType = WKeypad.numTypes.RealScientific
                End If
                ' Full double range, so only explicit Minimum and Maximum settings narrow a real
                ' value.
                m_Maximum = Double.MaxValue
                m_Minimum = Double.MinValue
            Case "SHORT INTEGER"
                m_RegExString = m_RegExInteger
                m_numType = WKeypad.numTypes.ShortInteger
                m_Maximum = Short.MaxValue
                m_Minimum = Short.MinValue
            Case "INTEGER"
                m_RegExString = m_RegExInteger
                m_numType = WKeypad.numTypes.Integer32
                m_Maximum = Integer.MaxValue
                m_Minimum = Integer.MinValue
            Case "LONG INTEGER"
                m_RegExString = m_RegExInteger
                m_numType = WKeypad.numTypes.LongInteger
                m_Maximum = Integer.MaxValue
                m_Minimum = Integer.MinValue
            Case "BINARY"
                m_RegExString = m_RegExBinary
                m_numType = WKeypad.numTypes.Binary
                ' Binary, octal and hex share the UInt32 range 0 to 4294967295, the same range
                ' ConvertToNumber reads them in.
                m_Maximum = UInteger.MaxValue
                m_Minimum = 0
            Case "OCTAL"
                m_RegExString = m_RegExOctal
                m_numType = WKeypad.numTypes.Octal
                m_Maximum = UInteger.MaxValue
                m_Minimum = 0
            Case "HEX"
                m_RegExString = m_RegExHexadecimal
                m_numType = WKeypad.numTypes.Hexadecimal
                m_Maximum = UInteger.MaxValue
                m_Minimum = 0
            ' Result is False and no field has been touched, so the caller can try another name.
            Case Else
                Result = False
        End Select
        Return Result
    End Function

    Public Property FormatLength() As Integer
        Get
            Return m_FormatLength
        End Get
        Set(ByVal Value As Integer)
            If Value < 0 Or Value > m_RealFormatLenMax Then
                'ERROR!
                WidgetManagement.Report_Error(Errors.InvalidValue)
            End If

            m_FormatLength = Value
            ' The text is re-read and redrawn at the new width: an INTEGER showing "42" with
            ' FormatLength 6 becomes "000042".
            Dim Val As Double = ConvertCurrentTextToDouble()
            If Not (m_Initializing) Then
                SetText(Val)
            End If
        End Set
    End Property

    Public Property Increment() As Integer
        Get
            Return m_Increment
        End Get
        Set(ByVal Value As Integer)
            ' Snapping the value runs through the NVALUE setter, so a snapped value outside
            ' Minimum/Maximum is reported and the old value stays.
            m_Increment = Value
            Dim Val As Double = Me.NVALUE
            Dim NewVal As Double = NearestIncrement(Val, Value)
            Me.NVALUE = NewVal
        End Set
    End Property

    ''' <summary>
    ''' Returns value moved to the nearest multiple of incr; a zero or negative incr returns value
    ''' unchanged because the condition below fails.
    ''' </summary>
    Private Function NearestIncrement(ByVal value As Double, ByVal incr As Double) As Double
        'val = current value, incr = increment
        Dim result As Double = value
        ' IEEERemainder gives value minus incr times the nearest whole quotient, so diff lies
        ' between -incr/2 and incr/2: 17 and 5 give 2, 18 and 5 give -2.
        Dim diff As Double = System.Math.IEEERemainder(value, incr)
        Dim absDiff As Double = System.Math.Abs(diff)

        ' Skips values already on a multiple (diff 0); with incr 0 the remainder is NaN but incr
        ' <> 0 already makes the test False.
        If incr <> 0 And diff <> 0 And absDiff < incr Then
            ' A distance under half a step means the nearest multiple is value - diff: 17 - 2 =
            ' 15, and 18 - (-2) = 20.
            If (2 * absDiff < incr) Then
                'Round down
                result = result - diff
            ElseIf diff < 0 Then
                ' Only exact halves reach here: for 7.5 and 5, diff is -2.5, so 7.5 + (-5 + 2.5)
                ' gives 5.
                result = result + (-incr - diff)
            Else
                ' For 12.5 and 5, diff is 2.5, so 12.5 + (5 - 2.5) gives 15.
                result = result + (incr - diff)
            End If
        End If
        Return result
    End Function

    Public Property KeyBackground() As Color
        Get
            Return m_KeyBackground
        End Get
        Set(ByVal Value As Color)
            ' Applies the colour to each of the 24 key buttons and keeps it for the getter; the
            ' text box is coloured through Background and Pen instead.
            m_KeyBackground = Value
            Me.Key0.BackColor = Value
            Me.Key1.BackColor = Value
            Me.Key2.BackColor = Value
            Me.Key3.BackColor = Value
            Me.Key4.BackColor = Value
            Me.Key5.BackColor = Value
            Me.Key6.BackColor = Value
            Me.Key7.BackColor = Value
            Me.Key8.BackColor = Value
            Me.Key9.BackColor = Value
            Me.KeyA.BackColor = Value
            Me.KeyB.BackColor = Value
            Me.KeyC.BackColor = Value
            Me.KeyD.BackColor = Value
            Me.KeyE.BackColor = Value
            Me.KeyF.BackColor = Value
            Me.KeyClear.BackColor = Value
            Me.KeyDecimal.BackColor = Value
            Me.KeyDelete.BackColor = Value
            Me.KeyEnter.BackColor = Value
            Me.KeyInsert.BackColor = Value
            Me.KeyLeft.BackColor = Value
            Me.KeyMinus.BackColor = Value
            Me.KeyRight.BackColor = Value
        End Set
    End Property

    Public Property KeyPen() As Color
        Get
            Return m_KeyPen
        End Get
        Set(ByVal value As Color)
            ' Same 24 buttons as KeyBackground, here setting the caption colour.
            m_KeyPen = value
            Me.Key0.ForeColor = value
            Me.Key1.ForeColor = value
            Me.Key2.ForeColor = value
            Me.Key3.ForeColor = value
            Me.Key4.ForeColor = value
            Me.Key5.ForeColor = value
            Me.Key6.ForeColor = value
            Me.Key7.ForeColor = value
            Me.Key8.ForeColor = value
            Me.Key9.ForeColor = value
            Me.KeyA.ForeColor = value
            Me.KeyB.ForeColor = value
            Me.KeyC.ForeColor = value
            Me.KeyD.ForeColor = value
            Me.KeyE.ForeColor = value
            Me.KeyF.ForeColor = value
            Me.KeyClear.ForeColor = value
            Me.KeyDecimal.ForeColor = value
            Me.KeyDelete.ForeColor = value
            Me.KeyEnter.ForeColor = value
            Me.KeyInsert.ForeColor = value
            Me.KeyLeft.ForeColor = value
            Me.KeyMinus.ForeColor = value
            Me.KeyRight.ForeColor = value
        End Set
    End Property

    Public Property Maximum() As Double
        Get
            Return m_Maximum
        End Get
        Set(ByVal Value As Double)
            ' The new maximum must lie above the current minimum and within the type's range;
            ' otherwise it is reported and the old value kept.
            If Me.IsNumInMaxRange(Value) Then
                m_Maximum = Value
            Else
                WidgetManagement.Report_Error(Errors.InvalidValue)
            End If
        End Set
    End Property

    ''' <summary>
    ''' For SHORT INTEGER with Minimum -32768, 100 passes, 40000 fails the type bound, and -32768
    ''' fails because the maximum must be strictly above the minimum.
    ''' </summary>
    Private Function IsNumInMaxRange(ByVal Num As Double) As Boolean
        Select Case m_numType
            Case WKeypad.numTypes.ShortInteger
                If Num > m_Minimum And Num <= Short.MaxValue Then Return True
            Case WKeypad.numTypes.Integer32
                If Num > m_Minimum And Num <= Integer.MaxValue Then Return True
            Case WKeypad.numTypes.LongInteger
                If Num > m_Minimum And Num <= Integer.MaxValue Then Return True
            Case WKeypad.numTypes.Binary
                If Num > m_Minimum And Num <= UInteger.MaxValue Then Return True
            Case WKeypad.numTypes.Octal
                If Num > m_Minimum And Num <= UInteger.MaxValue Then Return True
            Case WKeypad.numTypes.Hexadecimal
                If Num > m_Minimum And Num <= UInteger.MaxValue Then Return True
            Case WKeypad.numTypes.RealScientific, WKeypad.numTypes.RealEngineering, WKeypad.numTypes.RealFixed
                If Num > m_Minimum And Num <= Double.MaxValue Then Return True
        End Select
        Return False
    End Function

    '
    ' Maximum text length that the Display edit box can accept. If the user tries to enter a value
    ' with more characters than MaximumLength, the value shouldn't be accepted.
    '
    Public Property MaximumLength() As Integer
        Get
            Return m_MaximumLength
        End Get
        Set(ByVal Value As Integer)
            If Value < 0 Or Value > m_RealFormatLenMax Then
                'ERROR!
                WidgetManagement.Report_Error(Errors.InvalidValue)
            End If

            ' TextBox.MaxLength limits typing and pasting only; text written through SetText can
            ' be longer, so SendKey checks the limit itself when it inserts text directly.
            m_MaximumLength = Value
            'set textbox.Maxlength
            m_ValueText.MaxLength = Value
        End Set
    End Property

    '
    ' Minimum: Minimum value that the keypad should accept. A value outside the range
    ' allowed by the current format is reported as an error.
    Public Property Minimum() As Double
        Get
            Return m_Minimum
        End Get
        Set(ByVal Value As Double)
            'verify range
            If Me.IsNumInMinRange(Value) Then
                m_Minimum = Value
            Else
                WidgetManagement.Report_Error(Errors.InvalidValue)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Mirror of IsNumInMaxRange: the minimum must be within the type's lower bound and strictly
    ''' below the current maximum, so Minimum equal to Maximum is rejected.
    ''' </summary>
    Private Function IsNumInMinRange(ByVal Num As Double) As Boolean
        Select Case m_numType
            Case WKeypad.numTypes.ShortInteger
                If Num >= Short.MinValue And Num < m_Maximum Then Return True
            Case WKeypad.numTypes.Integer32
                If Num >= Integer.MinValue And Num < m_Maximum Then Return True
            Case WKeypad.numTypes.LongInteger
                If Num >= Integer.MinValue And Num < m_Maximum Then Return True
            Case WKeypad.numTypes.Binary
                If Num >= 0 And Num < m_Maximum Then Return True
            Case WKeypad.numTypes.Octal
                If Num >= 0 And Num < m_Maximum Then Return True
            Case WKeypad.numTypes.Hexadecimal
                If Num >= 0 And Num < m_Maximum Then Return True
            Case WKeypad.numTypes.RealScientific, WKeypad.numTypes.RealEngineering, WKeypad.numTypes.RealFixed
                If Num >= Double.MinValue And Num < m_Maximum Then Return True
        End Select
        Return False
    End Function


    '
    ' Modified attribute of the text box
    '
    Public Property Modified() As Boolean
        Get
            ' TextChanged sets this True on every change, including text written by SetText, so it
            ' also reads True after a program sets Value.
            Return m_ValueText.Modified
        End Get
        Set(ByVal value As Boolean)
            m_ValueText.Modified = value
        End Set
    End Property

    Public Property Pen() As Color
        Get
            Return m_ValueText.ForeColor
        End Get
        Set(ByVal Value As Color)
            m_ValueText.ForeColor = Value
        End Set
    End Property

    Public Property RealNotation() As String
        Get
            Return m_RealNotation
        End Get
        Set(ByVal Value As String)
            ' The notation is stored even if it is invalid, and SetNumberFormat reads it the next
            ' time Format is set to "REAL".
            m_RealNotation = Value
            ' Only a keypad already in a real type switches notation now; in a whole-number type
            ' the stored notation waits for Format "REAL". Unlike SetNumberFormat, this keeps the
            ' current Minimum and Maximum.
            If (m_numType <= numTypes.RealFixed) Then
                Dim Val As Double = ConvertCurrentTextToDouble()
                Select Case Value
                    Case "SCIENTIFIC"
                        m_RegExString = m_RegExRealScientific
                        m_numType = WKeypad.numTypes.RealScientific
                    Case "ENGINEERING"
                        m_RegExString = m_RegExRealEngineering
                        m_numType = WKeypad.numTypes.RealEngineering
                    Case "FIXED"
                        m_RegExString = m_RegExRealFixed
                        m_numType = WKeypad.numTypes.RealFixed
                    ' An unknown notation is reported, but the code still continues to redraw and
                    ' reconfigure the keys with the unchanged type.
                    Case Else
                        WidgetManagement.Report_Error(Errors.InvalidValue)
                End Select
                If Not (m_Initializing) Then
                    SetText(Val)
                End If
                ConfigureButtonPanel(m_numType)
            End If
        End Set
    End Property

    Public Property RealResolution() As Integer
        Get
            Return m_RealResolution
        End Get
        Set(ByVal Value As Integer)
            ' The range 0 to 16 is enforced before storing, so a rejected value leaves the old
            ' resolution.
            If Value < 0 Or Value > 16 Then
                'ERROR!
                WidgetManagement.Report_Error(Errors.InvalidValue)
                Exit Property
            End If
            m_RealResolution = Value
            ' Redrawing only changes what is shown in FIXED notation, the only template that uses
            ' the resolution.
            If (m_numType <= numTypes.RealFixed) Then
                Dim Val As Double = ConvertCurrentTextToDouble()
                If Not (m_Initializing) Then
                    SetText(Val)
                End If
            End If
        End Set
    End Property

    Public Property ShowEdit() As Boolean
        Get
            Return m_ShowEdit
        End Get
        Set(ByVal Value As Boolean)
            m_ShowEdit = Value
        End Set
    End Property

    Public ReadOnly Property TextLength() As Integer
        Get
            ' Length of the shown text, which includes any zero padding added by SetText.
            Return m_ValueText.TextLength
        End Get
    End Property

    Public Property Value() As Number
        Get
            Return m_Number
        End Get
        Set(ByVal value As Number)
            ' Sets the Number without a range check; NVALUE and SVALUE check Minimum/Maximum
            ' before they reach here.
            m_Number = value
            Dim Val As Double = ConvertNumberToDouble(m_Number)
            ' When the shown text changes, TextChanged runs ValidateNumber, which re-parses the
            ' text into m_Number and logs an event.
            SetText(Val)
            ' Assigned after SetText, so it holds the double of the given Number even when
            ' ValidateNumber re-parsed a rounded text (3.7 shows as "4" in INTEGER).
            m_LastGoodNumber = Val
        End Set
    End Property

    Public Property NVALUE() As Double
        Get
            ' Reads the Number field that matches the current type and widens it to Double; the
            ' real types return the d field directly.
            Dim Result As Double = 0
            Select Case m_numType
                Case WKeypad.numTypes.RealScientific, WKeypad.numTypes.RealEngineering, WKeypad.numTypes.RealFixed
                    Return Me.Value.d
                Case WKeypad.numTypes.ShortInteger
                    Result = Me.Value.i16
                Case WKeypad.numTypes.Integer32, WKeypad.numTypes.LongInteger
                    Result = Me.Value.i32
                ' Binary, octal and hex are unsigned 32-bit values, read from the Long field.
                Case WKeypad.numTypes.Binary, WKeypad.numTypes.Octal, WKeypad.numTypes.Hexadecimal
                    Result = Me.Value.i64
            End Select
            Return Result
        End Get
        Set(ByVal value As Double)
            ' Clears the error state so that only a failure raised while building the Number stops
            ' the assignment.
            WidgetManagement.ClearLastError()
            Dim num As New Number(CType(value, Object))
            If WidgetManagement.GetLastError <> Errors.Success Then
                Exit Property
            End If
            ' Range is checked inclusively on the d field of the new Number.
            If Me.IsNumInMinMaxRange(num.d) Then
                Me.Value = num
            Else
                WidgetManagement.Report_Error(Errors.InvalidValue)
            End If

        End Set
    End Property

    Public Property SVALUE() As String
        Get
            ' ValidateNumber stores the raw text in the s field whether or not it is valid, so
            ' this returns what the user typed.
            If Me.Value.s Is Nothing Then
                Return String.Empty
            End If
            Return Me.Value.s
        End Get
        Set(ByVal value As String)
            ' A string is turned into a Number in the same way as NVALUE, then the same inclusive
            ' range check decides whether Value is set.
            WidgetManagement.ClearLastError()
            Dim Num As New Number(CType(value, Object))
            If WidgetManagement.GetLastError <> Errors.Success Then
                Exit Property
            End If
            If Me.IsNumInMinMaxRange(Num.d) Then
                Me.Value = Num
            Else
                WidgetManagement.Report_Error(Errors.InvalidValue)
            End If
        End Set
    End Property

    Public ReadOnly Property LastGoodValue() As Number
        Get
            ' A new Number is built on each read from the stored double, so changes to the
            ' returned Number do not affect the keypad.
            Dim Num As New Number(CType(m_LastGoodNumber, Object))
            Return Num
        End Get
    End Property

    ''' <summary>
    ''' Holds the result of the most recent ValidateNumber call.
    ''' </summary>
    Private m_ErrorState As ValidateReturnTypes
    Public ReadOnly Property ErrorState() As ValidateReturnTypes
        Get
            Return m_ErrorState
        End Get
    End Property

    ''' <summary>
    ''' Draws dNum into the text box in the current type's format; whole numbers are clamped to
    ''' their width caps and, if they cannot be converted, reported and shown as 0.
    ''' </summary>
    Private Sub SetText(ByVal dNum As Double)
        Dim Format As String = ""
        Select Case m_numType
            Case WKeypad.numTypes.RealScientific
                Format = String.Format(m_FormatRealScientific, m_FormatLength, m_RealResolution)
                ' With FormatLength 10, 1234.5 formats as "1.2345E3", pads to "  1.2345E3" and
                ' shows as "001.2345E3", which still matches the scientific pattern.
                m_ValueText.Text = String.Format(Format, dNum).Replace(" "c, "0"c)
            Case WKeypad.numTypes.RealEngineering
                Format = String.Format(m_FormatRealEngineering, m_FormatLength, m_RealResolution)
                m_ValueText.Text = String.Format(Format, dNum).Replace(" "c, "0"c)
            Case WKeypad.numTypes.RealFixed
                Format = String.Format(m_FormatRealFixed, m_FormatLength, m_RealResolution)
                ' {1} is the resolution here, so RealResolution sets the digit count after the
                ' point.
                m_ValueText.Text = String.Format(Format, dNum).Replace(" "c, "0"c)
            Case WKeypad.numTypes.ShortInteger
                ' For a short integer with FormatLength 20, the width is capped at 6 and the
                ' template becomes "{0:D6}".
                Format = String.Format(m_FormatShortInteger, Math.Min(m_ShortFormatLenMax, m_FormatLength))
                Dim iNum As Short = 0
                Try
                    ' CShort rounds halves to even and throws for values outside Short. An
                    ' out-of-range value is reported and shows as 0.
                    iNum = CShort(dNum)
                Catch _e As System.Exception
                    WidgetManagement.Report_Error(Errors.InvalidValue)
                End Try
                ' D pads with zeros itself, so no space replacement is needed for whole numbers.
                m_ValueText.Text = String.Format(Format, iNum)
            Case WKeypad.numTypes.Integer32, WKeypad.numTypes.LongInteger
                Format = String.Format(m_FormatInteger, Math.Min(m_IntFormatLenMax, m_FormatLength))
                Dim iNum As Integer = 0
                Try
                    ' CInt rounds halves to even, so 2.5 shows as "2" and 3.5 as "4"; values
                    ' outside Int32 throw, are reported and show as 0.
                    iNum = CInt(dNum)
                Catch _e As System.Exception
                    WidgetManagement.Report_Error(Errors.InvalidValue)
                End Try
                m_ValueText.Text = String.Format(Format, iNum)
            Case WKeypad.numTypes.Binary
                ' Binary is capped at 32 characters, so 5 with FormatLength 8 shows as "00000101".
                Format = String.Format(m_FormatBinary, Math.Min(m_BinaryFormatLenMax, m_FormatLength))
                Dim iNum As Long = 0
                Try
                    iNum = CLng(dNum)
                Catch _e As System.Exception
                    WidgetManagement.Report_Error(Errors.InvalidValue)
                End Try
                ' Convert.ToString in base 2 writes a negative Long as its 64-bit two's
                ' complement; -1 prints as 64 ones.
                m_ValueText.Text = String.Format(Format, Convert.ToString(iNum, 2)).Replace(" "c, "0"c)
            Case WKeypad.numTypes.Octal
                Format = String.Format(m_FormatOctal, Math.Min(m_OctalFormatLenMax, m_FormatLength))
                Dim iNum As Long = 0
                Try
                    iNum = CLng(dNum)
                Catch _e As System.Exception
                    WidgetManagement.Report_Error(Errors.InvalidValue)
                End Try
                ' Negative values print as the two's complement in octal; -1 prints as
                ' "1777777777777777777777".
                m_ValueText.Text = String.Format(Format, Convert.ToString(iNum, 8)).Replace(" "c, "0"c)
            Case WKeypad.numTypes.Hexadecimal
                Format = String.Format(m_FormatHexadecimal, Math.Min(m_HexFormatLenMax, m_FormatLength))
                Dim iNum As Long = 0
                Try
                    iNum = CLng(dNum)
                Catch _e As System.Exception
                    WidgetManagement.Report_Error(Errors.InvalidValue)
                End Try
                ' Convert.ToString writes lower-case hex, so the result is upper-cased to match
                ' the hex pattern: 255 with FormatLength 4 becomes "  ff" and then "00FF".
                m_ValueText.Text = String.Format(Format, Convert.ToString(iNum, 16)).ToUpper.Replace(" "c, "0"c)
            Case Else
                ' Reached only if m_numType holds a value outside the enumeration.
                WidgetManagement.Report_Error(Errors.InvalidValue)
        End Select

    End Sub

    '
    ' Validates the number entered by the user and stores it in m_Number.
    ' Returns InvalidNumber if the text does not match the format or
    ' the number is out of range
    '
    Private m_Number As Number
    ''' <summary>
    ''' Every caller runs this before logging an event, so the event always reflects the current
    ''' text; it also updates m_LastGoodNumber on success and ErrorState either way.
    ''' </summary>
    Public Function ValidateNumber() As ValidateReturnTypes
        ' The raw text is stored before any check, so an invalid entry is still visible through
        ' SVALUE.
        m_Number.s = m_ValueText.Text
        ' Text that fails the pattern is never parsed, and m_LastGoodNumber keeps the previous
        ' good value.
        If Not Regex.IsMatch(m_ValueText.Text, m_RegExString) Then
            m_ErrorState = ValidateReturnTypes.InvalidNumber
            Return ValidateReturnTypes.InvalidNumber
        End If

        Dim Result As ValidateReturnTypes
        Try
            ' Parsing failures, a FormatException for "-" or an OverflowException for an
            ' out-of-range number, all end in the catches below with the same InvalidNumber
            ' result.
            Me.ConvertToNumber()
            m_LastGoodNumber = Me.ConvertNumberToDouble(m_Number)

            Result = ValidateReturnTypes.ValidNumber
            Me.m_ErrorState = ValidateReturnTypes.ValidNumber
        Catch Ex As OverflowException
            Result = ValidateReturnTypes.InvalidNumber
            Me.m_ErrorState = ValidateReturnTypes.InvalidNumber
        Catch Ex As Exception
            Result = ValidateReturnTypes.InvalidNumber
            Me.m_ErrorState = ValidateReturnTypes.InvalidNumber
        End Try
        Return Result
    End Function

    '
    '   Recalculates m_Number based on ValueText and m_numType
    '   Throws exceptions
    '
    Private Sub ConvertToNumber()
        ' The real and Short cases leave early; the shared range check at the end reads the
        ' Integer or Long field that the other cases set.
        Select Case m_numType
            ' Real types parse to Double and are range-checked here, then leave before the shared
            ' check.
            Case WKeypad.numTypes.RealScientific, WKeypad.numTypes.RealEngineering, WKeypad.numTypes.RealFixed
                m_Number.d = Convert.ToDouble(m_ValueText.Text)
                m_Number.t = GetType(Double)
                ' With Minimum 0 and Maximum 100, "150" parses but throws here, so it is reported
                ' as invalid.
                If m_Number.d < m_Minimum Or m_Number.d > m_Maximum Then
                    Throw New OverflowException  'Number out of range
                End If
                Exit Sub
            Case WKeypad.numTypes.ShortInteger
                ' Text outside -32768 to 32767 throws OverflowException in the conversion itself,
                ' before the range test.
                m_Number.i16 = Convert.ToInt16(m_ValueText.Text)
                m_Number.t = GetType(Short)
                If m_Number.i16 < m_Minimum Or m_Number.i16 > m_Maximum Then
                    Throw New OverflowException  'Number out of range
                End If
                Exit Sub
            Case WKeypad.numTypes.Integer32, WKeypad.numTypes.LongInteger
                ' Both INTEGER and LONG INTEGER parse as Int32, so "3000000000" throws on
                ' conversion.
                m_Number.i32 = Convert.ToInt32(m_ValueText.Text)
                m_Number.t = GetType(Integer)
            ' Binary, octal and hex are unsigned 32-bit values, held in the Long field. For
            ' example, "FFFFFFFF" is 4294967295.
            Case WKeypad.numTypes.Binary
                ' "101" in base 2 is 5; the UInt32 result is widened into the Long field, so
                ' values up to 4294967295 fit.
                m_Number.i64 = Convert.ToUInt32(m_ValueText.Text, 2)
                m_Number.t = GetType(Long)
            Case WKeypad.numTypes.Octal
                m_Number.i64 = Convert.ToUInt32(m_ValueText.Text, 8)
                m_Number.t = GetType(Long)
            Case WKeypad.numTypes.Hexadecimal
                m_Number.i64 = Convert.ToUInt32(m_ValueText.Text, 16)
                m_Number.t = GetType(Long)
        End Select
        ' Whole-number types are range-checked here, after the conversion itself may already have
        ' thrown OverflowException for text beyond Int32 or UInt32.
        Dim converted As Double = ConvertNumberToDouble(m_Number)
        ' Empty text parses to 0 through Convert.ToInt32 and Convert.ToUInt32, which then must
        ' also lie within Minimum and Maximum.
        If converted < m_Minimum Or converted > m_Maximum Then
            Throw New OverflowException  'Number out of range
        End If
    End Sub

    '
    '   Returns a double from m_ValueText.Text.
    '   Ignores exceptions
    '
    Private Function ConvertCurrentTextToDouble() As Double
        ' Used before a type or format change to keep the shown value; empty or unparsable text
        ' gives 0, so changing format with "12E" in the box redraws 0.
        Dim Result As Double = 0
        ' Empty text skips parsing, so a cleared box always gives 0.
        If m_ValueText.TextLength > 0 Then
            Try
                ' A Long holds every value the cases produce, including UInt32 values above Int32
                ' such as 4294967295.
                Dim tmp32 As Long = 0
                Select Case m_numType
                    Case WKeypad.numTypes.ShortInteger
                        tmp32 = Convert.ToInt16(m_ValueText.Text)
                        Result = tmp32
                    Case WKeypad.numTypes.Integer32, WKeypad.numTypes.LongInteger
                        tmp32 = Convert.ToInt32(m_ValueText.Text)
                        Result = tmp32
                    Case WKeypad.numTypes.Binary
                        tmp32 = Convert.ToUInt32(m_ValueText.Text, 2)
                        Result = tmp32
                    Case WKeypad.numTypes.Octal
                        tmp32 = Convert.ToUInt32(m_ValueText.Text, 8)
                        Result = tmp32
                    Case WKeypad.numTypes.Hexadecimal
                        tmp32 = Convert.ToUInt32(m_ValueText.Text, 16)
                        Result = tmp32
                    Case WKeypad.numTypes.RealScientific, WKeypad.numTypes.RealEngineering, WKeypad.numTypes.RealFixed
                        Result = Convert.ToDouble(m_ValueText.Text)
                End Select
            Catch Ex As Exception
                ' Any parse failure, including an overflow, is swallowed and the value becomes 0.
                Result = 0
            End Try
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Picks the field named by the Number's type tag; a tag matching none of these, or a failed
    ''' string parse, yields 0.
    ''' </summary>
    Private Function ConvertNumberToDouble(ByVal numberValue As Number) As Double
        Dim Result As Double = 0
        Try
            ' Types are compared by identity, so the tag must be one of the exact Type objects set
            ' by ConvertToNumber or the Number class.
            If numberValue.t Is GetType(Double) Then
                Result = numberValue.d
            ElseIf numberValue.t Is GetType(Single) Then
                Result = numberValue.n
            ElseIf numberValue.t Is GetType(Short) Then
                Result = numberValue.i16
            ElseIf numberValue.t Is GetType(Integer) Then
                Result = numberValue.i32
            ElseIf numberValue.t Is GetType(Long) Then
                Result = numberValue.i64
            ElseIf numberValue.t Is GetType(String) Then
                Result = Convert.ToDouble(numberValue.s)
            End If
        Catch Ex As Exception
            'Ignore exceptions, return 0
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Inclusive on both ends, unlike the strict checks in IsNumInMinRange and IsNumInMaxRange.
    ''' </summary>
    Public Function IsNumInMinMaxRange(ByVal Num As Double) As Boolean
        If Num >= m_Minimum And Num <= m_Maximum Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Scientific and engineering input needs digits, E for the exponent, the point and the minus
    ''' sign.
    ''' </summary>
    Private Sub EnableButtonPanelReal()
        'All keys enabled except A-D and F
        Key0.Enabled = True
        Key1.Enabled = True
        Key2.Enabled = True
        Key3.Enabled = True
        Key4.Enabled = True
        Key5.Enabled = True
        Key6.Enabled = True
        Key7.Enabled = True
        Key8.Enabled = True
        Key9.Enabled = True
        KeyA.Enabled = False
        KeyB.Enabled = False
        KeyC.Enabled = False
        KeyD.Enabled = False
        KeyE.Enabled = True
        KeyF.Enabled = False
        KeyDecimal.Enabled = True
        KeyMinus.Enabled = True
    End Sub

    ''' <summary>
    ''' Fixed notation drops E since its pattern has no exponent.
    ''' </summary>
    Private Sub EnableButtonPanelRealFixed()
        'All keys enabled except A-F
        Key0.Enabled = True
        Key1.Enabled = True
        Key2.Enabled = True
        Key3.Enabled = True
        Key4.Enabled = True
        Key5.Enabled = True
        Key6.Enabled = True
        Key7.Enabled = True
        Key8.Enabled = True
        Key9.Enabled = True
        KeyA.Enabled = False
        KeyB.Enabled = False
        KeyC.Enabled = False
        KeyD.Enabled = False
        KeyE.Enabled = False
        KeyF.Enabled = False
        KeyDecimal.Enabled = True
        KeyMinus.Enabled = True
    End Sub

    ''' <summary>
    ''' Shared by all three integer types; only the point and the letters are off.
    ''' </summary>
    Private Sub EnableButtonPanelInt()
        'All keys enabled except A-F and .
        Key0.Enabled = True
        Key1.Enabled = True
        Key2.Enabled = True
        Key3.Enabled = True
        Key4.Enabled = True
        Key5.Enabled = True
        Key6.Enabled = True
        Key7.Enabled = True
        Key8.Enabled = True
        Key9.Enabled = True
        KeyA.Enabled = False
        KeyB.Enabled = False
        KeyC.Enabled = False
        KeyD.Enabled = False
        KeyE.Enabled = False
        KeyF.Enabled = False
        KeyDecimal.Enabled = False
        KeyMinus.Enabled = True
    End Sub

    ''' <summary>
    ''' Binary is unsigned, so minus and the point are off along with 2 to 9 and the letters.
    ''' </summary>
    Private Sub EnableButtonPanelBinary()
        '0 and 1 enabled, everything else disabled
        Key0.Enabled = True
        Key1.Enabled = True
        Key2.Enabled = False
        Key3.Enabled = False
        Key4.Enabled = False
        Key5.Enabled = False
        Key6.Enabled = False
        Key7.Enabled = False
        Key8.Enabled = False
        Key9.Enabled = False
        KeyA.Enabled = False
        KeyB.Enabled = False
        KeyC.Enabled = False
        KeyD.Enabled = False
        KeyE.Enabled = False
        KeyF.Enabled = False
        KeyMinus.Enabled = False
        KeyDecimal.Enabled = False
    End Sub

    ''' <summary>
    ''' Octal needs 0 to 7 only.
    ''' </summary>
    Private Sub EnableButtonPanelOctal()
        'All keys enabled except A-F, minus, decimal, 8 and 9
        Key0.Enabled = True
        Key1.Enabled = True
        Key2.Enabled = True
        Key3.Enabled = True
        Key4.Enabled = True
        Key5.Enabled = True
        Key6.Enabled = True
        Key7.Enabled = True
        Key8.Enabled = False
        Key9.Enabled = False
        KeyA.Enabled = False
        KeyB.Enabled = False
        KeyC.Enabled = False
        KeyD.Enabled = False
        KeyE.Enabled = False
        KeyF.Enabled = False
        KeyMinus.Enabled = False
        KeyDecimal.Enabled = False
    End Sub

    ''' <summary>
    ''' Hex needs all sixteen digits; E is enabled here as a digit, not an exponent.
    ''' </summary>
    Private Sub EnableButtonPanelHex()
        'All keys enabled, but minus and decimal.
        Key0.Enabled = True
        Key1.Enabled = True
        Key2.Enabled = True
        Key3.Enabled = True
        Key4.Enabled = True
        Key5.Enabled = True
        Key6.Enabled = True
        Key7.Enabled = True
        Key8.Enabled = True
        Key9.Enabled = True
        KeyA.Enabled = True
        KeyB.Enabled = True
        KeyC.Enabled = True
        KeyD.Enabled = True
        KeyE.Enabled = True
        KeyF.Enabled = True
        KeyMinus.Enabled = False
        KeyDecimal.Enabled = False
    End Sub

    ''' <summary>
    ''' Only digit, letter, point and minus keys are switched; Clear, Delete, Enter, Insert, Left
    ''' and Right are never disabled by these panels.
    ''' </summary>
    Private Sub ConfigureButtonPanel(ByVal NumberType As numTypes)
        Select Case NumberType
            Case WKeypad.numTypes.RealScientific, WKeypad.numTypes.RealEngineering
                Me.EnableButtonPanelReal()
            Case WKeypad.numTypes.RealFixed
                Me.EnableButtonPanelRealFixed()
            Case WKeypad.numTypes.ShortInteger, WKeypad.numTypes.Integer32, WKeypad.numTypes.LongInteger
                Me.EnableButtonPanelInt()
            Case WKeypad.numTypes.Binary
                Me.EnableButtonPanelBinary()
            Case WKeypad.numTypes.Octal
                Me.EnableButtonPanelOctal()
            Case WKeypad.numTypes.Hexadecimal
                Me.EnableButtonPanelHex()
        End Select
    End Sub

    ''' <summary>
    ''' Panels set before load are applied again here, and the caret starts in the text box so
    ''' typing goes there.
    ''' </summary>
    Private Sub WKeypad_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Configure the keys for the current numeric type
        Me.ConfigureButtonPanel(m_numType)
        'Focus on the m_ValueText text box
        m_ValueText.Focus()
    End Sub

    ''' <summary>
    ''' The digit, letter and minus keys share this handler and type their own caption, so each
    ''' button's Text must be exactly the character it enters.
    ''' </summary>
    Private Sub CharKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles KeyC.Click, KeyB.Click, KeyA.Click, Key9.Click, Key8.Click, Key7.Click, Key6.Click, Key5.Click, Key4.Click, Key3.Click, Key2.Click, Key1.Click, Key0.Click, KeyF.Click, KeyE.Click, KeyD.Click, KeyMinus.Click
        ' The caption is passed to SendKeys, so it must not contain SendKeys control characters
        ' such as + or braces.
        Dim key As String = CType(sender, Button).Text
        m_ValueText.Focus()
        Me.SendKey(key)
    End Sub

    ''' <summary>
    ''' The point key sends a literal "." rather than its caption.
    ''' </summary>
    Private Sub KeyDecimal_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles KeyDecimal.Click
        m_ValueText.Focus()
        Me.SendKey(".")
    End Sub

    ''' <summary>
    ''' Braced names make SendKeys move the caret; SendKey handles the same names directly when no
    ''' form is active.
    ''' </summary>
    Private Sub KeyLeft_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles KeyLeft.Click
        m_ValueText.Focus()
        Me.SendKey("{LEFT}")
    End Sub

    Private Sub KeyRight_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles KeyRight.Click
        m_ValueText.Focus()
        Me.SendKey("{RIGHT}")
    End Sub

    ''' <summary>
    ''' SendKeys types into the focused control of the active form. Under X without a window manager
    ''' no form is ever activated, so SendKeys has no target and the keys are lost; the key is then
    ''' applied to the text box here, through the same KeyPress filter and MaxLength.
    ''' </summary>
    Private Sub SendKey(ByVal key As String)
        If System.Windows.Forms.Form.ActiveForm IsNot Nothing Then
            System.Windows.Forms.SendKeys.Send(key)
        ElseIf key = "{LEFT}" Then
            ' Moves the caret one place left, stopping at 0, and clears any selection.
            m_ValueText.Select(Math.Max(0, m_ValueText.SelectionStart - 1), 0)
        ElseIf key = "{RIGHT}" Then
            ' Moves the caret one place right, stopping at the end of the text.
            m_ValueText.Select(Math.Min(m_ValueText.TextLength, m_ValueText.SelectionStart + 1), 0)
        ElseIf key = "{INS}" Then
            Me.ToggleInsertMode()
        Else
            ' Only the first character is used; the KeyPress filter then decides, and may
            ' upper-case it, exactly as for a typed key.
            Dim e As New KeyPressEventArgs(key(0))
            m_ValueText_KeyPress(m_ValueText, e)
            ' The insertion replaces the selection, so it is allowed if the text minus the
            ' selected part is under MaxLength: with MaxLength 5 and "12345" nothing is added
            ' unless some text is selected.
            If Not e.Handled AndAlso m_ValueText.TextLength - m_ValueText.SelectionLength < m_ValueText.MaxLength Then
                m_ValueText.SelectedText = e.KeyChar
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clear deletes from the caret to the end: "12345" with the caret at 2 becomes "12".
    ''' </summary>
    Private Sub KeyClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles KeyClear.Click
        Dim selectionStart As Integer = m_ValueText.SelectionStart
        ' Assigning Text resets the caret, so its position is restored on the next line.
        m_ValueText.Text = m_ValueText.Text.Substring(0, selectionStart)
        m_ValueText.SelectionStart = selectionStart
        m_ValueText.Focus()
    End Sub

    ''' <summary>
    ''' Deletes the one character after the caret, like the Delete key; at the end of the text
    ''' nothing changes.
    ''' </summary>
    Private Sub KeyDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles KeyDelete.Click
        Dim selectionStart As Integer = m_ValueText.SelectionStart
        If selectionStart < m_ValueText.Text.Length Then
            ' Assigning new text fires TextChanged, so the shortened text is validated and logged.
            m_ValueText.Text = m_ValueText.Text.Remove(selectionStart, 1)
            m_ValueText.SelectionStart = selectionStart
        End If
        m_ValueText.Focus()
    End Sub

    ''' <summary>
    ''' Goes through SendKey so the Insert key and the on-screen key toggle the same way.
    ''' </summary>
    Private Sub KeyInsert_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles KeyInsert.Click
        m_ValueText.Focus()
        Me.SendKey("{INS}")
    End Sub

    ''' <summary>
    ''' The on-screen Enter key follows the same path as pressing Return in the text box.
    ''' </summary>
    Private Sub KeyEnter_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles KeyEnter.Click
        Me.HandleReturnEvent()
    End Sub

    ''' <summary>
    ''' Setting e.Handled drops the key; anything not marked passes, and the pattern check in
    ''' ValidateNumber catches the rest. Control keys such as Backspace, and symbols such as "+",
    ''' are none of the three classes below, so they pass unfiltered.
    ''' </summary>
    Private Sub m_ValueText_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles m_ValueText.KeyPress
        '----------------------------------------------------------------------
        'Allow only valid keys to render a response.
        'Ignore other keystrokes
        '----------------------------------------------------------------------
        If Char.IsLetter(e.KeyChar) Then
            'Assume valid letters are A-F for Hexadecimal and "00000E+00000.00000" for Real
            Select Case m_numType
                Case numTypes.RealScientific, numTypes.RealEngineering
                    ' Only E or e is kept in scientific and engineering and is upper-cased to
                    ' match the real patterns.
                    If e.KeyChar <> "E" And e.KeyChar <> "e" Then
                        e.Handled = True
                    Else
                        e.KeyChar = Char.ToUpper(e.KeyChar)
                    End If
                Case numTypes.RealFixed
                    e.Handled = True
                Case numTypes.Hexadecimal
                    ' Letters are upper-cased before the A to F test, so "b" is entered as "B".
                    Dim kUpper As Char = Char.ToUpper(e.KeyChar)
                    If kUpper < "A" Or kUpper > "F" Then
                        'Letter is not between A and F
                        e.Handled = True
                    Else
                        e.KeyChar = kUpper
                    End If
                Case numTypes.ShortInteger, numTypes.Integer32, numTypes.LongInteger
                    e.Handled = True
                Case numTypes.Binary, numTypes.Octal
                    e.Handled = True
                Case Else
            End Select
        ElseIf Char.IsNumber(e.KeyChar) Then
            'Assume valid numbers are only 0-7 for Octals, 0-1 for Binaries
            Select Case m_numType
                ' Char.IsNumber also accepts digits from other scripts; only binary and octal
                ' narrow them here, and the patterns reject the rest.
                Case numTypes.Binary
                    If e.KeyChar <> "0" And e.KeyChar <> "1" Then
                        e.Handled = True
                    End If
                Case numTypes.Octal
                    If e.KeyChar < "0" Or e.KeyChar > "7" Then
                        e.Handled = True
                    End If
                Case Else
            End Select
        ElseIf Char.IsPunctuation(e.KeyChar) Then
            ' Only "." and "-" get through among punctuation; whether they fit the type is left to
            ' the pattern.
            If e.KeyChar <> "." And e.KeyChar <> "-" Then
                e.Handled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' A right-click on the keypad's own surface shows context help if the framework enables it.
    ''' </summary>
    Private Sub WKeypad_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseClick
        If e.Button = Windows.Forms.MouseButtons.Right AndAlso WidgetManagement.ShowContextHelpOnRightClick() Then
            Call WidgetSharedLibrary.ShowContextHelp(Me, WidgetName)
        End If
    End Sub

    ''' <summary>
    ''' Return is reported from KeyDown, before any KeyPress, and Insert toggles the insert flag and
    ''' the button style.
    ''' </summary>
    Private Sub m_ValueText_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles m_ValueText.KeyDown
        If e.KeyCode = Keys.Return Then
            Me.HandleReturnEvent()
        ElseIf e.KeyCode = Keys.Insert Then
            Me.ToggleInsertMode()
        ElseIf e.KeyCode = Keys.F1 AndAlso WidgetManagement.ShowContextHelpOnF1() Then
            Call WidgetSharedLibrary.ShowContextHelp(Me, WidgetName)
        End If
    End Sub

    ''' <summary>
    ''' Every change, typed or set by code, marks the box modified and logs Keystroke for valid text
    ''' or Invalid Number otherwise.
    ''' </summary>
    Private Sub m_ValueText_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_ValueText.TextChanged
        Me.Modified = True
        Select Case ValidateNumber()
            Case ValidateReturnTypes.ValidNumber
                If m_PassEvents Then
                    WidgetManagement.BPW_log_event(Me, EVENT_KEYSTROKE, "KEYSTROKE")
                End If
            Case ValidateReturnTypes.InvalidNumber
                If m_PassEvents Then
                    WidgetManagement.BPW_log_event(Me, EVENT_INVALID_NUMBER, "INVALID NUMBER")
                End If
        End Select
    End Sub

    Private Sub m_ValueText_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_ValueText.Leave
        ' Focus moved to one of the keypad's own keys. Mono raises Leave before the key is Focused,
        ' but after the keypad's ActiveControl has moved to it.
        If IsWKeypadFocused() OrElse Me.ActiveControl IsNot m_ValueText Then
            Exit Sub
        End If

        ' Done is logged only for valid text; invalid text logs Invalid Number instead.
        If CheckForDone Then
            Select Case ValidateNumber()
                Case ValidateReturnTypes.ValidNumber
                    If m_PassEvents Then
                        WidgetManagement.BPW_log_event(Me, EVENT_DONE, "DONE")
                    End If
                Case ValidateReturnTypes.InvalidNumber
                    If m_PassEvents Then
                        WidgetManagement.BPW_log_event(Me, EVENT_INVALID_NUMBER, "INVALID NUMBER")
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Leaving the keypad altogether is caught here too, so with CheckForDone both this and
    ''' m_ValueText_Leave can log for the same departure.
    ''' </summary>
    Private Sub WKeypad_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.LostFocus
        ' Focus handed on to the keypad's own text box or keys is not leaving the keypad.
        If CheckForDone AndAlso Not Me.ContainsFocus Then
            Select Case ValidateNumber()
                Case ValidateReturnTypes.ValidNumber
                    If m_PassEvents Then
                        WidgetManagement.BPW_log_event(Me, EVENT_DONE, "DONE")
                    End If
                Case ValidateReturnTypes.InvalidNumber
                    If m_PassEvents Then
                        WidgetManagement.BPW_log_event(Me, EVENT_INVALID_NUMBER, "INVALID NUMBER")
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Entering the keypad selects the whole text, so the first key typed replaces the old value.
    ''' </summary>
    Private Sub WKeypad_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Enter
        m_ValueText.SelectAll()
        m_ValueText.Focus()
    End Sub

    ''' <summary>
    ''' KeyData includes modifiers, so only a bare F1 on a key button shows help; Shift+F1 does not
    ''' match.
    ''' </summary>
    Private Sub On_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles KeyA.KeyDown, KeyB.KeyDown, KeyC.KeyDown, KeyD.KeyDown, Key7.KeyDown, Key8.KeyDown, Key9.KeyDown, KeyE.KeyDown, Key4.KeyDown, Key5.KeyDown, Key6.KeyDown, KeyF.KeyDown, Key1.KeyDown, Key2.KeyDown, Key3.KeyDown, KeyLeft.KeyDown, KeyMinus.KeyDown, Key0.KeyDown, KeyDecimal.KeyDown, KeyRight.KeyDown, KeyClear.KeyDown, KeyDelete.KeyDown, KeyEnter.KeyDown, KeyInsert.KeyDown
        ' deal with F1 Key
        If e.KeyData = Keys.F1 AndAlso WidgetManagement.ShowContextHelpOnF1() Then
            Call WidgetSharedLibrary.ShowContextHelp(Me, WidgetName)
        End If
    End Sub

    ''' <summary>
    ''' Right-click help for every key, the text box and the button table, raised on MouseUp.
    ''' </summary>
    Private Sub On_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles KeyA.MouseUp, KeyB.MouseUp, KeyC.MouseUp, KeyD.MouseUp, Key7.MouseUp, Key8.MouseUp, Key9.MouseUp, KeyE.MouseUp, Key4.MouseUp, Key5.MouseUp, Key6.MouseUp, KeyF.MouseUp, Key1.MouseUp, Key2.MouseUp, Key3.MouseUp, KeyLeft.MouseUp, KeyMinus.MouseUp, Key0.MouseUp, KeyDecimal.MouseUp, KeyRight.MouseUp, KeyClear.MouseUp, KeyDelete.MouseUp, KeyEnter.MouseUp, KeyInsert.MouseUp, m_ValueText.MouseUp, m_ButtonTable.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right AndAlso WidgetManagement.ShowContextHelpOnRightClick() Then
            Call WidgetSharedLibrary.ShowContextHelp(Me, WidgetName)
        End If
    End Sub

    ''' <summary>
    ''' Validates the text, logs Return or Invalid Number, then selects all so the next entry
    ''' replaces the value.
    ''' </summary>
    Private Sub HandleReturnEvent()
        Select Case ValidateNumber()
            Case ValidateReturnTypes.ValidNumber
                If m_PassEvents Then
                    WidgetManagement.BPW_log_event(Me, EVENT_RETURN, "RETURN")
                End If
            Case ValidateReturnTypes.InvalidNumber
                If m_PassEvents Then
                    WidgetManagement.BPW_log_event(Me, EVENT_INVALID_NUMBER, "INVALID NUMBER")
                End If
        End Select
        m_ValueText.Focus()
        m_ValueText.SelectAll()
    End Sub

    ''' <summary>
    ''' The flag and the button's look flip together, so Flat and Standard stay paired with the two
    ''' flag states as long as they started paired.
    ''' </summary>
    Private Sub ToggleInsertMode()
        m_InsertMode = Not m_InsertMode
        If KeyInsert.FlatStyle = Windows.Forms.FlatStyle.Flat Then
            KeyInsert.FlatStyle = Windows.Forms.FlatStyle.Standard
        Else
            KeyInsert.FlatStyle = Windows.Forms.FlatStyle.Flat
        End If
        m_ValueText.Focus()
    End Sub

    ''' <summary>
    ''' True if any of the 24 keypad buttons holds focus; the text box is deliberately left out,
    ''' since Leave uses this to tell a move onto a key from a move out of the keypad.
    ''' </summary>
    Private Function IsWKeypadFocused() As Boolean
        If Key0.Focused Then
            Return True
        ElseIf Key1.Focused Then
            Return True
        ElseIf Key2.Focused Then
            Return True
        ElseIf Key3.Focused Then
            Return True
        ElseIf Key4.Focused Then
            Return True
        ElseIf Key5.Focused Then
            Return True
        ElseIf Key6.Focused Then
            Return True
        ElseIf Key7.Focused Then
            Return True
        ElseIf Key8.Focused Then
            Return True
        ElseIf Key9.Focused Then
            Return True
        ElseIf KeyA.Focused Then
            Return True
        ElseIf KeyB.Focused Then
            Return True
        ElseIf KeyC.Focused Then
            Return True
        ElseIf KeyD.Focused Then
            Return True
        ElseIf KeyE.Focused Then
            Return True
        ElseIf KeyF.Focused Then
            Return True
        ElseIf KeyClear.Focused Then
            Return True
        ElseIf KeyDecimal.Focused Then
            Return True
        ElseIf KeyDelete.Focused Then
            Return True
        ElseIf KeyEnter.Focused Then
            Return True
        ElseIf KeyInsert.Focused Then
            Return True
        ElseIf KeyLeft.Focused Then
            Return True
        ElseIf KeyMinus.Focused Then
            Return True
        ElseIf KeyRight.Focused Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
