' Wraps the Windows Forms combo box as a scriptable widget that exposes each named attribute as a
' property, such as colours, size, title, items, selection and menu entries. Many of these
' properties forward to WidgetSharedLibrary, so sizing, titles and dialog flags are handled the
' same way as for other widgets. The ICustomTypeDescriptor methods pass straight to
' TypeDescriptor, except GetProperties, which runs its result through FilterProperties so only the
' names in VisibleProperties are listed. Initialize must run after construction because it turns
' on owner drawing, which is what lets WCombo_DrawItem paint the list in ListBackground and
' ListPen. The key, selection and mouse handlers log KEYSTROKE, RETURN and SELECTION events
' through WidgetManagement unless event passing was switched off, and they open context help on F1
' or right-click.
#Region "Imports"

Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports WidgetControl

#End Region

#Region "Namespace WCombo"

#Region "Class WCombo"

''' <summary>
''' The standard ComboBox icon is reused as this control's toolbox bitmap in the designer.
''' </summary>
<ToolboxBitmap(GetType(ComboBox))> _
Public Class WCombo
    Inherits Windows.Forms.ComboBox
    Implements ICustomTypeDescriptor
    Implements IWidget
    Implements IGenericAttributes
    Implements IDialogAttributes

    '.: Local Members -------------------------------------------------------------------=
    Private m_PassEvents As Boolean = True
#Region "WidgetName Local Members"
    ''' <summary>
    ''' Widget identifier held as Int16 because the IWidget ID property is declared with that type.
    ''' </summary>
    Private m_ID As Short = 0
    ''' <summary>
    ''' System identifier stored the same way as m_ID and exposed through SysID.
    ''' </summary>
    Private m_SysID As Short = 0
    ''' <summary>
    ''' Whitelist used by FilterProperties. A property descriptor is shown only when its Name
    ''' exactly matches an entry here, so a new attribute stays hidden from property listings until
    ''' its name is added. PropertyNames returns this same array instance.
    ''' </summary>
    Private VisibleProperties() As String = {"Background", "Border", "Closeable", "Columns", _
        "DropDownButton", "Editable", "Font", "Height", "HelpFile", "HelpTopic", _
        "InsideHeight", "InsideWidth", "ItemCount", "Items", "ListBackground", _
        "ListPen", "Maximizable", "Minimizable", "Movable", "Pen", "Resizable", _
        "RestoreScreen", "Rows", "Scrollbar", "Selection", "Sensitive", _
        "ShowList", "StackingOrder", "SystemMenu", "SystemMenuCount", "SystemMenuEvent", "TabStop", _
        "Text", "Title", "UserData", "Version", "Visible", "Width", "X", "Y", "Location", "Size"}
    ''' <summary>
    ''' Written only by the Border setter and read in WndProc. When it is False, the border area is
    ''' painted over after each WM_PAINT.
    ''' </summary>
    Private m_border As Boolean = True
    Private m_helpFile As String
    Private m_helpTopic As String
    Private m_userData As String
