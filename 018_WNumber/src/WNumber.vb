Imports System.Text.RegularExpressions
Imports WidgetControl.WidgetSharedLibrary
Imports WidgetControl
Imports WidgetControl.WidgetManagement
Imports System.Linq
Imports System.Collections.Generic
Imports System.Drawing.Design
Imports System.ComponentModel

''' <summary>
''' A text box that accepts numbers in one of nine kinds (three real notations, three signed integer
''' sizes, and binary, octal and hex). The kind in m_numType decides several things: the pattern
''' that text must match, the allowed range, which keys are let through, and how SetText writes a
''' value back into the box. Value, NVALUE and SVALUE push a number in through SetText. Every text
''' change runs ValidateNumber, which parses the text into m_Number and logs a runtime event.
''' </summary>
<System.Drawing.ToolboxBitmap(GetType(System.Windows.Forms.NumericUpDown))> _
Public Class WNumber
    Inherits TextBox
    Implements IWidget
    Implements IGenericAttributes
    Implements IDialogAttributes
    Implements ICustomTypeDescriptor 'Include this for access the to FilterProperties

    ''' <summary>
    ''' The three real kinds come first on purpose. Tests such as "m_numType &lt;=
    ''' numTypes.RealFixed" in RealNotation, RealResolution and the key filter treat any value up to
    ''' RealFixed as "a real kind", so reordering these members changes those checks.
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

    ''' <summary>
    ''' ValidateNumber returns one of these values and also stores it in m_ErrorState, which the
    ''' ErrorState property reports.
    ''' </summary>
    Enum ValidateReturnTypes
        ValidNumber
        InvalidNumber
    End Enum

#Region "Widget interface"
    ''' <summary>
    ''' The order of steps matters. The regex fields must be filled before SetNumberFormat("REAL"),
    ''' because that call copies m_RegExRealScientific into m_RegExString. m_RealNotation is still
    ''' Nothing here, so REAL takes its fallback branch and picks scientific. The format templates
    ''' can come afterwards because nothing is rendered until SetText is first called.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        m_PassEvents = True
        ' FilterProperties compares each property descriptor name against this list exactly, and
        ' PropertyNames hands out the same list. A new public property stays hidden from
        ' GetProperties until its name is added here with matching case.
        VisibleProperties = New String() {"Background", "Border", "CheckForDone", "Closeable", "Columns", _
            "ErrorState", "Focus", "FONTS", "Format", "FormatLength", "Height", "HelpFile", "HelpTopic", _
            "Increment", "InsideHeight", "InsideWidth", "LastGoodValue", "Maximizable", "Maximum", _
            "MaximumLength", "Minimizable", "Minimum", "Modified", "Movable", "NVALUE", "Pen", _
            "RealNotation", "RealResolution", "Resizable", "RestoreScreen", "StackingOrder", "SVALUE", _
            "SystemMenu", "SystemMenuCount", "SystemMenuEvent", "TextLength", "Title", "UserData", _
            "Value", "Version", "Visible", "Width", "X", "Y"}
        ' The real patterns need a digit before and after any point and take only "E" or "E-" in
        ' the exponent; hex takes uppercase A-F only, as the keypress filter writes them.
        m_RegExRealScientific = "(^-?(\d+)(\.\d+)?(E-?\d+)?$)|(^$)"
        ' Engineering validates with the same pattern as scientific. The two notations differ only
        ' in the m_numType value they set.
        m_RegExRealEngineering = "(^-?(\d+)(\.\d+)?(E-?\d+)?$)|(^$)"
        m_RegExRealFixed = "(^-?\d+(\.\d+)?$)|(^$)"
        ' A lone "-" matches this pattern. Convert.ToInt16 or Convert.ToInt32 then throws on it
        ' inside ConvertToNumber, so half-typed text like "-" still ends as InvalidNumber.
        m_RegExInteger = "(^-?(\d+)?$)|(^$)"
        ' "(0|1)*" already matches empty text, so the "|(^$)" alternative adds nothing for binary.
        ' Empty text still fails later, when Convert throws on it.
        m_RegExBinary = "(^(0|1)*$)|(^$)"
        ' Hex text has no sign and no "0x" prefix. SetText upper-cases its own output, so that
        ' output always passes this pattern.
        m_RegExHexadecimal = "(^[\dABCDEF]+$)|(^$)"
        m_RegExOctal = "(^[01234567]*$)|(^$)"
        ' A fresh control starts as the REAL format leaves it: scientific pattern, full range.
        SetNumberFormat("REAL")
        ' SetText fills {0} with FormatLength (the width) and {1} with RealResolution. A custom
        ' exponent format is used for the real notations because the standard "E" one writes
        ' "E+003", which the real patterns refuse; it cannot take RealResolution as a digit count.
        ' Integers are zero-filled by "D" (SetText does not turn their padding into zeros).
        m_FormatRealScientific = "{{0,{0}:0.################E0}}"
        m_DefaultRealScientific = m_FormatRealScientific
        m_FormatRealEngineering = m_FormatRealScientific
        ' Worked example with FormatLength 8 and RealResolution 2: the template becomes
        ' "{0,8:F2}". The value 3.14159 gives "    3.14", which SetText turns into "00003.14".
        m_FormatRealFixed = "{{0,{0}:F{1}}}"
        ' The width goes into the "D" precision. SetText first clamps it to 6 for short integers
        ' (and to 11 for integers), so FormatLength 4 writes 42 as "0042", and FormatLength 0
        ' writes plain "42".
        m_FormatShortInteger = "{{0:D{0}}}"
        m_FormatInteger = "{{0:D{0}}}"
        ' For the three bases, SetText feeds in the digit string from Convert.ToString rather than
        ' the number. The alignment pads that string, and SetText then turns the padding into
        ' zeros. For example, FormatLength 8 and the value 5 give "101", then "     101", then
        ' "00000101".
        m_FormatBinary = "{{0,{0}}}"
        m_FormatOctal = "{{0,{0}}}"
        m_FormatHexadecimal = "{{0,{0}}}"
    End Sub

    ''' <summary>
    ''' Passing False stops KeyDown, LostFocus and TextChanged from calling BPW_log_event.
    ''' Validation and state updates still happen.
    ''' </summary>
    Public Sub New(ByVal DoEvents As Boolean)
        Me.New()
        m_PassEvents = DoEvents
    End Sub

    ''' <summary>
    ''' Initialize only sets the title; the number format keeps whatever the constructor chose.
    ''' </summary>
    Public Sub Initialize() Implements IWidget.Initialize
        Me.Title = "Number"
    End Sub

    ''' <summary>
    ''' FindForm gives Nothing while the control is not on a form. The Focus setter checks for that,
    ''' but InsideHeight and InsideWidth read ClientSize from the result directly.
    ''' </summary>
    Private ReadOnly Property ImmediateParentForm() As System.Windows.Forms.Form
        Get
            Return FindForm()
        End Get
    End Property

    Public Property ID() As Short Implements IWidget.ID
        Get
            Return m_ID
        End Get
        Set(ByVal value As Short)
            m_ID = value
        End Set
    End Property

    Public Property SysID() As Short Implements IWidget.SysID
        Get
            Return m_SysID
        End Get
        Set(ByVal value As Short)
            m_SysID = value
        End Set
    End Property

    ''' <summary>
    ''' Attribute get and set forward the name and the control to the shared library's by-name
    ''' lookup.
    ''' </summary>
    Public Property Attribute(ByVal name As String) As Object Implements IWidget.Attribute
        Get
            Return WidgetControl.WidgetSharedLibrary.Attribute(Me, name)
        End Get
        Set(ByVal value As Object)
            WidgetControl.WidgetSharedLibrary.Attribute(Me, name) = value
        End Set
    End Property

    Public ReadOnly Property AttributeType(ByVal name As String) As System.Type Implements IWidget.AttributeType
        Get
            Return WidgetControl.WidgetSharedLibrary.AttributeType(Me, name)
        End Get
    End Property

    Public ReadOnly Property HasAttribute(ByVal name As String) As Boolean Implements IWidget.HasAttribute
        Get
            Return WidgetControl.WidgetSharedLibrary.HasAttribute(Me, name)
        End Get
    End Property

    ''' <summary>
    ''' A shared flag that reads True for every instance.
    ''' </summary>
    Public Shared ReadOnly Property CreatesWindow() As Boolean
        Get
            Return True
        End Get
    End Property

    'Add to parent interface
    Public Function AddToParent(ByVal parent As Object) As Errors Implements IWidget.AddToParent
        ' Returns ParentWidgetDoesNotSupportChild for any argument, including Nothing; this widget
        ' holds no children.
        Return Errors.ParentWidgetDoesNotSupportChild
    End Function

    ''' <summary>
    ''' Returns the VisibleProperties array itself, not a copy. Changing an element through the
    ''' result also changes what FilterProperties lets through.
    ''' </summary>
    Public ReadOnly Property PropertyNames() As String() Implements IWidget.PropertyNames
        Get
            Return VisibleProperties
        End Get
    End Property

    ' Declaration of the custom properties shared between databases
    Dim m_ID As Short
    Dim m_SysID As Short
    Dim VisibleProperties As String()

    ' user data flag
    Dim m_helpFile As String
    Dim m_helpTopic As String
    Dim m_userData As String

    ''' <summary>
    ''' Version reports this constant.
    ''' </summary>
    Private Const m_Version As String = "10.0"

#End Region

#Region "Widget declarations"
    ''' <summary>
    ''' This is the current number kind. It is set by SetNumberFormat and by RealNotation, and it is
    ''' read by every parse, render, range check and key filter in the class.
    ''' </summary>
    Private m_numType As numTypes

    Private m_RegExRealScientific As String
    Private m_RegExRealEngineering As String
    Private m_RegExRealFixed As String
    Private m_RegExInteger As String
    Private m_RegExBinary As String
    Private m_RegExHexadecimal As String
    Private m_RegExOctal As String
    ''' <summary>
    ''' This is the active pattern that ValidateNumber tests text against. SetNumberFormat and
    ''' RealNotation both replace it, keeping it in step with m_numType.
    ''' </summary>
    Private m_RegExString As String

    Private m_DefaultRealScientific As String
    Private m_FormatRealScientific As String 'Hold the string used as a format argument REAL = "{0:E<x>}" 
    Private m_FormatRealEngineering As String
    Private m_FormatRealFixed As String
    Private m_FormatShortInteger As String
    Private m_FormatInteger As String
    Private m_FormatBinary As String
    Private m_FormatOctal As String
    Private m_FormatHexadecimal As String

    ''' <summary>
    ''' FormatLength and MaximumLength check new values against the real cap. SetText clamps the
    ''' padding width for the other kinds to their own caps: 6 for short, 11 for integer and long
    ''' integer, 32 for binary, 12 for octal and 8 for hex.
    ''' </summary>
    Private Const m_RealFormatLenMax As Integer = 328
    Private Const m_ShortFormatLenMax As Integer = 6
    Private Const m_IntFormatLenMax As Integer = 11
    Private Const m_LongFormatLenMax As Integer = 20
    Private Const m_BinaryFormatLenMax As Integer = 32
    Private Const m_OctalFormatLenMax As Integer = 12
    Private Const m_HexFormatLenMax As Integer = 8
#End Region

#Region "API declarations"
    Private m_PassEvents As Boolean 'Do we want to post runtime events?

    ''' <summary>
    ''' GetFormat reads this array by index when a database widget is given a format that is not a
    ''' plain name.
    ''' </summary>
    Private m_FORMAT As String()
    ''' <summary>
    ''' When True, LostFocus validates the text and logs DONE or INVALID NUMBER.
    ''' </summary>
    Private m_CheckForDone As Boolean
    ''' <summary>
    ''' This is the handle from WidgetCreateFont. The FONTS getter describes this handle, not
    ''' Me.Font.
    ''' </summary>
    Private m_hFont As IntPtr

    ''' <summary>
    ''' This padding width is substituted into the format templates by SetText.
    ''' </summary>
    Private m_FormatLength As Integer
    ''' <summary>
    ''' NearestIncrement snaps NVALUE to a multiple of this step whenever Increment is set.
    ''' </summary>
    Private m_Increment As Integer
    ''' <summary>
    ''' SetNumberFormat resets both bounds to the full range of the new kind. ConvertToNumber and
    ''' IsNumInMinMaxRange compare against them.
    ''' </summary>
    Private m_Maximum As Double
    Private m_MaximumLength As Integer
    Private m_Minimum As Double
    Private m_RealNotation As String
    Private m_RealResolution As Integer
    ''' <summary>
    ''' The Value setter and each successful ValidateNumber update this number, and LastGoodValue
    ''' reports it. Failed validation leaves the previous number in place.
    ''' </summary>
    Private m_LastGoodNumber As Double
    ''' <summary>
    ''' ValidateNumber writes the typed text and the parsed field for the current kind into this
    ''' structure. The Value setter replaces it as a whole.
    ''' </summary>
    Private m_Number As Number
    Private m_ErrorState As ValidateReturnTypes

    'Runtime events
    Private Const EVENT_DONE As Integer = 0
    Private Const EVENT_KEYSTROKE As Integer = 1
    Private Const EVENT_RETURN As Integer = 2
    Private Const EVENT_INVALID_NUMBER As Integer = 3

    Private m_ValidKeys As String 'Holds valid keys
    Private m_NotValid As Boolean
    Private nonNumberEntered As Boolean

#End Region

    ''' Filter the properties that will be shared between databases and available in mPower
    Private Function FilterProperties(ByVal pdc As PropertyDescriptorCollection) As PropertyDescriptorCollection
        ' The names are copied into a List so that Contains can be used per descriptor.
        Dim filterBrowsable As New List(Of String)

        For Each prop As String In VisibleProperties
            filterBrowsable.Add(prop)
        Next

        ' "New PropertyDescriptor(-1) {}" is a zero-length array, so the filtered collection
        ' starts empty and holds only the matches added below.
        Dim propsFiltered As New PropertyDescriptorCollection(New PropertyDescriptor(-1) {})
        ' Adding the properties in the list below will make them appear in existing databases and make them browsable in the mPower Properties tab.
        For Each pd As PropertyDescriptor In pdc
            ' The match is exact and case-sensitive. The result keeps the order of pdc, not the
            ' order of VisibleProperties.
            If filterBrowsable.Contains(pd.Name) Then
                propsFiltered.Add(pd)
            End If
        Next
        Return propsFiltered
    End Function

#Region " ICustomTypeDescriptor implementation"
    ''' <summary>
    ''' Each TypeDescriptor call passes True for noCustomTypeDesc, which makes it read the class
    ''' metadata directly instead of calling back into these members. Without it, GetProperties
    ''' would call itself without end.
    ''' </summary>
    Public Function GetAttributes() As System.ComponentModel.AttributeCollection Implements ICustomTypeDescriptor.GetAttributes
        Return TypeDescriptor.GetAttributes(Me, True)
    End Function

    Public Function GetClassName() As String Implements ICustomTypeDescriptor.GetClassName
        Return TypeDescriptor.GetClassName(Me, True)
    End Function

    Public Function GetComponentName() As String Implements ICustomTypeDescriptor.GetComponentName
        Return TypeDescriptor.GetComponentName(Me, True)
    End Function

    Public Function GetConverter() As System.ComponentModel.TypeConverter Implements ICustomTypeDescriptor.GetConverter
        Return TypeDescriptor.GetConverter(Me, True)
    End Function

    Public Function GetDefaultEvent() As System.ComponentModel.EventDescriptor Implements ICustomTypeDescriptor.GetDefaultEvent
        Return TypeDescriptor.GetDefaultEvent(Me, True)
    End Function

    Public Function GetDefaultProperty() As System.ComponentModel.PropertyDescriptor Implements ICustomTypeDescriptor.GetDefaultProperty
        Return TypeDescriptor.GetDefaultProperty(Me, True)
    End Function

    Public Function GetEditor(ByVal editorBaseType As System.Type) As Object Implements ICustomTypeDescriptor.GetEditor
        Return TypeDescriptor.GetEditor(Me, editorBaseType, True)
    End Function

    Public Function GetEvents(ByVal attributes() As System.Attribute) As System.ComponentModel.EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, attributes, True)
    End Function

    Public Function GetEvents() As System.ComponentModel.EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, True)
    End Function

    Public Function GetProperties(ByVal attributes() As System.Attribute) As System.ComponentModel.PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
        ' The attribute filter runs first and the name filter second, so a property must pass both
        ' to be shown.
        Return FilterProperties(TypeDescriptor.GetProperties(Me, attributes, True))
    End Function

    Public Function GetProperties() As System.ComponentModel.PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
        Return FilterProperties(TypeDescriptor.GetProperties(Me, True))
    End Function

    ''' <summary>
    ''' Every property belongs to this control itself, so the owner is always Me.
    ''' </summary>
    Public Function GetPropertyOwner(ByVal pd As System.ComponentModel.PropertyDescriptor) As Object Implements ICustomTypeDescriptor.GetPropertyOwner
        Return Me
    End Function
#End Region

#Region "User interface"
    Public Property Background() As System.Drawing.Color Implements IGenericAttributes.Background
        Get
            Return BackColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            BackColor = value
        End Set
    End Property

    ''' <summary>
    ''' Any style except None reads as True. Writing True always sets Fixed3D, so a FixedSingle
    ''' border that is read and written back becomes Fixed3D.
    ''' </summary>
    Public Property Border() As Boolean Implements IGenericAttributes.Border
        Get
            If BorderStyle = Windows.Forms.BorderStyle.None Then
                Return False
            End If
            Return True
        End Get

        Set(ByVal value As Boolean)
            If value = True Then
                BorderStyle = Windows.Forms.BorderStyle.Fixed3D
            Else
                BorderStyle = Windows.Forms.BorderStyle.None
            End If

        End Set
    End Property

    ''' <summary>
    ''' Shadows TextBox.Focus with a property. Reading it gives the control's own Focused state.
    ''' </summary>
    Public Shadows Property Focus() As Boolean Implements IGenericAttributes.Focus
        Get
            Return Focused
        End Get

        Set(ByVal Value As Boolean)
            ' Inside a ContainedForm the value, True or False, is handed to ApplicationFocus.
            Dim containedForm As ContainedForm = TryCast(Me.ImmediateParentForm, ContainedForm)
            If containedForm IsNot Nothing Then
                containedForm.ApplicationFocus = Value
            ElseIf Value = True AndAlso Me.ImmediateParentForm IsNot Nothing Then
                ' On any other form only True does something, and it focuses the form rather than
                ' this box. False, or having no form, changes nothing.
                Me.ImmediateParentForm.Focus()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Height, Width, X and Y all go through the shared library's dialog accessors instead of the
    ''' TextBox base members.
    ''' </summary>
    Public Shadows Property Height() As Integer Implements IGenericAttributes.Height
        Get
            Return WidgetControl.WidgetSharedLibrary.dialogHeight(Me)
        End Get
        Set(ByVal value As Integer)
            WidgetControl.WidgetSharedLibrary.dialogHeight(Me) = value
        End Set
    End Property

    Public Property HelpFile As String Implements IGenericAttributes.HelpFile
        Get
            Return m_helpFile
        End Get
        Set(ByVal value As String)
            m_helpFile = value
        End Set
    End Property

    Public Property HelpTopic As String Implements IGenericAttributes.HelpTopic
        Get
            Return m_helpTopic
        End Get
        Set(ByVal value As String)
            m_helpTopic = value
        End Set
    End Property

    ''' <summary>
    ''' For a level-0 widget the parent form's client height is reported instead of the box's own.
    ''' In that case the control must be on a form.
    ''' </summary>
    Public ReadOnly Property InsideHeight() As Integer Implements IGenericAttributes.InsideHeight
        Get
            Dim height As Integer = Me.ClientSize.Height()

            If WidgetControl.WidgetSharedLibrary.IsLevel0Widget(Me) = True Then
                height = Me.ImmediateParentForm.ClientSize.Height()
            End If

            Return height
        End Get
    End Property

    Public ReadOnly Property InsideWidth() As Integer Implements IGenericAttributes.InsideWidth
        Get
            Dim width As Integer = Me.ClientSize.Width()

            If WidgetControl.WidgetSharedLibrary.IsLevel0Widget(Me) = True Then
                width = Me.ImmediateParentForm.ClientSize.Width()
            End If

            Return width
        End Get
    End Property

    ''' <summary>
    ''' Always reads False; the setter ignores the value.
    ''' </summary>
    Public Property RestoreScreen() As Boolean Implements IGenericAttributes.RestoreScreen
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' Reports the control's index in the parent's Controls collection, where index 0 is drawn in
    ''' front. With no parent the getter reaches End Get and returns the Integer default of 0.
    ''' </summary>
    Public Property StackingOrder() As Integer Implements IGenericAttributes.StackingOrder
        Get
            If Me.Parent IsNot Nothing AndAlso Me.Parent.Controls IsNot Nothing Then
                Return Me.Parent.Controls.IndexOf(Me)
            End If
        End Get
        Set(ByVal value As Integer)
            ' The setter needs a parent. SetChildIndex moves this control to the given position
            ' and shifts the others.
            Me.Parent.Controls.SetChildIndex(Me, value)
        End Set
    End Property

    Public Property UserData As String Implements IGenericAttributes.UserData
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
    ''' The getter gives MyBase.Visible, which also reads False while a parent is hidden. The setter
    ''' goes through the shared library.
    ''' </summary>
    Public Shadows Property Visible() As Boolean Implements IGenericAttributes.Visible
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal Value As Boolean)
            WidgetControl.WidgetSharedLibrary.Visible(Me) = Value
        End Set
    End Property

    Public Shadows Property Width() As Integer Implements IGenericAttributes.Width
        Get
            Return WidgetControl.WidgetSharedLibrary.dialogWidth(Me)
        End Get
        Set(ByVal value As Integer)
            WidgetControl.WidgetSharedLibrary.dialogWidth(Me) = value
        End Set
    End Property

    Public Property X() As Integer Implements IGenericAttributes.X
        Get
            Return WidgetControl.WidgetSharedLibrary.dialogX(Me)
        End Get
        Set(ByVal value As Integer)
            WidgetControl.WidgetSharedLibrary.dialogX(Me) = value
        End Set
    End Property

    Public Property Y() As Integer Implements IGenericAttributes.Y
        Get
            Return WidgetControl.WidgetSharedLibrary.dialogY(Me)
        End Get
        Set(ByVal value As Integer)
            WidgetControl.WidgetSharedLibrary.dialogY(Me) = value
        End Set
    End Property

#End Region

#Region "API interface"
    ''' <summary>
    ''' The dialog attributes from here to Title are thin pass-throughs to the shared library, keyed
    ''' by this control.
    ''' </summary>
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

    ''' <summary>
    ''' S_SYS_MENU reads only the first menu entry, or an empty string when there is none.
    ''' </summary>
    Public Property S_SYS_MENU() As String Implements IDialogAttributes.S_SYS_MENU
        Get
            If Me.SystemMenu.Length = 0 Then
                Return String.Empty
            End If

            Return Me.SystemMenu(0)
        End Get
        Set(ByVal value As String)
            ' Writing replaces the whole menu with a one-entry array. For example, a menu of
            ' {"A","B"} set to "C" becomes {"C"}.
            Dim menuList As New List(Of String)
            menuList.Add(value)

            Me.SystemMenu = menuList.ToArray()
        End Set
    End Property

    Public Property A_SYS_MENU() As String() Implements IDialogAttributes.A_SYS_MENU
        Get
            Return Me.SystemMenu()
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
            Return WidgetControl.WidgetSharedLibrary.dialogTitle(Me)
        End Get
        Set(ByVal value As String)
            WidgetControl.WidgetSharedLibrary.dialogTitle(Me) = value
        End Set
    End Property

    ''' <summary>
    ''' This is also the topic key passed to ShowContextHelp by the F1 and right-click handlers.
    ''' </summary>
    Public Shared ReadOnly Property WidgetName() As String
        Get
            Return "Number"
        End Get
    End Property

    Public Property CheckForDone() As Boolean
        Get
            Return m_CheckForDone
        End Get
        Set(ByVal value As Boolean)
            m_CheckForDone = value
        End Set
    End Property

    ''' <summary>
    ''' Columns is the width in character cells, taken as MyBase.Width divided by FontWidth. CInt
    ''' rounds half to even, so a width of 100 with a font width of 8 gives 12.5, which reads as 12.
    ''' </summary>
    Public Overloads Property Columns() As Integer
        Get
            Return CInt(MyBase.Width / CustomDrawing.FontWidth(Me, Me.Font))
        End Get
        Set(ByVal value As Integer)
            ' Writing multiplies by the same font width, so 10 columns at width 8 sets the dialog
            ' width to 80.
            WidgetControl.WidgetSharedLibrary.dialogWidth(Me) = value * CustomDrawing.FontWidth(Me, Me.Font)
        End Set
    End Property

    Public Property Closeable() As Boolean
        Get
            Return WidgetControl.WidgetSharedLibrary.Closable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetControl.WidgetSharedLibrary.Closable(Me) = value
        End Set
    End Property

    ''' <summary>
    ''' A font spec string is turned into a Font plus its handle. The getter rebuilds the spec from
    ''' the stored handle.
    ''' </summary>
    Public Property FONTS() As String
        Get
            Return WidgetControl.WidgetManagement.WidgetGetFontSpec(m_hFont)
        End Get
        Set(ByVal Value As String)
            Dim ctl_font As Font
            Dim hFont As IntPtr
            ' WidgetCreateFont fills hFont through its ByRef argument. That handle is kept so the
            ' getter can describe the font.
            ctl_font = WidgetControl.WidgetManagement.WidgetCreateFont(Value, hFont)
            Me.Font = ctl_font
            m_hFont = hFont
        End Set
    End Property

    ''' <summary>
    ''' Any failure, whether an out-of-range index or an unset array, returns an empty string, which
    ''' SetNumberFormat then rejects.
    ''' </summary>
    Public Function GetFormat(ByVal index As Integer) As String
        Try
            Return m_FORMAT(index)
        Catch ex As System.Exception
            Return String.Empty
        End Try
    End Function

    Public Property Format() As String
        Get
            ' All three real kinds read back as "REAL"; the notation is read through RealNotation
            ' instead.
            Select Case m_numType
                Case numTypes.ShortInteger
                    Return "SHORT INTEGER"
                Case numTypes.Integer32
                    Return "INTEGER"
                Case numTypes.LongInteger
                    Return "LONG INTEGER"
                Case numTypes.Binary
                    Return "BINARY"
                Case numTypes.Octal
                    Return "OCTAL"
                Case numTypes.Hexadecimal
                    Return "HEX"
                Case numTypes.RealScientific, numTypes.RealEngineering, numTypes.RealFixed
                    Return "REAL"
                Case Else
                    Return String.Empty
            End Select
        End Get

        Set(ByVal value As String)

            ' The current text is read while the old kind is still active, so the number carries
            ' over. For example, "255" under INTEGER re-renders as "FF" after switching to HEX.
            Dim oldNbr As Double = ConvertCurrentTextToDouble()
            Dim res As Boolean = SetNumberFormat(value)
            If res = False Then
                ' When a database widget gets a value that is not a plain format name, that value
                ' is taken as an index into m_FORMAT.
                If Me.SysID > 0 Then
                    'this is a database widget
                    Dim idx As Integer
                    Dim formatvalue As String = String.Empty
                    idx = -1
                    ' TryParse writes 0 into idx when it fails, so non-numeric text looks up entry
                    ' 0 of the table.
                    If Integer.TryParse(value, idx) = False Then
                        formatvalue = String.Empty
                    End If
                    ' The looked-up entry must itself be a plain format name such as "HEX", or the
                    ' error below is reported.
                    formatvalue = GetFormat(idx)

                    res = SetNumberFormat(formatvalue)
                    If res = False Then
                        Report_Error(Errors.InvalidValue)
                        Exit Property
                    End If
                Else
                    Report_Error(Errors.InvalidValue)
                    Exit Property
                End If
            End If
            ' The old number is re-rendered under the new kind. If it does not fit, SetText
            ' reports the error and writes zero. For example, 100000 switched to SHORT INTEGER
            ' fails CShort and the box shows "0".
            SetText(oldNbr)
        End Set
    End Property

    ''' <summary>
    ''' The names match exactly and are case-sensitive. An unknown name returns False and changes
    ''' nothing. A known name replaces the pattern and the kind, and resets Maximum and Minimum to
    ''' the new kind's full range, discarding any bounds set earlier.
    ''' </summary>
    Private Function SetNumberFormat(ByVal value As String) As Boolean
        Dim ret As Boolean = True
        Dim formatvalue As String = value
        Select Case formatvalue
            Case "REAL"
                ' REAL chooses its notation from m_RealNotation. Nothing or an unknown notation
                ' falls back to scientific.
                If m_RealNotation = "SCIENTIFIC" Then
                    m_RegExString = m_RegExRealScientific
                    m_numType = numTypes.RealScientific
                ElseIf m_RealNotation = "ENGINEERING" Then
                    m_RegExString = m_RegExRealEngineering
                    m_numType = numTypes.RealEngineering
                ElseIf m_RealNotation = "FIXED" Then
                    m_RegExString = m_RegExRealFixed
                    m_numType = numTypes.RealFixed
                Else
                    m_RegExString = m_RegExRealScientific
                    m_numType = numTypes.RealScientific
                End If
                m_Maximum = Double.MaxValue
                m_Minimum = Double.MinValue
            Case "SHORT INTEGER"
                m_RegExString = m_RegExInteger
                m_numType = numTypes.ShortInteger
                ' Short integers get -32768 to 32767.
                m_Maximum = Short.MaxValue
                m_Minimum = Short.MinValue
            Case "INTEGER"
                m_RegExString = m_RegExInteger
                m_numType = numTypes.Integer32
                m_Maximum = Int32.MaxValue
                m_Minimum = Int32.MinValue
            Case "LONG INTEGER"
                m_RegExString = m_RegExInteger
                m_numType = numTypes.LongInteger
                m_Maximum = Int32.MaxValue  'should be int 64, but VB int 32 each new integer is generated by adding to the previous value.
                m_Minimum = Int32.MinValue 'should be int 64, but VB int 32 each new integer is generated by adding to the previous value.
            Case "BINARY"
                m_RegExString = m_RegExBinary
                m_numType = numTypes.Binary
                ' Binary, octal and hex all get 0 to 4294967295, matching the unsigned 32-bit
                ' parse in ConvertToNumber.
                m_Maximum = UInt32.MaxValue
                m_Minimum = UInt32.MinValue
            Case "OCTAL"
                m_RegExString = m_RegExOctal
                m_numType = numTypes.Octal
                m_Maximum = UInt32.MaxValue
                m_Minimum = UInt32.MinValue
            Case "HEX"
                m_RegExString = m_RegExHexadecimal
                m_numType = numTypes.Hexadecimal
                m_Maximum = UInt32.MaxValue
                m_Minimum = UInt32.MinValue
            Case Else
                ret = False
        End Select

        Return ret
    End Function

    ''' <summary>
    ''' Changing the width re-renders the current number. Only the real kinds use the full value;
    ''' SetText clamps the other kinds to their caps.
    ''' </summary>
    Public Property FormatLength() As Integer
        Get
            Return m_FormatLength
        End Get
        Set(ByVal Value As Integer)
            If Value < 0 Or Value > m_RealFormatLenMax Then
                Report_Error(Errors.InvalidValue)
            End If
            ' The value is stored even after an error has been reported for it.
            m_FormatLength = Value
            Dim oldNbr As Double = ConvertCurrentTextToDouble()
            SetText(oldNbr)
        End Set
    End Property

    Public Property Increment() As Integer
        Get
            Return m_Increment
        End Get
        Set(ByVal Value As Integer)
            ' The current value is snapped to the nearest multiple of the new step and written
            ' back through NVALUE. That write is range-checked and re-renders the box.
            m_Increment = Value
            Dim oldVal As Double = Me.NVALUE()

            ' With step 5, a value of 17 becomes 15 and a value of 18 becomes 20.
            Dim newVal As Double = NearestIncrement(oldVal, Value)
            Me.NVALUE() = newVal
        End Set
    End Property

    ''' <summary>
    ''' IEEERemainder gives value minus incr times the nearest whole quotient, so the remainder lies
    ''' within plus or minus incr/2. Removing it lands on the nearest multiple. Exact halves are
    ''' sent away from IEEE's even choice: 15 with step 10 gives remainder -5, and the else branch
    ''' yields 10; 25 gives remainder 5 and yields 30.
    ''' </summary>
    Private Function NearestIncrement(ByVal value As Double, ByVal incr As Double) As Double
        Dim result As Double = value
        Dim remainder As Double = System.Math.IEEERemainder(value, incr)
        Dim absremainder As Double = Math.Abs(remainder)

        ' A zero step (where the remainder is NaN), a negative step, or a value already on a
        ' multiple fails this test and is returned unchanged.
        If (incr <> 0) And (remainder <> 0) And (absremainder < incr) Then
            ' is remainder closer to zero or +/- incr ?
            If (2.0 * absremainder < incr) Then
                result -= remainder
            Else
                ' A remainder that is not less than half the step moves the value on to the next
                ' multiple in its own direction.
                If (remainder < 0) Then
                    result += (-incr - remainder)
                Else
                    result += (incr - remainder)
                End If
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' A new maximum must lie strictly above the current minimum and within the kind's ceiling. For
    ''' example, under SHORT INTEGER 40000 is rejected and 100 is kept.
    ''' </summary>
    Public Property Maximum() As Double
        Get
            Return m_Maximum
        End Get
        Set(ByVal Value As Double)
            Dim res As Boolean = IsNumInMaxRange(Value)
            If res = True Then
                m_Maximum = Value
            Else
                Report_Error(Errors.InvalidValue)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The test is strict against the minimum, so the maximum can never equal it.
    ''' </summary>
    Private Function IsNumInMaxRange(ByVal Num As Double) As Boolean
        Select Case m_numType
            Case numTypes.ShortInteger
                If (Num > m_Minimum And Num <= Short.MaxValue) Then Return True
            Case numTypes.Integer32
                If (Num > m_Minimum And Num <= Integer.MaxValue) Then Return True
            Case numTypes.LongInteger
                'Note Long should be Int64, but integers in VB are Int32, so use Int32 max val because value is created by adding consecutively to the previous value
                If (Num > m_Minimum And Num <= Integer.MaxValue) Then Return True
            Case numTypes.Binary
                If (Num > m_Minimum And Num <= UInt32.MaxValue) Then Return True
            Case numTypes.Octal
                If (Num > m_Minimum And Num <= UInt32.MaxValue) Then Return True
            Case numTypes.Hexadecimal
                If (Num > m_Minimum And Num <= UInt32.MaxValue) Then Return True
            Case numTypes.RealScientific, numTypes.RealEngineering, numTypes.RealFixed
                If (Num > m_Minimum And Num <= Double.MaxValue) Then Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Sets the box's MaxLength, which caps how many characters the user can type. Text written by
    ''' SetText is not cut by it.
    ''' </summary>
    Public Property MaximumLength() As Integer
        Get
            Return m_MaximumLength
        End Get
        Set(ByVal Value As Integer)
            If Value < 0 Or Value > m_RealFormatLenMax Then
                Report_Error(Errors.InvalidValue)
            End If
            m_MaximumLength = Value
            MyBase.MaxLength = Value
        End Set
    End Property

    ''' <summary>
    ''' A new minimum must be at or above the kind's floor and strictly below the current maximum.
    ''' For example, under BINARY -1 is rejected.
    ''' </summary>
    Public Property Minimum() As Double
        Get
            Return m_Minimum
        End Get
        Set(ByVal Value As Double)
            Dim res As Boolean = IsNumInMinRange(Value)
            If res = True Then
                m_Minimum = Value
            Else
                Report_Error(Errors.InvalidValue)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The mirror of IsNumInMaxRange: inclusive at the kind's floor and strict against m_Maximum.
    ''' </summary>
    Private Function IsNumInMinRange(ByVal Num As Double) As Boolean
        Select Case m_numType
            Case numTypes.ShortInteger
                If (Num >= Short.MinValue And Num < m_Maximum) Then Return True
            Case numTypes.Integer32
                If (Num >= Integer.MinValue And Num < m_Maximum) Then Return True
            Case numTypes.LongInteger
                'Note Long should be Int64, but integers in VB are Int32, so use Int32 min val because value is created by adding consecutively to the previous value
                If (Num >= Integer.MinValue And Num < m_Maximum) Then Return True
            Case numTypes.Binary
                If (Num >= UInt32.MinValue And Num < m_Maximum) Then Return True
            Case numTypes.Octal
                If (Num >= UInt32.MinValue And Num < m_Maximum) Then Return True
            Case numTypes.Hexadecimal
                If (Num >= UInt32.MinValue And Num < m_Maximum) Then Return True
            Case numTypes.RealScientific, numTypes.RealEngineering, numTypes.RealFixed
                If (Num >= Double.MinValue And Num < m_Maximum) Then Return True
        End Select
        Return False
    End Function

    Public Overloads Property Modified() As Boolean
        Get
            Return MyBase.Modified
        End Get
        Set(ByVal value As Boolean)
            MyBase.Modified = value
        End Set
    End Property

    Public Overloads Property Pen() As System.Drawing.Color
        Get
            Return Me.ForeColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            Me.ForeColor = value
        End Set
    End Property

    ''' <summary>
    ''' The notation is stored even when the current kind is not real, and SetNumberFormat picks it
    ''' up on a later switch to "REAL".
    ''' </summary>
    Public Property RealNotation() As String
        Get
            Return m_RealNotation
        End Get
        Set(ByVal Value As String)
            m_RealNotation = Value
            ' Only a real kind is switched and re-rendered here. Unlike SetNumberFormat, the
            ' Maximum and Minimum bounds are left as they were.
            If m_numType <= numTypes.RealFixed Then
                ' The text is read under the old notation before switching. For example,
                ' "00001.2345E3" becomes "00001234.50" after switching to FIXED with width 11 and
                ' resolution 2.
                Dim oldNbr As Double = ConvertCurrentTextToDouble()

                Select Case Value
                    Case "SCIENTIFIC"
                        m_RegExString = m_RegExRealScientific
                        m_numType = numTypes.RealScientific
                    Case "ENGINEERING"
                        m_RegExString = m_RegExRealEngineering
                        m_numType = numTypes.RealEngineering
                    Case "FIXED"
                        m_RegExString = m_RegExRealFixed
                        m_numType = numTypes.RealFixed
                    ' An unknown notation reports an error and keeps the current kind, but the
                    ' value is already stored, so a later "REAL" falls back to scientific.
                    Case Else
                        Report_Error(Errors.InvalidValue)
                End Select

                SetText(oldNbr)
            End If
        End Set
    End Property

    ''' <summary>
    ''' RealResolution is the digit count for the FIXED "F" format, and the key filter also uses it
    ''' to cap how many digits can be typed after the point.
    ''' </summary>
    Public Property RealResolution() As Integer
        Get
            Return m_RealResolution
        End Get
        Set(ByVal Value As Integer)
            ' Values from 0 to 16 are accepted; anything else is reported and not stored.
            If Value < 0 Or Value > 16 Then
                Report_Error(Errors.InvalidValue)
            Else
                m_RealResolution = Value
                ' Integer and base kinds ignore the resolution, so they are not re-rendered.
                If m_numType <= numTypes.RealFixed Then
                    Dim oldNbr As Double = ConvertCurrentTextToDouble()
                    SetText(oldNbr)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' ConvertCurrentTextToDouble reads this length to skip parsing when the box is empty.
    ''' </summary>
    Public Overrides ReadOnly Property TextLength() As Integer
        Get
            Return MyBase.TextLength
        End Get
    End Property

    ''' <summary>
    ''' Setting the value renders the number into the box. When the text changes, TextChanged runs
    ''' ValidateNumber, which rewrites m_Number from the rendered text.
    ''' </summary>
    Public Property Value() As Number
        Get
            Return m_Number
        End Get
        Set(ByVal Value As Number)
            m_Number = Value
            Dim newNbr As Double = ConvertNumberToDouble(m_Number)
            ' SetText turns the number into text for the current kind, rounding integers half to
            ' even. For example, 2.5 under INTEGER becomes "2".
            SetText(newNbr)
            ' This runs after SetText, so it overrides whatever ValidateNumber recorded during the
            ' TextChanged event.
            m_LastGoodNumber = newNbr
        End Set
    End Property

    ''' <summary>
    ''' The getter picks the Number field by the current kind, not by t, so it relies on
    ''' ValidateNumber having filled that field for the same kind. Reals return d directly.
    ''' </summary>
    Public Property NVALUE() As Double
        Get
            Dim tempNbr As Double = 0
            Select Case m_numType
                Case numTypes.RealScientific, numTypes.RealEngineering, numTypes.RealFixed
                    Return Value.d
                Case numTypes.ShortInteger
                    tempNbr = Value.i16
                Case numTypes.Integer32
                    tempNbr = Value.i32
                Case numTypes.LongInteger
                    ' LONG INTEGER reads i32 because ConvertToNumber parses that kind with ToInt32
                    ' into i32.
                    tempNbr = Value.i32
                Case numTypes.Binary, numTypes.Octal, numTypes.Hexadecimal
                    tempNbr = Value.i64
            End Select
            Return tempNbr
        End Get
        Set(ByVal Value As Double)
            ' The last error is cleared first, so a non-success error found after building the
            ' Number can only come from that construction. In that case the property exits with
            ' the box untouched.
            WidgetControl.WidgetManagement.ClearLastError()
            Dim ObjectToConvert As New Number(Value)
            If WidgetControl.WidgetManagement.GetLastError() <> Errors.Success Then
                Exit Property
            End If
            'Check if it is in range, scientific notation can have many digits.
            If Not (IsNumInMinMaxRange(ObjectToConvert.d)) Then
                ' The range test uses the inclusive m_Minimum and m_Maximum, so a number equal to
                ' either bound is accepted.
                Report_Error(Errors.InvalidValue)
                Exit Property
            End If
            ' Assigning through Value renders the text and sets the last good number.
            Me.Value() = ObjectToConvert
        End Set
    End Property

    ''' <summary>
    ''' ValidateNumber copies the box text into s on every pass, valid or not. The getter therefore
    ''' returns the raw text of the last validation, or an empty string.
    ''' </summary>
    Public Property SVALUE() As String
        Get
            ' A Number that has never been validated has no string, so it reads as empty rather
            ' than Nothing.
            If Value.s Is Nothing Then
                Return String.Empty
            End If
            Return Value.s
        End Get
        Set(ByVal Value As String)
            ' Same path as the NVALUE setter, but the Number is built from a string.
            WidgetControl.WidgetManagement.ClearLastError()
            Dim ObjectToConvert As New Number(Value)
            If WidgetControl.WidgetManagement.GetLastError() <> Errors.Success Then
                Exit Property
            End If
            'Check if it is in range, scientific notation can have many digits.
            If Not (IsNumInMinMaxRange(ObjectToConvert.d)) Then
                Report_Error(Errors.InvalidValue)
                Exit Property
            End If
            Me.Value() = ObjectToConvert
        End Set
    End Property

    ''' <summary>
    ''' Each read builds a fresh Number from m_LastGoodNumber, so changing the result does not touch
    ''' the stored value.
    ''' </summary>
    Public ReadOnly Property LastGoodValue() As Number
        Get
            Return New Number(m_LastGoodNumber)
        End Get
    End Property

    Public ReadOnly Property ErrorState() As ValidateReturnTypes
        Get
            Return m_ErrorState
        End Get
    End Property

    'Note that you will have lost some resolution with this function
    Private Sub SetText(ByVal dNum As Decimal)
        ' Mirrors the Double overload branch for branch. CShort, CInt and CLng round a Decimal
        ' half to even in the same way.
        Dim formatstr As String = ""
        Select Case m_numType
            Case numTypes.RealScientific
                formatstr = String.Format(m_FormatRealScientific, m_FormatLength, m_RealResolution)
                Me.Text = String.Format(formatstr, dNum).Replace(" "C, "0"C)
            Case numTypes.RealEngineering
                formatstr = String.Format(m_FormatRealEngineering, m_FormatLength, m_RealResolution)
                Me.Text = String.Format(formatstr, dNum).Replace(" "C, "0"C)
            Case numTypes.RealFixed
                formatstr = String.Format(m_FormatRealFixed, m_FormatLength, m_RealResolution)
                Me.Text = String.Format(formatstr, dNum).Replace(" "C, "0"C)

            Case numTypes.ShortInteger
                formatstr = String.Format(m_FormatShortInteger, Math.Min(m_ShortFormatLenMax, m_FormatLength))
                Dim tNum As Int16 = 0
                Try
                    tNum = CShort(dNum)
                Catch ex As Exception
                    Report_Error(Errors.InvalidValue)
                End Try
                Me.Text = String.Format(formatstr, tNum)

            Case numTypes.Integer32, numTypes.LongInteger
                formatstr = String.Format(m_FormatInteger, Math.Min(m_IntFormatLenMax, m_FormatLength))
                Dim tNum As Integer = 0
                Try
                    tNum = CInt(dNum)
                Catch ex As Exception
                    Report_Error(Errors.InvalidValue)
                End Try

                Me.Text = String.Format(formatstr, tNum)

            Case numTypes.Binary
                formatstr = String.Format(m_FormatBinary, Math.Min(m_BinaryFormatLenMax, m_FormatLength))
                Dim tNum As Long = 0
                Try
                    tNum = CLng(dNum)
                Catch ex As Exception
                    Report_Error(Errors.InvalidValue)
                End Try
                Me.Text = String.Format(formatstr, Convert.ToString(tNum, 2)).Replace(" "C, "0"C)

            Case numTypes.Octal
                formatstr = String.Format(m_FormatOctal, Math.Min(m_OctalFormatLenMax, m_FormatLength))
                Dim tNum As Long = 0
                Try
                    tNum = CLng(dNum)
                Catch ex As Exception
                    Report_Error(Errors.InvalidValue)
                End Try
                Me.Text = String.Format(formatstr, Convert.ToString(tNum, 8)).Replace(" "C, "0"C)

            Case numTypes.Hexadecimal
                formatstr = String.Format(m_FormatHexadecimal, Math.Min(m_HexFormatLenMax, m_FormatLength))
                Dim tNum As Long = 0
                Try
                    tNum = CLng(dNum)
                Catch ex As Exception
                    Report_Error(Errors.InvalidValue)
                End Try
                Me.Text = String.Format(formatstr, Convert.ToString(tNum, 16)).ToUpper().Replace(" "C, "0"C)
            Case Else
                Report_Error(Errors.InvalidValue)
        End Select
    End Sub

    'Note that you will have lost some resolution with this function
    Private Sub SetText(ByVal dNum As Double)
        ' Fills the chosen template with the width and resolution, formats the number, and writes
        ' it to Text. Writing Text raises TextChanged, so each render is validated and may log a
        ' KEYSTROKE event.
        Dim formatstr As String = ""
        Select Case m_numType
            Case numTypes.RealScientific
                ' The space-to-zero swap comes after alignment, so the padding becomes leading
                ' zeros.
                formatstr = String.Format(m_FormatRealScientific, m_FormatLength, m_RealResolution)
                Me.Text = String.Format(formatstr, dNum).Replace(" "C, "0"C)
            Case numTypes.RealEngineering
                formatstr = String.Format(m_FormatRealEngineering, m_FormatLength, m_RealResolution)
                Me.Text = String.Format(formatstr, dNum).Replace(" "C, "0"C)
            Case numTypes.RealFixed
                formatstr = String.Format(m_FormatRealFixed, m_FormatLength, m_RealResolution)
                Me.Text = String.Format(formatstr, dNum).Replace(" "C, "0"C)

            Case numTypes.ShortInteger
                ' The width is clamped to 6, so FormatLength 20 still writes a short integer as at
                ' most six "D" digits.
                formatstr = String.Format(m_FormatShortInteger, Math.Min(m_ShortFormatLenMax, m_FormatLength))
                Dim tNum As Int16 = 0
                Try
                    ' If the number does not fit a Short, the error is reported and tNum keeps 0,
                    ' so the box shows zero. For example, 40000 gives "0".
                    tNum = CShort(dNum)
                Catch ex As Exception
                    Report_Error(Errors.InvalidValue)
                End Try
                Me.Text = String.Format(formatstr, tNum)

            Case numTypes.Integer32, numTypes.LongInteger
                ' Integer and long integer share this branch and the 11-character clamp, and both
                ' convert through CInt.
                formatstr = String.Format(m_FormatInteger, Math.Min(m_IntFormatLenMax, m_FormatLength))
                Dim tNum As Integer = 0
                Try
                    ' An overflow beyond the Int32 range reports the error and renders zero.
                    tNum = CInt(dNum)
                Catch ex As Exception
                    Report_Error(Errors.InvalidValue)
                End Try

                Me.Text = String.Format(formatstr, tNum)

            Case numTypes.Binary
                ' The value is converted to Long first, and Convert.ToString writes it in base 2.
                ' The padding only widens the string and never cuts it.
                formatstr = String.Format(m_FormatBinary, Math.Min(m_BinaryFormatLenMax, m_FormatLength))
                Dim tNum As Long = 0
                Try
                    tNum = CLng(dNum)
                Catch ex As Exception
                    Report_Error(Errors.InvalidValue)
                End Try
                ' Binary output has no letters, so only the padding needs swapping.
                Me.Text = String.Format(formatstr, Convert.ToString(tNum, 2)).Replace(" "C, "0"C)

            Case numTypes.Octal
                formatstr = String.Format(m_FormatOctal, Math.Min(m_OctalFormatLenMax, m_FormatLength))
                Dim tNum As Long = 0
                Try
                    tNum = CLng(dNum)
                Catch ex As Exception
                    Report_Error(Errors.InvalidValue)
                End Try
                Me.Text = String.Format(formatstr, Convert.ToString(tNum, 8)).Replace(" "C, "0"C)

            Case numTypes.Hexadecimal
                formatstr = String.Format(m_FormatHexadecimal, Math.Min(m_HexFormatLenMax, m_FormatLength))
                Dim tNum As Long = 0
                Try
                    tNum = CLng(dNum)
                Catch ex As Exception
                    Report_Error(Errors.InvalidValue)
                End Try
                ' Convert.ToString writes hex in lowercase, but the hex pattern takes only A-F.
                ' ToUpper keeps rendered text valid; for example, 255 gives "ff", which becomes
                ' "FF".
                Me.Text = String.Format(formatstr, Convert.ToString(tNum, 16)).ToUpper().Replace(" "C, "0"C)
            Case Else
                Report_Error(Errors.InvalidValue)
        End Select
    End Sub

    ''' <summary>
    ''' Runs on every text change, on Return, and on LostFocus when CheckForDone is set. The pattern
    ''' is tested first, and then ConvertToNumber parses the text and checks its range.
    ''' </summary>
    Public Function ValidateNumber() As ValidateReturnTypes
        ' The text is recorded before any check, so SVALUE shows invalid text as well.
        m_Number.s = Me.Text
        ' Text that fails the pattern is rejected without parsing. The last good number stays as
        ' it was.
        If Not Regex.IsMatch(Me.Text, m_RegExString) Then
            ' Test to make sure that you can create a valid number that meets the format prerequisites.
            m_ErrorState = ValidateReturnTypes.InvalidNumber
            Return ValidateReturnTypes.InvalidNumber
        Else
            Try
                ' Empty text passes every pattern, but each Convert call throws on it, so an
                ' emptied box ends as InvalidNumber.
                ConvertToNumber()
                ' Only a parse that succeeded and is in range reaches this line, so
                ' m_LastGoodNumber never holds an out-of-range value.
                m_LastGoodNumber = ConvertNumberToDouble(m_Number)
                m_ErrorState = ValidateReturnTypes.ValidNumber
                Return ValidateReturnTypes.ValidNumber
            Catch ex As OverflowException
                m_ErrorState = ValidateReturnTypes.InvalidNumber
                Return ValidateReturnTypes.InvalidNumber
            Catch ex As System.Exception
                m_ErrorState = ValidateReturnTypes.InvalidNumber
                Return ValidateReturnTypes.InvalidNumber
            End Try
        End If
    End Function

    ' Many conversions can be used here, this is a basic version.  ConversionObject Classes can be used for validation and conversion, but they are typically much slower
    ' than the inbuilt functions of Convert within the system, I have chosen to do minimal range checking at this point.
    Private Sub ConvertToNumber()
        ' Parses Me.Text for the current kind into the matching Number field, tags t with the
        ' type, and throws OverflowException when the result falls outside m_Minimum to m_Maximum.
        Select Case m_numType
            Case numTypes.RealScientific, numTypes.RealEngineering, numTypes.RealFixed
                m_Number.d = Convert.ToDouble(Me.Text)
                m_Number.t = GetType(Double)
                ' Reals and short integers check their range here and return early. The other
                ' kinds fall through to the shared check after the Select.
                If m_Number.d < m_Minimum Or m_Number.d > m_Maximum Then Throw New OverflowException()
                Return
            Case numTypes.ShortInteger
                m_Number.i16 = Convert.ToInt16(Me.Text)
                m_Number.t = GetType(Short)
                If m_Number.i16 < m_Minimum Or m_Number.i16 > m_Maximum Then Throw New OverflowException()
                Return
            ' Long integer parses with ToInt32, so text beyond the Int32 range throws
            ' OverflowException.
            Case numTypes.Integer32, numTypes.LongInteger
                m_Number.i32 = Convert.ToInt32(Me.Text)
                m_Number.t = GetType(Integer)
            ' Binary, octal and hex are unsigned 32-bit values, held in the Long field.
            Case numTypes.Binary
                ' ToUInt32 with a base limits the text to 32 bits. For example, the hex text
                ' "FFFFFFFF" gives 4294967295, while nine hex digits overflow.
                m_Number.i64 = Convert.ToUInt32(Me.Text, 2)
                m_Number.t = GetType(Long)
            Case numTypes.Octal
                m_Number.i64 = Convert.ToUInt32(Me.Text, 8)
                m_Number.t = GetType(Long)
            Case numTypes.Hexadecimal
                m_Number.i64 = Convert.ToUInt32(Me.Text, 16)
                m_Number.t = GetType(Long)
        End Select
        ' The shared check covers the integer and base kinds. For example, with Maximum 100 the
        ' integer text "150" throws.
        Dim converted As Double = ConvertNumberToDouble(m_Number)
        If converted < m_Minimum Or converted > m_Maximum Then Throw New OverflowException()
    End Sub

    ''' <summary>
    ''' Reads the box as a number under the current kind, giving 0 for empty or unparsable text.
    ''' Format, FormatLength, RealNotation and RealResolution call it before changing the kind or
    ''' layout so the value survives the re-render.
    ''' </summary>
    Private Function ConvertCurrentTextToDouble() As Double
        Dim retVal As Double = 0

        ' The empty-text check skips the Convert calls that would throw on "".
        If TextLength > 0 Then
            Try
                ' Integer and base parses go through a Long, so an unsigned value up to 4294967295
                ' converts to Double without a sign change.
                Dim temp As Long = 0
                Select Case m_numType
                    Case numTypes.ShortInteger
                        temp = Convert.ToInt16(Me.Text)
                        retVal = temp
                    Case numTypes.Integer32, numTypes.LongInteger
                        temp = Convert.ToInt32(Me.Text)
                        retVal = temp
                    Case numTypes.Binary
                        temp = Convert.ToUInt32(Me.Text, 2)
                        retVal = temp
                    Case numTypes.Octal
                        temp = Convert.ToUInt32(Me.Text, 8)
                        retVal = temp
                    Case numTypes.Hexadecimal
                        temp = Convert.ToUInt32(Me.Text, 16)
                        retVal = temp
                    Case numTypes.RealScientific, numTypes.RealEngineering, numTypes.RealFixed
                        retVal = Convert.ToDouble(Me.Text)
                End Select
            Catch ex As System.Exception
                ' Any parse failure yields 0, and the caller then re-renders 0.
                retVal = 0
            End Try
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Converts a Number to Double by comparing t against each type and reading the matching field.
    ''' String-tagged numbers are parsed.
    ''' </summary>
    Private Function ConvertNumberToDouble(ByVal number As Number) As Double
        Dim convertedNumber As Double = 0
        Try
            ' A t that matches none of these types, or a string that fails to parse, leaves the
            ' result at 0.
            If number.t Is GetType(Double) Then
                convertedNumber = number.d
            ElseIf number.t Is GetType(Single) Then
                convertedNumber = number.n
            ElseIf number.t Is GetType(Short) Then
                convertedNumber = number.i16
            ElseIf number.t Is GetType(Integer) Then
                convertedNumber = number.i32
            ElseIf number.t Is GetType(Long) Then
                convertedNumber = number.i64
            ElseIf number.t Is GetType(String) Then
                convertedNumber = Convert.ToDouble(number.s)
            End If
        Catch ex As System.Exception

        End Try
        Return convertedNumber
    End Function

    ''' <summary>
    ''' Inclusive at both ends. The Maximum and Minimum setters, by contrast, keep the two bounds
    ''' strictly apart.
    ''' </summary>
    Public Function IsNumInMinMaxRange(ByVal Num As Double) As Boolean
        If Num >= m_Minimum And Num <= m_Maximum Then Return True
        Return False
    End Function

    ''' <summary>
    ''' When docked to fill, the height is increased by the parent's title bar height through the
    ''' shadowed Height, which writes dialogHeight.
    ''' </summary>
    Private Sub WNumber_DockChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.DockChanged
        If Me.Dock = DockStyle.Fill Then
            Me.Height = MyBase.Height + WidgetControl.WidgetSharedLibrary.GetTitlebarHeight(Me.Parent)
        End If
    End Sub

    ''' <summary>
    ''' Filters keystrokes before they reach the text; setting Handled drops the key. Characters
    ''' that are neither letters, numbers nor punctuation, such as Backspace or "+", pass through
    ''' untouched, and the pattern then judges the result.
    ''' </summary>
    Private Sub WNumber_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles MyBase.KeyPress
        ' Only scientific and engineering take a letter, "E", and hex takes A-F. Both are
        ' upper-cased so the text matches their patterns.
        If Char.IsLetter(e.KeyChar) = True Then
            Select Case m_numType
                ' A lower-case "e" is rewritten as "E", because the real patterns accept only the
                ' capital letter.
                Case numTypes.RealScientific, numTypes.RealEngineering 'Check for E or e. These are the only permitted letters
                    If e.KeyChar <> "E" And e.KeyChar <> "e" Then
                        e.Handled = True
                    Else
                        e.KeyChar = Char.ToUpper(e.KeyChar)
                    End If
                Case numTypes.RealFixed
                    e.Handled = True
                ' Hex letters outside A-F, such as "g", are dropped, and accepted ones become
                ' upper case.
                Case numTypes.Hexadecimal 'Convert the letter to uppercase
                    Dim char1 As Char = Char.ToUpper(e.KeyChar)
                    If char1 < "A" Or char1 > "F" Then
                        e.Handled = True
                    Else
                        e.KeyChar = char1
                    End If
                ' Integer kinds take no letters at all.
                Case numTypes.ShortInteger, numTypes.Integer32, numTypes.LongInteger
                    e.Handled = True
                Case numTypes.Binary, numTypes.Octal
                    e.Handled = True
                Case Else
            End Select
        ElseIf Char.IsNumber(e.KeyChar) Then
            ' Binary takes only 0 and 1, and octal takes only 0 to 7; other kinds take every
            ' character that Char.IsNumber accepts.
            Select Case m_numType
                Case numTypes.Binary
                    If e.KeyChar <> "0" And e.KeyChar <> "1" Then e.Handled = True
                Case numTypes.Octal
                    If e.KeyChar < "0" Or e.KeyChar > "7" Then e.Handled = True
                Case Else
            End Select
            'Add characters if you need more symbols for your own internal reasons.
        ElseIf Char.IsPunctuation(e.KeyChar) Then
            ' Only "." and "-" get through, for every kind. For example, "-" typed into a hex box
            ' gets through here, and the text then fails the pattern.
            If (e.KeyChar <> ".") And (e.KeyChar <> "-") Then e.Handled = True
        End If

        ' For real kinds, a digit typed after the point is refused once the digits between the
        ' point and the "E" (or the end of the text) reach RealResolution.
        If (e.Handled = False) AndAlso (Char.IsNumber(e.KeyChar) = True) AndAlso (m_numType <= numTypes.RealFixed) Then
            ' Check for maximum significant digits allowed for a real number.
            Dim index As Integer = MyBase.Text().IndexOf("."c)
            ' With no point in the text, digits are never capped.
            If (index >= 0) Then
                index = index + 1

                ' The count stops at the first "E", so exponent digits are never capped.
                Dim eindex As Integer = MyBase.Text().IndexOf("E"c)
                If (eindex = -1) Then
                    eindex = MyBase.Text().Length
                End If

                ' For example, with text "3.14", index becomes 2 and eindex 4, so there are 2
                ' digits after the point.
                Dim sigdigOutOfIndex As Integer = eindex - index

                ' Only a caret inside that span is checked. With RealResolution 2 and the caret at
                ' 4, the "3.14" example refuses the digit, but a caret at 0 still lets digits go
                ' in front of the point.
                If (Me.SelectionStart >= index) And (Me.SelectionStart <= eindex) Then
                    ' Are we within the range of the sig dig specified by the designer? If we are, keep on going then.
                    If sigdigOutOfIndex >= m_RealResolution Then
                        ' If the number of digits are at the max range of the widget, stop the key event.
                        e.Handled = True
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Return validates the whole text and logs RETURN or INVALID NUMBER. F1 opens context help
    ''' when the global setting allows it.
    ''' </summary>
    Private Sub WNumber_KeyDown(ByVal sender As Object, ByVal e As Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = System.Windows.Forms.Keys.[Return] Then
            ' Selecting all first means the next keystroke replaces the number just confirmed.
            Me.SelectAll()
            Select Case Me.ValidateNumber()
                Case ValidateReturnTypes.ValidNumber
                    If m_PassEvents = True Then
                        WidgetControl.WidgetManagement.BPW_log_event(Me, EVENT_RETURN, "RETURN")
                    End If

                Case ValidateReturnTypes.InvalidNumber
                    If m_PassEvents = True Then
                        WidgetControl.WidgetManagement.BPW_log_event(Me, EVENT_INVALID_NUMBER, "INVALID NUMBER")
                    End If
            End Select
        ElseIf e.KeyCode = Keys.F1 Then
            ' The global flag is checked first, so F1 does nothing when help on F1 is turned off.
            If WidgetControl.WidgetManagement.ShowContextHelpOnF1() = True Then
                WidgetControl.WidgetSharedLibrary.ShowContextHelp(Me, WidgetName())
            End If
        End If
    End Sub

    ''' <summary>
    ''' A right click opens the same context help as F1, gated by its own global flag.
    ''' </summary>
    Private Sub WNumber_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            If WidgetControl.WidgetManagement.ShowContextHelpOnRightClick() = True Then
                WidgetControl.WidgetSharedLibrary.ShowContextHelp(Me, WidgetName())
            End If
        End If
    End Sub

    ''' <summary>
    ''' Validation on focus loss happens only when CheckForDone is set; otherwise leaving the box
    ''' logs nothing.
    ''' </summary>
    Private Sub WNumber_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.LostFocus
        ' A valid number logs DONE, and invalid text logs INVALID NUMBER, using the same checks as
        ' Return.
        If CheckForDone Then
            Select Case Me.ValidateNumber()
                Case ValidateReturnTypes.ValidNumber
                    If m_PassEvents = True Then
                        WidgetControl.WidgetManagement.BPW_log_event(Me, EVENT_DONE, "DONE")
                    End If
                Case ValidateReturnTypes.InvalidNumber
                    If m_PassEvents = True Then
                        WidgetControl.WidgetManagement.BPW_log_event(Me, EVENT_INVALID_NUMBER, "INVALID NUMBER")
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Every change, including text written by SetText during a Format or Value change, is
    ''' validated here. Valid text logs KEYSTROKE and invalid text logs INVALID NUMBER, so m_Number
    ''' and ErrorState always follow the current text.
    ''' </summary>
    Private Sub WNumber_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.TextChanged
        ' The result also updates ErrorState and, when valid, the last good number, even with
        ' m_PassEvents off.
        Select Case Me.ValidateNumber()
            Case ValidateReturnTypes.ValidNumber
                If m_PassEvents = True Then
                    WidgetControl.WidgetManagement.BPW_log_event(Me, EVENT_KEYSTROKE, "KEYSTROKE")
                End If
            Case ValidateReturnTypes.InvalidNumber
                If m_PassEvents = True Then
                    WidgetControl.WidgetManagement.BPW_log_event(Me, EVENT_INVALID_NUMBER, "INVALID NUMBER")
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Handles both Enter and GotFocus, so tabbing or clicking into the box selects all of it and
    ''' typing replaces the whole number.
    ''' </summary>
    Private Sub WNumber_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Enter, MyBase.GotFocus
        Me.SelectAll()
    End Sub

#End Region

End Class