#End Region
    ''' <summary>
    ''' Constant returned unchanged by the Version property.
    ''' </summary>
    Private Const m_Version As String = "10.0"
    ''' <summary>
    ''' Decides whether a drop-down style means DropDown, which has an editable text box, or
    ''' DropDownList, which has none. Both the Editable and DropDownButton setters read it.
    ''' </summary>
    Private m_editable As Boolean = True
    ''' <summary>
    ''' Font handle that WidgetCreateFont fills in when FONTS is set. The FONTS getter turns it back
    ''' into a specification string.
    ''' </summary>
    Private m_hFont As IntPtr
    ''' <summary>
    ''' Captured once from the base colours when the object is built. A later change to Background
    ''' does not update it, and it is used only for unselected items in WCombo_DrawItem.
    ''' </summary>
    Private m_listBackground As Color = MyBase.BackColor
    Private m_listPen As Color = MyBase.ForeColor
    Private m_scrollbar As Boolean = True

    '.: Win32 API Declarations ----------------------------------------------------------=
    Private Const SB_VERT As Integer = 1
    ''' <summary>
    ''' The field order and types must match the native COMBOBOXINFO layout, because GetComboBoxInfo
    ''' writes into this structure by reference.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure ComboBoxInfo
        Public cbSize As Int32
        Public rcItem As RECT
        Public rcButton As RECT
        Public stateButton As Int32
        Public hwndCombo As IntPtr
        Public hwndEdit As IntPtr
        Public hwndList As IntPtr
    End Structure

    ''' <summary>
    ''' Four 32-bit edges, in sequential layout so the structure can be embedded in ComboBoxInfo for
    ''' marshalling.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure RECT
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure

    ''' <summary>
    ''' Fills a ComboBoxInfo with the handles of the combo's edit and list windows. It returns False
    ''' on failure, and WCombo_DropDown then does nothing.
    ''' </summary>
    <DllImport("user32.dll")> _
    Public Shared Function GetComboBoxInfo(ByVal hWnd As IntPtr, ByRef pcbi As ComboBoxInfo) As Boolean
    End Function

    ''' <summary>
    ''' Shows or hides one scroll bar of a window. WCombo_DropDown calls it on the list window with
    ''' SB_VERT, which selects the vertical bar.
    ''' </summary>
    <DllImport("user32.dll")> _
    Public Shared Function ShowScrollBar(ByVal hwnd As IntPtr, ByVal wBar As Integer, <MarshalAs(UnmanagedType.Bool)> ByVal bshow As Boolean) As Boolean
    End Function

    '.: Events --------------------------------------------------------------------------=
    Public Const SELECTION_EVENT As Integer = 0
    ''' <summary>
    ''' Event codes passed to BPW_log_event together with a matching name string: 0 for SELECTION, 1
    ''' for KEYSTROKE and 2 for RETURN.
    ''' </summary>
    Public Const KEYSTROKE_EVENT As Integer = 1
    Public Const RETURN_EVENT As Integer = 2

#Region "Class Interface Constructors -----------------------------------------------------------------"

    ''' <summary>
    ''' Leaves m_PassEvents at True, so key and selection events are logged.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Passing False here stops the KeyPress, KeyUp and SelectedValueChanged handlers from logging
    ''' events. F1 and right-click help still work.
    ''' </summary>
    Public Sub New(ByVal DoEvents As Boolean)
        MyBase.New()
        m_PassEvents = DoEvents
    End Sub

#End Region ' Class Interface Constructors

#Region "Custom Window Class Definition"

    ''' <summary>
    ''' The window style is read only when the handle is created. Changing Scrollbar afterwards does
    ''' not recreate the window, so on an existing control only WCombo_DropDown applies the new
    ''' setting.
    ''' </summary>
    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            ' Starts from the base parameters so that the combo style bits chosen by DropDownStyle
            ' are kept. Only the vertical scroll bit is cleared.
            Dim cp As CreateParams = MyBase.CreateParams

            'This code provide support for activating or hiding the serollbar on a sinple/dropdownlist combobox (non-editable combobox).
            'For drop-down combo boxes the default behavior is to always display the scroll bar regardless of the Windows OS version
            If Not Me.Scrollbar Then cp.Style = (cp.Style And Not &H200000)          'WS_VSCROLL 

            Return cp
        End Get
    End Property

#End Region

#Region "Class Interface Private Members --------------------------------------------------------"

    ''' <summary>
    ''' The constructors do not set owner drawing. Until this runs, DrawItem is not raised and
    ''' ListBackground and ListPen have no visible effect. Rows is set last: its setter multiplies
    ''' by ItemHeight, so 5 rows at an item height of 15 gives a drop-down height of 75.
    ''' </summary>
    Public Sub Initialize() Implements WidgetControl.IWidget.Initialize
        Me.DrawMode = DrawMode.OwnerDrawFixed
        Me.DoubleBuffered = True
        Me.FlatStyle = FlatStyle.Standard
        Me.Title = "Combo"
        Me.Columns = 10
        Me.Rows = 5
    End Sub

    ' Form that contains this widget.
    Private ReadOnly Property ImmediateParentForm() As Form
        Get
            ' Walks up the parent chain to the hosting form. It can be Nothing while the control
            ' is not yet placed on a form.
            Return FindForm()
        End Get
    End Property

#End Region

#Region "Attribute Interface for IWidget Members--------------------------------------------------------"

    '.: ID Member -----------------------------------------------------------------------=
    Public Property ID() As Int16 Implements WidgetControl.IWidget.ID
        Get
            Return m_ID
        End Get
        Set(ByVal value As Int16)
            m_ID = value
        End Set
    End Property

    '.: SysID Shared Member -------------------------------------------------------------=
    Public Property SysID() As Int16 Implements WidgetControl.IWidget.SysId
        Get
            Return m_SysID
        End Get
        Set(ByVal value As Int16)
            m_SysID = value
        End Set
    End Property

    '.: Attribute Shared Member ---------------------------------------------------------=
    Public Property Attribute(ByVal name As String) As Object Implements WidgetControl.IWidget.Attribute
        Get
            ' Looks up and assigns the attribute by name through the shared library, so this class
            ' holds no name-to-property table of its own.
            Return WidgetControl.WidgetSharedLibrary.Attribute(Me, name)
        End Get
        Set(ByVal value As Object)
            WidgetControl.WidgetSharedLibrary.Attribute(Me, name) = value
        End Set
    End Property

    '.: AttributeType Shared Member -----------------------------------------------------=
    Public ReadOnly Property AttributeType(ByVal name As String) As System.Type Implements WidgetControl.IWidget.AttributeType
        Get
            Return WidgetControl.WidgetSharedLibrary.AttributeType(Me, name)
        End Get
    End Property

    '.: HasAttribute Shared Member ------------------------------------------------------=
    Public ReadOnly Property HasAttribute(ByVal name As String) As Boolean Implements WidgetControl.IWidget.HasAttribute
        Get
            Return WidgetControl.WidgetSharedLibrary.HasAttribute(Me, name)
        End Get
    End Property

    '.: PropertyNames Member ------------------------------------------------------------=
    Public ReadOnly Property PropertyNames As String() Implements WidgetControl.IWidget.PropertyNames
        Get
            ' Returns the same array that FilterProperties reads, so any write into the returned
            ' array also changes which properties are listed.
            Return VisibleProperties
        End Get
    End Property


#End Region ' Interface Attribute Members.

#Region "Methods for IWidget Members"

    '.: CreatesWindow Shared Member -----------------------------------------------------=
    Public Shared ReadOnly Property CreatesWindow() As Boolean
        Get
            ' Tells the widget framework that this widget has a window of its own.
            Return True
        End Get
    End Property

    '.: AddToParent Shared Method -------------------------------------------------------=
    Public Function AddToParent(ByVal parent As Object) As WidgetControl.Errors Implements WidgetControl.IWidget.AddToParent
        ' This function currently not used except for standardization
        Return Errors.ParentWidgetDoesNotSupportChild
    End Function

    '.: WidgetName Shared Property ------------------------------------------------------=
    Public Shared ReadOnly Property WidgetName() As String
        Get
            ' Name passed to ShowContextHelp by the F1 and right-click handlers to choose the help
            ' entry.
            Return "Combo"
        End Get
    End Property

#End Region

#Region "Methods for Interface GenericAttribute"

    ''' <summary>
    ''' Copies the whitelist into a List so Contains can be used, then keeps the matching
    ''' descriptors in the order the incoming collection gives them. For example, of BackColor, Text
    ''' and Tag, only Text is kept, because only "Text" is on the list.
    ''' </summary>
    Private Function FilterProperties(ByVal pdc As System.ComponentModel.PropertyDescriptorCollection) As System.ComponentModel.PropertyDescriptorCollection
        Dim theList As New Generic.List(Of String)
        For Each s As String In Me.VisibleProperties
            theList.Add(s)
        Next
        ' Starts from an empty array so that only the descriptors that pass the filter are added.
        Dim newPDC As New PropertyDescriptorCollection(New PropertyDescriptor() {})
        For Each pd As PropertyDescriptor In pdc
            If theList.Contains(pd.Name) Then
                newPDC.Add(pd)
            End If
        Next
        Return newPDC
    End Function

#End Region ' Methods for Interface GenericAttributes


#Region "Interface ICustomTypeDescriptor member functions"

    Public Function GetAttributes() As System.ComponentModel.AttributeCollection Implements ICustomTypeDescriptor.GetAttributes
        ' Each of these methods passes True as the noCustomTypeDesc argument. That makes
        ' TypeDescriptor use reflection instead of calling back into this class, which would
        ' otherwise recurse.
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

    Public Overloads Function GetEvents(ByVal attributes() As System.Attribute) As System.ComponentModel.EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, attributes, True)
    End Function

    Public Overloads Function GetEvents() As System.ComponentModel.EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, True)
    End Function

    Public Overloads Function GetProperties(ByVal attributes() As System.Attribute) As System.ComponentModel.PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
        ' The same filter is applied as in the overload without attributes, so attribute-based
        ' queries also see only whitelisted properties.
        Return FilterProperties(TypeDescriptor.GetProperties(Me, attributes, True))
    End Function

    Public Overloads Function GetProperties() As System.ComponentModel.PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
        Return FilterProperties(TypeDescriptor.GetProperties(Me, True))
    End Function

    ''' <summary>
    ''' Every descriptor belongs to this control itself; no property is delegated to another object.
    ''' </summary>
    Public Function GetPropertyOwner(ByVal pd As System.ComponentModel.PropertyDescriptor) As Object Implements ICustomTypeDescriptor.GetPropertyOwner
        Return Me
    End Function

#End Region ' Interface ICustomTypeDescriptor member functions.

#Region "Attributes Interface for IGenericAttributes Members"

    '.: Background Member ---------------------------------------------------------------=
    Public Property Background() As System.Drawing.Color Implements WidgetControl.IGenericAttributes.Background
        Get
            ' Background and Pen map onto the colours of the combo's own face. The dropped list
            ' uses ListBackground and ListPen instead.
            Return MyBase.BackColor
        End Get
        Set(ByVal value As Color)
            MyBase.BackColor = value
        End Set
    End Property

    '.: Border Member -------------------------------------------------------------------=
    Public Property Border() As Boolean Implements WidgetControl.IGenericAttributes.Border
        Get
            ' The value is read back from FlatStyle, not from m_border. Setting FlatStyle directly
            ' therefore changes what Border reports, but not what WndProc paints.
            Return FlatStyle = FlatStyle.Standard
        End Get
        Set(ByVal value As Boolean)
            ' m_border drives the extra border overdraw in WndProc, and FlatStyle changes the
            ' native look. Both are updated so the two stay in step.
            m_border = value
            If value = True Then
                Me.FlatStyle = FlatStyle.Standard
            Else
                Me.FlatStyle = FlatStyle.Flat
            End If
        End Set
    End Property

    '.: Focus Clash Member --------------------------------------------------------------=
    Public Property Focus() As Boolean Implements WidgetControl.IGenericAttributes.Focus
        Get
            Return MyBase.Focused
        End Get
        Set(ByVal value As Boolean)
            ' On a ContainedForm, focus is set through its ApplicationFocus flag. Otherwise True
            ' focuses the hosting form rather than the combo, and False does nothing.
            Dim containedForm As WidgetControl.ContainedForm = TryCast(Me.ImmediateParentForm, WidgetControl.ContainedForm)
            If Not containedForm Is Nothing Then
                containedForm.ApplicationFocus = value
            Else
                If value AndAlso Me.ImmediateParentForm IsNot Nothing Then Me.ImmediateParentForm.Focus()
            End If
        End Set
    End Property

    '.: Height Member -------------------------------------------------------------------=
    Public Property Height() As Integer Implements WidgetControl.IGenericAttributes.Height
        Get
            ' Height, Width, X and Y go through the shared library's dialog units, not raw pixels.
            ' The pixel size is still available as MyBase.Height.
            Return WidgetControl.WidgetSharedLibrary.DialogHeight(Me)
        End Get
        Set(ByVal value As Integer)
            WidgetControl.WidgetSharedLibrary.DialogHeight(Me) = value
        End Set
    End Property

    '.: HelpFile Member -----------------------------------------------------------------=
    Public Property HelpFile() As String Implements WidgetControl.IGenericAttributes.HelpFile
        Get
            Return m_helpFile
        End Get
        Set(ByVal value As String)
            m_helpFile = value
        End Set
    End Property

    '.: HelpTopic Member ----------------------------------------------------------------=
    Public Property HelpTopic() As String Implements WidgetControl.IGenericAttributes.HelpTopic
        Get
            Return m_helpTopic
        End Get
        Set(ByVal value As String)
            m_helpTopic = value
        End Set
    End Property

    '.: InsideHeight Member -------------------------------------------------------------=
    Public ReadOnly Property InsideHeight() As Integer Implements WidgetControl.IGenericAttributes.InsideHeight
        Get
            Dim iHeight As Integer = Me.ClientSize.Height
            ' A level-0 widget reports the client area of its hosting form rather than its own.
            ' For example, a form client area 300 high gives 300, whatever the combo's own height
            ' is.
            If WidgetControl.WidgetSharedLibrary.IsLevel0Widget(Me) Then
                iHeight = Me.ImmediateParentForm.ClientSize.Height
            End If
            Return iHeight
        End Get
    End Property

    '.: InsideWidth Member --------------------------------------------------------------=
    Public ReadOnly Property InsideWidth() As Integer Implements WidgetControl.IGenericAttributes.InsideWidth
        Get
            Dim iWidth As Integer = Me.ClientSize.Width
            If WidgetControl.WidgetSharedLibrary.IsLevel0Widget(Me) Then iWidth = Me.ImmediateParentForm.ClientSize.Width
            Return iWidth
        End Get
    End Property

    '.: RestoreScreen Member ------------------------------------------------------------=
    Public Property RestoreScreen() As Boolean Implements WidgetControl.IGenericAttributes.RestoreScreen
        Get
            ' Always reports False, and assigning a value has no effect.
            Return False
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    '.: StackingOrder Member ------------------------------------------------------------=
    Public Property StackingOrder() As Integer Implements WidgetControl.IGenericAttributes.StackingOrder
        Get
            ' With no parent, the getter falls through and returns 0, the default for Integer.
            ' Otherwise it returns the control's position in its parent's Controls collection,
            ' where 0 is the front of the z-order.
            If Not Me.Parent Is Nothing AndAlso Not Me.Parent.Controls Is Nothing Then
                Return Me.Parent.Controls.IndexOf(Me)
            End If
        End Get
        Set(ByVal value As Integer)
            ' SetChildIndex moves the control to that position in the parent's collection, which
            ' changes the drawing order among its siblings.
            Me.Parent.Controls.SetChildIndex(Me, value)
        End Set
    End Property


    '.: UserData Member -----------------------------------------------------------------=
    Public Property UserData() As String Implements WidgetControl.IGenericAttributes.UserData
        Get
            Return m_userData
        End Get
        Set(ByVal value As String)
            m_userData = value
        End Set
    End Property

    '.: Version Member ------------------------------------------------------------------=
    Public ReadOnly Property Version() As String Implements WidgetControl.IGenericAttributes.Version
        Get
            Return m_Version
        End Get
    End Property

    '.: Visible Member ------------------------------------------------------------------=
    Public Property Visible() As Boolean Implements WidgetControl.IGenericAttributes.Visible
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal value As Boolean)
            ' Visibility is set through the shared library, while the getter reads the base
            ' Visible flag directly.
            WidgetControl.WidgetSharedLibrary.Visible(Me) = value
        End Set
    End Property

    '.: Width Member --------------------------------------------------------------------=
    Public Property Width() As Integer Implements WidgetControl.IGenericAttributes.Width
        Get
            Return WidgetControl.WidgetSharedLibrary.DialogWidth(Me)
        End Get
        Set(ByVal value As Integer)
            WidgetControl.WidgetSharedLibrary.DialogWidth(Me) = value
        End Set
    End Property

    '.: X Member ------------------------------------------------------------------------=
    Public Property X() As Integer Implements WidgetControl.IGenericAttributes.X
        Get
            Return WidgetControl.WidgetSharedLibrary.DialogX(Me)
        End Get
        Set(ByVal value As Integer)
            WidgetControl.WidgetSharedLibrary.DialogX(Me) = value
        End Set
    End Property

    '.: Y Member ------------------------------------------------------------------------=
    Public Property Y() As Integer Implements WidgetControl.IGenericAttributes.Y
        Get
            Return WidgetControl.WidgetSharedLibrary.DialogY(Me)
        End Get
        Set(ByVal value As Integer)
            WidgetControl.WidgetSharedLibrary.DialogY(Me) = value
        End Set
    End Property

#End Region ' Attribute Interface for IGenericAttributes Members.

#Region "Attributes for IDialogAttributes Members"


    '.: Maximizable Member --------------------------------------------------------------=
    Public Property Maximizable() As Boolean Implements WidgetControl.IDialogAttributes.Maximizable
        Get
            Return WidgetControl.WidgetSharedLibrary.Maximizable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetControl.WidgetSharedLibrary.Maximizable(Me) = value
        End Set
    End Property

    '.: Minimizable Member --------------------------------------------------------------=
    Public Property Minimizable() As Boolean Implements WidgetControl.IDialogAttributes.Minimizable
        Get
            Return WidgetControl.WidgetSharedLibrary.Minimizable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetControl.WidgetSharedLibrary.Minimizable(Me) = value
        End Set
    End Property

    '.: Movable Member ------------------------------------------------------------------=
    Public Property Movable() As Boolean Implements WidgetControl.IDialogAttributes.Movable
        Get
            Return WidgetControl.WidgetSharedLibrary.Movable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetControl.WidgetSharedLibrary.Movable(Me) = value
        End Set
    End Property

    '.: Resizable Member ----------------------------------------------------------------=
    Public Property Resizable() As Boolean Implements WidgetControl.IDialogAttributes.Resizable
        Get
            Return WidgetControl.WidgetSharedLibrary.Resizable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetControl.WidgetSharedLibrary.Resizable(Me) = value
        End Set
    End Property

    '.: SystemMenu() Member -------------------------------------------------------------=
    Public Property SystemMenu() As String() Implements WidgetControl.IDialogAttributes.SystemMenu
        Get
            Return WidgetControl.WidgetSharedLibrary.SystemMenu(Me)
        End Get
        Set(ByVal value As String())
            WidgetControl.WidgetSharedLibrary.SystemMenu(Me) = value
        End Set
    End Property

    '.: S_SYS_MENU Member ---------------------------------------------------------------=
    Public Property S_SYS_MENU() As String Implements WidgetControl.IDialogAttributes.S_SYS_MENU
        Get
            ' An empty menu gives an empty string, so callers never index into an empty array.
            If Me.SystemMenu.Length = 0 Then Return String.Empty
            Return Me.SystemMenu(0)
        End Get
        Set(ByVal value As String)
            ' Assigning a single entry replaces the whole system menu with a one-item array;
            ' earlier entries are not kept.
            Dim menuList As List(Of String) = New List(Of String)
            menuList.Add(value)
            Me.SystemMenu = menuList.ToArray
        End Set
    End Property

    '.: A_SYS_MENU Member ---------------------------------------------------------------=
    Public Property A_SYS_MENU() As String() Implements WidgetControl.IDialogAttributes.A_SYS_MENU
        Get
            ' A_SYS_MENU is an alias for SystemMenu, and both read and write the same
            ' shared-library value.
            Return SystemMenu
        End Get
        Set(ByVal value As String())
            SystemMenu = value
        End Set
    End Property

    '.: SystemMenuCount Member ----------------------------------------------------------=
    Public ReadOnly Property SystemMenuCount() As Integer Implements WidgetControl.IDialogAttributes.SystemMenuCount
        Get
            Return WidgetControl.WidgetSharedLibrary.SystemMenuCount(Me)
        End Get
    End Property

    '.: SystemMenuEvent Member ----------------------------------------------------------=
    Public ReadOnly Property SystemMenuEvent() As Integer Implements WidgetControl.IDialogAttributes.SystemMenuEvent
        Get
            Return WidgetControl.WidgetSharedLibrary.SystemMenuEvent(Me)
        End Get
    End Property

    '.: Title Member --------------------------------------------------------------------=
    Public Property Title() As String Implements WidgetControl.IDialogAttributes.Title
        Get
            Return WidgetControl.WidgetSharedLibrary.DialogTitle(Me)
        End Get
        Set(ByVal value As String)
            WidgetControl.WidgetSharedLibrary.DialogTitle(Me) = value
        End Set
    End Property

#End Region   ' Interface Attribute Widget Attributes

#Region "Specific to this widget Properties"
    Public Property Closeable() As Boolean
        Get
            ' The shared library's Closable is exposed here under the spelling Closeable, which is
            ' also the name listed in VisibleProperties.
            Return WidgetControl.WidgetSharedLibrary.Closable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetControl.WidgetSharedLibrary.Closable(Me) = value
        End Set
    End Property

    Public Property Columns() As Integer
        Get
            Return WidgetControl.WidgetSharedLibrary.DialogColumns(Me)
        End Get
        Set(ByVal value As Integer)
            WidgetControl.WidgetSharedLibrary.DialogColumns(Me) = value
        End Set
    End Property

    Public Property DropDownButton() As Boolean
        Get
            ' Any style other than Simple has a drop-down button, so both DropDown and
            ' DropDownList report True.
            Return Not Me.DropDownStyle = Windows.Forms.ComboBoxStyle.Simple
        End Get
        Set(ByVal value As Boolean)
            ' The choice between the two drop-down styles depends on m_editable. Because the
            ' Editable setter always picks a drop-down style, set Editable before DropDownButton =
            ' False, or the Simple style will be replaced.
            If value Then
                If m_editable Then
                    Me.DropDownStyle = Windows.Forms.ComboBoxStyle.DropDown
                Else
                    Me.DropDownStyle = Windows.Forms.ComboBoxStyle.DropDownList
                End If
            Else
                Me.DropDownStyle = Windows.Forms.ComboBoxStyle.Simple
            End If
        End Set
    End Property

    Public Property Editable() As Boolean
        Get
            Return m_editable
        End Get
        Set(ByVal value As Boolean)
            ' Storing the flag first lets a later DropDownButton = True pick the matching style.
            ' Setting this always leaves the combo in a drop-down style, even if it was Simple
            ' before.
            m_editable = value
            If m_editable Then
                Me.DropDownStyle = Windows.Forms.ComboBoxStyle.DropDown
            Else
                Me.DropDownStyle = Windows.Forms.ComboBoxStyle.DropDownList
            End If
        End Set
    End Property

    Public Property FONTS() As String
        Get
            ' Builds the specification string from the stored font handle, not from MyBase.Font.
            Return WidgetManagement.WidgetGetFontSpec(m_hFont)
        End Get
        Set(ByVal value As String)
            Dim f As Font
            Dim hFont As IntPtr
            ' WidgetCreateFont returns the managed Font and passes the native handle back through
            ' hFont. Both are stored so the getter can rebuild the specification.
            f = WidgetManagement.WidgetCreateFont(value, hFont)
            MyBase.Font = f
            m_hFont = hFont
        End Set
    End Property

    Public ReadOnly Property ItemCount() As Integer
        Get
            ' Counts the base items collection, so it matches the length of the array returned by
            ' Items.
            Return MyBase.Items.Count
        End Get
    End Property

    Public Property Items() As String()
        Get
            ' Each item is converted to String while it is copied, so the caller gets a snapshot
            ' array that does not track later changes.
            Dim theList As List(Of String) = New List(Of String)
            Dim itemText As String
            For Each itemText In MyBase.Items
                theList.Add(itemText)
            Next itemText
            Return theList.ToArray
        End Get
        Set(ByVal value As String())
            ' The existing list is cleared before adding, so assigning {"a","b"} leaves exactly
            ' two items whatever was there before.
            MyBase.Items.Clear()
            Dim itemText As String
            For Each itemText In value
                MyBase.Items.Add(itemText)
            Next
        End Set
    End Property

    Public Property ListBackground() As Color
        Get
            Return m_listBackground
        End Get
        Set(ByVal value As Color)
            m_listBackground = value
        End Set
    End Property

    Public Property ListPen() As Color
        Get
            Return m_listPen
        End Get
        Set(ByVal value As Color)
            m_listPen = value
        End Set
    End Property

    Public Property Pen() As Color
        Get
            Return MyBase.ForeColor
        End Get
        Set(ByVal value As Color)
            MyBase.ForeColor = value
        End Set
    End Property

    Public Property Rows() As Integer
        Get
            ' Derives the row count from pixel heights, rounded. For example, a drop-down height
            ' of 80 with an item height of 15 gives 5.33, which rounds to 5. Math.Round uses
            ' banker's rounding, so a result of exactly 2.5 rounds to 2.
            Return CInt((Math.Round(Me.DropDownHeight / Me.ItemHeight)))
        End Get
        Set(ByVal value As Integer)
            ' Stores the row count as pixels, for example 5 rows at an item height of 15 gives 75.
            ' A later change to ItemHeight is not reflected until Rows is assigned again.
            Me.DropDownHeight = ((value) * Me.ItemHeight)
        End Set
    End Property

    Public Property Scrollbar() As Boolean
        Get
            Return m_scrollbar
        End Get
        Set(ByVal value As Boolean)
            ' Only the flag is stored here. CreateParams reads it when the window is created, and
            ' WCombo_DropDown reads it each time the list opens.
            m_scrollbar = value
        End Set
    End Property

    Public Property Selection() As Integer
        Get
            ' Returns -1 when nothing is selected.
            Return MyBase.SelectedIndex
        End Get
        Set(ByVal value As Integer)
            ' -1 is accepted and clears the selection; an index below -1 or past the last item is
            ' reported as ValueOutOfRange and the current selection stays.
            If ((value >= -1) AndAlso (value < MyBase.Items.Count)) Then
                MyBase.SelectedIndex = value
            Else
                WidgetControl.WidgetManagement.Report_Error(Errors.ValueOutOfRange)
            End If
        End Set
    End Property

    '.: Sensitive
    Public Property Sensitive() As Boolean
        Get
            Return Me.Enabled
        End Get
        Set(ByVal value As Boolean)
            Me.Enabled = value
        End Set
    End Property

    '.: ShowList
    Public WriteOnly Property ShowList() As Boolean
        Set(ByVal value As Boolean)
            ' A Simple combo always shows its list, so the request is ignored for that style.
            ' Otherwise True opens the list and False closes it.
            If Not Me.DropDownStyle = Windows.Forms.ComboBoxStyle.Simple Then Me.DroppedDown = value
        End Set
    End Property

#End Region

    ' Event handlers
    Private Sub WCombo_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DropDown

        ' The scroll bar belongs to the separate list window, whose handle is known only through
        ' GetComboBoxInfo. For that reason the flag is applied here on every drop-down, not once.
        Dim info As ComboBoxInfo
        info.cbSize = Marshal.SizeOf(info) ' GetComboBoxInfo API requires you to set the cbSize struct member to the size of the structure
        If GetComboBoxInfo(Me.Handle, info) Then
            If Not Me.Scrollbar Then
                ShowScrollBar(info.hwndList, SB_VERT, False)
            Else
                ShowScrollBar(info.hwndList, SB_VERT, True)
            End If
        End If

    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' The base painting runs first, so the border overdraw below lands on top of the native
        ' frame instead of being painted over.
        MyBase.WndProc(m)

        Select Case m.Msg
            ' With Border off, a 2-pixel rectangle in the back colour is drawn just inside the
            ' edge to hide the native frame. For a 120 by 21 display area, it covers the rectangle
            ' from (1,1) with size 118 by 19.
            Case &HF   'Standard WM_PAINT message
                Using g As Graphics = Me.CreateGraphics
                    If Not m_border Then
                        Using borderPen As New System.Drawing.Pen(Me.BackColor, 2)
                            g.DrawRectangle(borderPen, New Rectangle(1, 1, Me.DisplayRectangle.Width - 2, Me.DisplayRectangle.Height - 2))
                        End Using
                    End If
                End Using
        End Select
    End Sub

    Private Sub WCombo_DockChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DockChanged
        ' When the control is docked to fill, the widget Height, set in dialog terms, is raised by
        ' the parent's title bar height. Other dock styles leave it unchanged.
        If Me.Dock = DockStyle.Fill Then
            Me.Height = MyBase.Height + WidgetControl.WidgetSharedLibrary.GetTitlebarHeight(Me.Parent)
        End If
    End Sub

    '.: DrawItem
    Private Sub WCombo_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles Me.DrawItem
        ' Background and focus rectangle are drawn first. An Index of -1, for example an empty
        ' edit area, gets only these.
        e.DrawBackground()
        e.DrawFocusRectangle()
        If e.Index >= 0 Then
            Dim BGBrush As SolidBrush
            Dim FGBrush As SolidBrush
            ' Selected items keep the system colours supplied in the event arguments. Unselected
            ' items use ListBackground and ListPen.
            If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
                BGBrush = New SolidBrush(e.BackColor)
                FGBrush = New SolidBrush(e.ForeColor)
            Else
                BGBrush = New SolidBrush(Me.ListBackground)
                FGBrush = New SolidBrush(Me.ListPen)
            End If
            e.Graphics.FillRectangle(BGBrush, e.Bounds)
            e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            ' The text is inset 5 pixels and centred vertically using integer division. For
            ' example, a bounds height of 15 and a font height of 13 give (15 - 13) \ 2 = 1 pixel
            ' below e.Bounds.Top.
            e.Graphics.DrawString(DirectCast(sender, System.Windows.Forms.ComboBox).Items(e.Index).ToString(), DirectCast(sender, System.Windows.Forms.ComboBox).Font, FGBrush, 5, (e.Bounds.Height - DirectCast(sender, System.Windows.Forms.ComboBox).Font.Height) \ 2 + e.Bounds.Top)
            ' The brushes are created anew for every item, so they are disposed here to release
            ' their GDI resources.
            BGBrush.Dispose()
            FGBrush.Dispose()
        End If
    End Sub

    '.: KeyDown
    Private Sub WCombo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' F1 opens context help only when WidgetManagement has F1 help turned on. This does not
        ' depend on m_PassEvents.
        If e.KeyData = System.Windows.Forms.Keys.F1 Then
            If WidgetControl.WidgetManagement.ShowContextHelpOnF1 Then
                WidgetControl.WidgetSharedLibrary.ShowContextHelp(Me, WidgetName)
            End If
        End If
    End Sub

    '.: KeyPress
    Private Sub WCombo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' Logs one KEYSTROKE event for every character the combo receives.
        If m_PassEvents Then
            WidgetControl.WidgetManagement.BPW_log_event(Me, KEYSTROKE_EVENT, "KEYSTROKE")
        End If
    End Sub

    '.: KeyUp
    Private Sub WCombo_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        ' The RETURN event is raised on key-up, not key-down, so it is logged once per Enter press
        ' after any KeyPress for that key.
        If e.KeyCode = Keys.Enter Then
            If m_PassEvents Then
                WidgetControl.WidgetManagement.BPW_log_event(Me, RETURN_EVENT, "RETURN")
            End If
        End If
    End Sub

    '.: MouseClick
    Private Sub WCombo_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        ' Right-click help follows its own global switch, separate from the F1 setting.
        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            If WidgetControl.WidgetManagement.ShowContextHelpOnRightClick Then
                WidgetControl.WidgetSharedLibrary.ShowContextHelp(Me, WidgetName)
            End If
        End If
    End Sub

    '.: SelectedValueChanged
    Private Sub WCombo_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SelectedValueChanged
        ' Fires whenever the selected value changes, including changes made from code through
        ' Selection or Items, so each one is logged as a SELECTION event.
        If m_PassEvents Then
            WidgetControl.WidgetManagement.BPW_log_event(Me, SELECTION_EVENT, "SELECTION")
        End If
    End Sub

End Class

#End Region

#End Region
