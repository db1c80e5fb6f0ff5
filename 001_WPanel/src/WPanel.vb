' Wraps a Windows Forms Panel as a widget that exposes dialog-style attributes such as size,
' position, title, system menu, scrolling and help through the IWidget, IGenericAttributes and
' IDialogAttributes interfaces. Many attribute reads and writes are forwarded to
' WidgetSharedLibrary with the panel itself as the argument. Scroll settings, the background
' bitmap path and help and user data are kept in fields here. ICustomTypeDescriptor narrows what a
' property grid sees to the VisibleProperties names. Event handlers keep scroll step sizes in line
' with the unit fields, scale child controls on resize in "RESIZE CHILDREN" mode, log resize and
' repaint events, and show context help on right-click or F1.
Imports System.ComponentModel
Imports WidgetControl

<System.Drawing.ToolboxBitmap(GetType(System.Windows.Forms.Panel))> _
Public Class WPanel
    Inherits System.Windows.Forms.Panel
    Implements System.ComponentModel.ICustomTypeDescriptor, IWidget, IGenericAttributes, IDialogAttributes

    Sub New()
        MyBase.New()

        ' Starting with scrolling off and a single border matches the defaults reported later:
        ' SizeControl starts as "NONE" and Border reads True while BorderStyle is FixedSingle.
        AutoScroll = False
        BorderStyle = Windows.Forms.BorderStyle.FixedSingle
    End Sub

    Public Sub Initialize() Implements IWidget.Initialize
        ' The title goes through WidgetSharedLibrary.DialogTitle, so it is stored wherever that
        ' library keeps dialog titles, not in a field of this class.
        Title = "Panel"
    End Sub

    Private ReadOnly Property ImmediateParentForm() As Windows.Forms.Form
        Get
            ' FindForm returns Nothing when the panel is not yet on a form, so callers such as
            ' Focus must check for Nothing, and InsideHeight and InsideWidth rely on a level-0
            ' widget having a form.
            Return FindForm()
        End Get
    End Property

#Region " IWidget Members"

    ''' <summary>
    ''' Stored as Int16 to match the Short type of the interface property; it defaults to 0 until
    ''' the owning system assigns an ID.
    ''' </summary>
    Private m_ID As Int16 = 0

    Property ID() As Short Implements IWidget.ID
        Get
            Return m_ID
        End Get
        Set(ByVal value As Short)
            m_ID = value
        End Set
    End Property

    Private m_SysID As Int16 = 0

    Property SysID() As Short Implements IWidget.SysID
        Get
            Return m_SysID
        End Get
        Set(ByVal value As Short)
            m_SysID = value
        End Set
    End Property

    ''' <summary>
    ''' Name-based attribute access is delegated to WidgetSharedLibrary, which resolves the name
    ''' against this panel; AttributeType and HasAttribute below follow the same pattern.
    ''' </summary>
    Property Attribute(ByVal name As String) As Object Implements IBPlusBase.Attribute
        Get
            Return WidgetSharedLibrary.Attribute(Me, name)
        End Get
        Set(ByVal value As Object)
            WidgetSharedLibrary.Attribute(Me, name) = value
        End Set
    End Property

    ReadOnly Property AttributeType(ByVal name As String) As Type Implements IBPlusBase.AttributeType
        Get
            Return WidgetSharedLibrary.AttributeType(Me, name)
        End Get
    End Property

    ReadOnly Property HasAttribute(ByVal name As String) As Boolean Implements IBPlusBase.HasAttribute
        Get
            Return WidgetSharedLibrary.HasAttribute(Me, name)
        End Get
    End Property

    Shared ReadOnly Property CreatesWindow() As Boolean
        Get
            ' Assigning to the property name sets its return value, so this shared flag always
            ' reads True for every panel.
            CreatesWindow = True
        End Get
    End Property

    Function AddToParent(ByVal parent As Object) As Errors Implements IWidget.AddToParent
        ' This always answers the embed code, so the system widget embeds the panel in its parent.
        Return Errors.ParentWidgetDoesNotSupportChild
    End Function

    Shared ReadOnly Property WidgetName() As String
        Get
            Return "Panel"
        End Get
    End Property

#End Region

#Region "IGenericAttributes"
    ''' <summary>
    ''' This one array serves two purposes: PropertyNames hands it out as the widget's attribute
    ''' list, and FilterProperties uses it to decide which descriptors a property grid receives.
    ''' Names such as Location and Size come from the base Control, and the rest come from this
    ''' class.
    ''' </summary>
    Private VisibleProperties() As String = {"Background", "BackgroundBitmap", "Border", "Closeable", _
                                             "Height", "HelpFile", "HelpTopic", "InsideHeight", "InsideWidth", _
                                             "Maximizable", "Minimizable", "MinimumXOrigin", "MinimumYOrigin", _
                                             "Movable", "Resizable", "RestoreScreen", "ScrollHeight", "ScrollHeightUnits", _
                                             "ScrollJustification", "ScrollWidth", "ScrollWidthUnits", "ScrollXOrigin", _
                                             "ScrollYOrigin", "SizeControl", "StackingOrder", "SystemMenu", _
                                             "SystemMenuCount", "SystemMenuEvent", "Title", "UserData", _
                                             "Version", "Visible", "Width", "X", "Y", "Location", "Size"}

    Public ReadOnly Property PropertyNames() As String() Implements IWidget.PropertyNames
        Get
            ' Return an array of the names of all properties that this widget has.
            Return VisibleProperties
        End Get
    End Property

    ''' <summary>
    ''' A descriptor survives only if its Name matches one of the VisibleProperties names exactly,
    ''' and the result keeps the order of pdc, not of VisibleProperties. A listed name with no matching property adds nothing.
    ''' </summary>
    Private Function FilterProperties(ByVal pdc As System.ComponentModel.PropertyDescriptorCollection) As System.ComponentModel.PropertyDescriptorCollection
        ' The names are copied into a List only so that Contains can do the membership test; the
        ' match is an exact, case-sensitive string comparison on the descriptor Name.
        Dim visibleNames As New List(Of String)
        For Each p As String In VisibleProperties
            visibleNames.Add(p)
        Next
        Dim props As New System.ComponentModel.PropertyDescriptorCollection(New System.ComponentModel.PropertyDescriptor() {})
        For Each pd As System.ComponentModel.PropertyDescriptor In pdc
            If visibleNames.Contains(pd.Name) Then
                props.Add(pd)
            End If
        Next
        Return props
    End Function
#End Region

#Region " Implements ICustomTypeDescriptor "
    Function GetAttributes() As System.ComponentModel.AttributeCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetAttributes
        ' Passing True (noCustomTypeDesc) makes TypeDescriptor read the type's own metadata
        ' instead of calling back into this ICustomTypeDescriptor implementation, which would
        ' otherwise recurse forever. Every member in this region uses the same flag.
        Return TypeDescriptor.GetAttributes(Me, True)
    End Function

    Function GetClassName() As String Implements System.ComponentModel.ICustomTypeDescriptor.GetClassName
        Return TypeDescriptor.GetClassName(Me, True)
    End Function

    Function GetComponentName() As String Implements System.ComponentModel.ICustomTypeDescriptor.GetComponentName
        Return TypeDescriptor.GetComponentName(Me, True)
    End Function

    Function GetConverter() As System.ComponentModel.TypeConverter Implements System.ComponentModel.ICustomTypeDescriptor.GetConverter
        Return TypeDescriptor.GetConverter(Me, True)
    End Function

    Function GetDefaultEvent() As System.ComponentModel.EventDescriptor Implements System.ComponentModel.ICustomTypeDescriptor.GetDefaultEvent
        Return TypeDescriptor.GetDefaultEvent(Me, True)
    End Function

    Function GetDefaultProperty() As System.ComponentModel.PropertyDescriptor Implements System.ComponentModel.ICustomTypeDescriptor.GetDefaultProperty
        Return TypeDescriptor.GetDefaultProperty(Me, True)
    End Function

    Function GetEditor(ByVal editorBaseType As System.Type) As Object Implements System.ComponentModel.ICustomTypeDescriptor.GetEditor
        Return TypeDescriptor.GetEditor(Me, editorBaseType, True)
    End Function

    Function GetEvents(ByVal attributes() As System.Attribute) As System.ComponentModel.EventDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, attributes, True)
    End Function

    Function GetEvents() As System.ComponentModel.EventDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, True)
    End Function

    Function GetProperties(ByVal attributes() As System.Attribute) As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties
        ' Only the two GetProperties overloads filter; attributes, events, editors and converters
        ' are passed through unchanged.
        Return FilterProperties(TypeDescriptor.GetProperties(Me, attributes, True))
    End Function

    Function GetProperties() As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties
        Return FilterProperties(TypeDescriptor.GetProperties(Me, True))
    End Function

    Function GetPropertyOwner(ByVal pd As System.ComponentModel.PropertyDescriptor) As Object Implements System.ComponentModel.ICustomTypeDescriptor.GetPropertyOwner
        ' Every descriptor is owned by the panel itself, because the filtered descriptors all came
        ' from this instance's own type.
        Return Me
    End Function
#End Region

    'PROPERTIES

#Region "IDialogAttributes"

    Property Background() As System.Drawing.Color Implements IGenericAttributes.Background
        Get
            Return BackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            BackColor = Value
        End Set
    End Property

    Property Border() As Boolean Implements IGenericAttributes.Border
        Get
            ' The border counts as on only for FixedSingle, so a Fixed3D style set directly on the
            ' base property would read as False.
            Return BorderStyle = Windows.Forms.BorderStyle.FixedSingle
        End Get
        Set(ByVal value As Boolean)
            If value Then
                BorderStyle = Windows.Forms.BorderStyle.FixedSingle
            Else
                BorderStyle = Windows.Forms.BorderStyle.None
            End If
        End Set
    End Property

    Property Focus() As Boolean Implements IGenericAttributes.Focus
        Get
            Return Focused
        End Get
        Set(ByVal value As Boolean)
            ' When the form is a ContainedForm, focus is routed through its ApplicationFocus flag
            ' for both True and False. On any other form only True has an effect, by focusing the
            ' form, and False does nothing.
            Dim form As ContainedForm = TryCast(ImmediateParentForm, ContainedForm)
            If Not form Is Nothing Then
                form.ApplicationFocus = value
            ElseIf value AndAlso ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.Focus()
            End If
        End Set
    End Property

    Property Height() As Integer Implements IGenericAttributes.Height
        Get
            Return WidgetSharedLibrary.DialogHeight(Me)
        End Get
        Set(ByVal Value As Integer)
            WidgetSharedLibrary.DialogHeight(Me) = Value
        End Set
    End Property

    Private m_helpFile As String

    Property HelpFile() As String Implements IGenericAttributes.HelpFile
        Get
            Return m_helpFile
        End Get
        Set(ByVal value As String)
            m_helpFile = value
        End Set
    End Property

    Private m_helpTopic As String

    Property HelpTopic() As String Implements IGenericAttributes.HelpTopic
        Get
            Return m_helpTopic
        End Get
        Set(ByVal value As String)
            m_helpTopic = value
        End Set
    End Property

    ReadOnly Property InsideHeight() As Integer Implements IGenericAttributes.InsideHeight
        Get
            'get the height of any MenuStrip controls
            Dim menuHeight As Integer = 0
            ' Only a control whose exact type is MenuStrip counts, because the type is compared
            ' with Equals, so a subclass of MenuStrip is not subtracted. Only the first match is
            ' used.
            For Each c As Control In Me.Controls
                If c.GetType().Equals(GetType(System.Windows.Forms.MenuStrip)) Then
                    menuHeight = c.Height
                    Exit For
                End If
            Next

            Dim height As Integer = ClientSize.Height

            ' A level-0 widget measures the height of its form's client area instead of its own.
            ' This assumes ImmediateParentForm is not Nothing in that case.
            If WidgetSharedLibrary.IsLevel0Widget(Me) Then
                height = ImmediateParentForm.ClientSize.Height
            End If

            ' The menu height is subtracted only when something would be left. For example, a
            ' 300-pixel area with a 24-pixel menu gives 276, while a 20-pixel area with a 24-pixel
            ' menu stays 20.
            If height > menuHeight Then height -= menuHeight

            Return height
        End Get
    End Property

    ReadOnly Property InsideWidth() As Integer Implements IGenericAttributes.InsideWidth
        Get
            Dim width As Integer = ClientSize.Width

            ' Width follows the same level-0 rule as InsideHeight, but no menu is subtracted,
            ' since a MenuStrip takes height, not width.
            If WidgetSharedLibrary.IsLevel0Widget(Me) Then
                width = ImmediateParentForm.ClientSize.Width
            End If

            Return width
        End Get
    End Property

    Property RestoreScreen() As Boolean Implements IGenericAttributes.RestoreScreen
        Get
            ' A panel has no screen to restore, so this always reports False and the setter
            ' discards its value.
            Return False
        End Get
        Set(ByVal value As Boolean)
            ' No-op for Panel
        End Set
    End Property

    Property StackingOrder() As Integer Implements IGenericAttributes.StackingOrder
        Get
            ' With no parent, execution falls out of the getter and VB returns the Integer default
            ' of 0. With a parent, the value is the panel's index in the parent's Controls
            ' collection, where lower indexes are drawn on top.
            If (Not Parent Is Nothing) AndAlso (Not Parent.Controls Is Nothing) Then
                Return Parent.Controls.IndexOf(Me)
            End If
        End Get
        Set(ByVal value As Integer)
            ' This assumes the panel already has a parent; SetChildIndex reorders the parent's
            ' collection, and the new order is what the getter then reads.
            Parent.Controls.SetChildIndex(Me, value)
        End Set
    End Property

    Private m_userData As String

    Property UserData() As String Implements IGenericAttributes.UserData
        Get
            Return m_userData
        End Get
        Set(ByVal value As String)
            m_userData = value
        End Set
    End Property

    Private Const m_Version As String = "10.0"

    ReadOnly Property Version() As String Implements IGenericAttributes.Version
        Get
            Return m_Version
        End Get
    End Property

    Property Visible() As Boolean Implements IGenericAttributes.Visible
        Get
            ' Reading uses the base Control flag directly, while writing goes through
            ' WidgetSharedLibrary.Visible, so any extra work that library does on show or hide
            ' happens only on set.
            Return MyBase.Visible
        End Get
        Set(ByVal value As Boolean)
            WidgetSharedLibrary.Visible(Me) = value
        End Set
    End Property

    Property Width() As Integer Implements IGenericAttributes.Width
        Get
            Return WidgetSharedLibrary.DialogWidth(Me)
        End Get
        Set(ByVal value As Integer)
            WidgetSharedLibrary.DialogWidth(Me) = value
        End Set
    End Property

    Property X() As Integer Implements IGenericAttributes.X
        Get
            Return WidgetSharedLibrary.DialogX(Me)
        End Get
        Set(ByVal value As Integer)
            WidgetSharedLibrary.DialogX(Me) = value
        End Set
    End Property

    Property Y() As Integer Implements IGenericAttributes.Y
        Get
            Return WidgetSharedLibrary.DialogY(Me)
        End Get
        Set(ByVal value As Integer)
            WidgetSharedLibrary.DialogY(Me) = value
        End Set
    End Property


#End Region

#Region "Attributes"
    ''' <summary> Can the panel be maximized? </summary>
    Property Maximizable() As Boolean Implements IDialogAttributes.Maximizable
        Get
            Return WidgetSharedLibrary.Maximizable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetSharedLibrary.Maximizable(Me) = value
        End Set
    End Property

    ''' <summary> Can the panel be minimized? </summary>
    Property Minimizable() As Boolean Implements IDialogAttributes.Minimizable
        Get
            Return WidgetSharedLibrary.Minimizable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetSharedLibrary.Minimizable(Me) = value
        End Set
    End Property

    ''' <summary> Can the panel be moved? </summary>
    Property Movable() As Boolean Implements IDialogAttributes.Movable
        Get
            Return WidgetSharedLibrary.Movable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetSharedLibrary.Movable(Me) = value
        End Set
    End Property

    ''' <summary> Can the panel be resized? </summary>
    Property Resizable() As Boolean Implements IDialogAttributes.Resizable
        Get
            Return WidgetSharedLibrary.Resizable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetSharedLibrary.Resizable(Me) = value
        End Set
    End Property

    ''' <summary> The menu items for the system menu. </summary>
    Property SystemMenu() As String() Implements IDialogAttributes.SystemMenu
        Get
            Return WidgetSharedLibrary.SystemMenu(Me)
        End Get
        Set(ByVal value As String())
            WidgetSharedLibrary.SystemMenu(Me) = value
        End Set
    End Property

    ''' <summary> The menu items for the system menu. </summary>
    Property S_SYS_MENU() As String Implements IDialogAttributes.S_SYS_MENU
        Get
            ' This single-string form of the system menu gives the first item, or an empty string
            ' when the menu has no items.
            If SystemMenu.Length = 0 Then
                Return String.Empty
            End If
            Return SystemMenu(0)
        End Get
        Set(ByVal value As String)
            ' Setting the single-string form replaces the whole menu with a one-item array, so any
            ' existing items are dropped.
            Dim menuItems As New List(Of String)
            menuItems.Add(value)
            SystemMenu = menuItems.ToArray()
        End Set
    End Property

    ''' <summary> The menu items for the system menu. </summary>
    Property A_SYS_MENU() As String() Implements IDialogAttributes.A_SYS_MENU
        Get
            ' The array form is a plain alias of SystemMenu, in both directions.
            Return SystemMenu
        End Get
        Set(ByVal value As String())
            SystemMenu = value
        End Set
    End Property

    ''' <summary> The number of items in the system menu. </summary>
    ReadOnly Property SystemMenuCount() As Integer Implements IDialogAttributes.SystemMenuCount
        Get
            Return WidgetSharedLibrary.SystemMenuCount(Me)
        End Get
    End Property

    ''' <summary> The index of the most recently selected system menu item. </summary>
    ReadOnly Property SystemMenuEvent() As Integer Implements IDialogAttributes.SystemMenuEvent
        Get
            Return WidgetSharedLibrary.SystemMenuEvent(Me)
        End Get
    End Property

    ''' <summary> The title of the dialog. </summary>
    Property Title() As String Implements IDialogAttributes.Title
        Get
            Return WidgetSharedLibrary.DialogTitle(Me)
        End Get
        Set(ByVal value As String)
            WidgetSharedLibrary.DialogTitle(Me) = value
        End Set
    End Property

#End Region

#Region "Attributes"
    ''' <summary> Path to the background image of the panel. </summary>
    Private m_backgroundPath As String = ""
    Property BackgroundBitmap() As String
        Get
            Return m_backgroundPath
        End Get
        Set(ByVal value As String)
            ' A Nothing or empty value clears both the stored path and the displayed image.
            If value Is Nothing Or value = "" Then
                m_backgroundPath = ""
                BackgroundImage = Nothing
            Else
                ' The path is stored only after the file is found. The new image is assigned
                ' before the previous one is disposed, so the panel never holds a disposed image.
                ' For a missing file an error is reported, and both the path and the image stay as
                ' they were.
                If My.Computer.FileSystem.FileExists(value) Then
                    m_backgroundPath = value
                    Dim image As Image = System.Drawing.Image.FromFile(m_backgroundPath)
                    Dim oldImage As Image = BackgroundImage
                    BackgroundImage = image
                    If oldImage IsNot Nothing Then oldImage.Dispose()
                    Refresh()
                Else
                    WidgetManagement.Report_Error(Errors.FileOrPathNotFound)
                End If
            End If
        End Set
    End Property

    ''' <summary> Can the panel be closed? </summary>
    Property Closeable() As Boolean
        Get
            Return WidgetSharedLibrary.Closable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetSharedLibrary.Closable(Me) = value
        End Set
    End Property

    ''' <summary> X-origin of the minimum amount of scrollable area. </summary>
    ReadOnly Property MinimumXOrigin() As Integer
        Get
            ' This gives the leftmost origin the content can reach. For example, a 200-pixel
            ' client width with a Maximum of 500 gives 200 - 500 - 1 = -301. With the scroll bar
            ' hidden the result is 0.
            Dim origin As Integer = ClientSize.Width - HorizontalScroll.Maximum - 1
            If Not HorizontalScroll.Visible Then
                origin = 0
            End If
            Return origin
        End Get
    End Property

    ''' <summary> Y-origin of the minimum amount of scrollable area. </summary>
    ReadOnly Property MinimumYOrigin() As Integer
        Get
            Dim origin As Integer = ClientSize.Height - VerticalScroll.Maximum - 1
            If Not VerticalScroll.Visible Then
                origin = 0
            End If
            Return origin
        End Get
    End Property

    ''' <summary> Height of the scrollable area, in ScrollHeightUnits. </summary>
    Property ScrollHeight() As Integer
        Get
            ' VB's "/" yields a Double, which is rounded when converted to Integer; for example, a
            ' Maximum of 101 with 5-pixel units gives 20.2, so 20. With no vertical bar, the
            ' client height is used instead. Units are never below 1, so the division cannot be by
            ' zero.
            Dim height As Integer = VerticalScroll.Maximum / ScrollHeightUnits
            If Not VerticalScroll.Visible Then
                height = ClientSize.Height / ScrollHeightUnits
            End If
            Return height
        End Get
        Set(ByVal value As Integer)
            ' The value is converted back to pixels with one extra unit. For example, 99 units of
            ' 5 pixels give (99 + 1) * 5 = 500 pixels. Only the height of AutoScrollMinSize
            ' changes, and lengths above 32767 are rejected with the size left unchanged.
            Dim length As Integer = (value + 1) * ScrollHeightUnits
            If length > Short.MaxValue Then
                WidgetManagement.Report_Error(Errors.ValueOutOfRange)
                Return
            End If
            AutoScrollMinSize = New Size(AutoScrollMinSize.Width, length)
        End Set
    End Property

    ''' <summary> Number of pixels per Y-axis scroll unit. </summary>
    Private m_ScrollHeightUnits As Integer = 5
    Property ScrollHeightUnits() As Integer
        Get
            Return m_ScrollHeightUnits
        End Get
        Set(ByVal value As Integer)
            ' Units are limited to 1..32767, which keeps the scroll divisions nonzero. The value
            ' also becomes the vertical bar's SmallChange, so one arrow click moves exactly one
            ' unit.
            If value < 1 Or value > Short.MaxValue Then
                WidgetManagement.Report_Error(Errors.ValueOutOfRange)
                Return
            End If
            m_ScrollHeightUnits = value
            VerticalScroll.SmallChange = value
        End Set
    End Property

    ''' <summary> Type of scroll-justification. </summary>
    Private m_ScrollJustification As String = "TOP"
    Property ScrollJustification() As String
        Get
            Return m_ScrollJustification
        End Get
        Set(ByVal Value As String)
            ' Only "BOTTOM" and "TOP" are accepted. Any other value reports InvalidValue and keeps
            ' the previous justification.
            If Value = "BOTTOM" Then
                m_ScrollJustification = Value
            ElseIf Value = "TOP" Then
                m_ScrollJustification = Value
            Else
                WidgetManagement.Report_Error(Errors.InvalidValue)
            End If
        End Set
    End Property

    ''' <summary> Width of the scrollable area, in ScrollWidthUnits. </summary>
    Property ScrollWidth() As Integer
        Get
            Dim width As Integer = HorizontalScroll.Maximum / ScrollWidthUnits
            If Not HorizontalScroll.Visible Then
                width = ClientSize.Width / ScrollWidthUnits
            End If
            Return width
        End Get
        Set(ByVal value As Integer)
            ' This mirrors the ScrollHeight setter for the horizontal axis, changing only the
            ' width of AutoScrollMinSize.
            Dim length As Integer = (value + 1) * ScrollWidthUnits
            If length > Short.MaxValue Then
                WidgetManagement.Report_Error(Errors.ValueOutOfRange)
                Return
            End If
            AutoScrollMinSize = New Size(length, AutoScrollMinSize.Height)
        End Set
    End Property

    ''' <summary> Number of pixels per X-axis scroll unit. </summary>
    Private m_ScrollWidthUnits As Integer = 5
    Property ScrollWidthUnits() As Integer
        Get
            Return m_ScrollWidthUnits
        End Get
        Set(ByVal value As Integer)
            If value < 1 Or value > Short.MaxValue Then
                WidgetManagement.Report_Error(Errors.ValueOutOfRange)
                Return
            End If
            m_ScrollWidthUnits = value
            HorizontalScroll.SmallChange = value
        End Set
    End Property

    ''' <summary> X-origin of the scrollable area (negative scroll units). </summary>
    Property ScrollXOrigin() As Integer
        Get
            ' AutoScrollPosition reads as negative once the content has scrolled, so the result is
            ' zero or negative. For example, -20 pixels with 5-pixel units gives -4.
            Dim origin As Integer = AutoScrollPosition.X / ScrollWidthUnits
            Return origin
        End Get
        Set(ByVal value As Integer)
            ' Only origins from -32768 to 0 are accepted. AutoScrollPosition is set with positive
            ' pixel offsets, so -4 units of 5 pixels become 20. The Y offset is passed through
            ' Math.Abs because its getter is negative, which keeps the vertical position
            ' unchanged.
            If value > 0 Or value < Short.MinValue Then
                WidgetManagement.Report_Error(Errors.ValueOutOfRange)
                Return
            End If
            Dim length As Integer = Math.Abs(value) * ScrollWidthUnits
            AutoScrollPosition = New Point(length, Math.Abs(AutoScrollPosition.Y))
        End Set
    End Property

    ''' <summary> Y-origin of the scrollable area (negative scroll units). </summary>
    Property ScrollYOrigin() As Integer
        Get
            Dim origin As Integer = AutoScrollPosition.Y / ScrollHeightUnits
            Return origin
        End Get
        Set(ByVal value As Integer)
            If value > 0 Or value < Short.MinValue Then
                WidgetManagement.Report_Error(Errors.ValueOutOfRange)
                Return
            End If
            ' Same conversion as ScrollXOrigin, applied to the Y axis, with the current X offset
            ' kept by Math.Abs.
            Dim length As Integer = Math.Abs(value) * ScrollHeightUnits
            AutoScrollPosition = New Point(Math.Abs(AutoScrollPosition.X), length)
        End Set
    End Property

    ''' <summary>
    ''' This field is set only by SizeControl and read by the SizeChanged handler to decide whether
    ''' children are scaled.
    ''' </summary>
    Private m_ResizeChildren As Boolean = False

    ''' <summary> Type of panel scrolling or resizing. </summary>
    Private m_SizeControl As String = "NONE"
    Property SizeControl() As String
        Get
            Return m_SizeControl
        End Get
        Set(ByVal value As String)
            ' Each accepted mode sets AutoScroll and m_ResizeChildren as a pair: NONE turns both
            ' off, SCROLLABLE turns on only scrolling, and RESIZE CHILDREN turns on only child
            ' scaling. An unrecognised value changes nothing and reports InvalidValue.
            If value = "NONE" Then
                m_SizeControl = value
                AutoScroll = False
                m_ResizeChildren = False
            ElseIf value = "SCROLLABLE" Then
                m_SizeControl = value
                AutoScroll = True
                m_ResizeChildren = False
            ElseIf value = "RESIZE CHILDREN" Then
                m_SizeControl = value
                AutoScroll = False
                m_ResizeChildren = True
            Else
                WidgetManagement.Report_Error(Errors.InvalidValue)
            End If
        End Set
    End Property

#End Region

#Region "Private Settings"

    Private Sub WPanel_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout
        ' Whenever layout runs with scrolling on, the scroll bars' SmallChange is set back to the
        ' unit fields. Units set while scrolling was off therefore take effect once SizeControl
        ' switches to SCROLLABLE.
        If AutoScroll Then
            If HorizontalScroll.SmallChange <> m_ScrollWidthUnits Then HorizontalScroll.SmallChange = m_ScrollWidthUnits
            If VerticalScroll.SmallChange <> m_ScrollHeightUnits Then VerticalScroll.SmallChange = m_ScrollHeightUnits
        End If
    End Sub

    'Arguments to log event
    Private Const EVENT_RESIZED As Integer = 0
    ''' <summary>
    ''' These codes are passed to BPW_log_event along with a text label to say which event is being
    ''' logged.
    ''' </summary>
    Private Const EVENT_REPAINT As Integer = 1

    ''' <summary>
    ''' These are the last known size, with each side floored at 50 so that the proportional math in
    ''' SizeChanged never divides by a tiny or zero size. They are first read when the instance is
    ''' built.
    ''' </summary>
    Private m_OldWidth As Integer = Math.Max(50, MyBase.Width)
    Private m_OldHeight As Integer = Math.Max(50, MyBase.Height)
    Private Sub WPanel_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        Dim width As Integer = Math.Max(50, MyBase.Width)
        Dim height As Integer = Math.Max(50, MyBase.Height)

        If m_ResizeChildren Then
            Dim widthOrigin As Double = m_OldWidth
            Dim heightOrigin As Double = m_OldHeight
            Dim horizontalOffset As Double = 0.0
            Dim verticalOffset As Double = 0.0
            Dim horizontalFraction As Double = 0.0
            Dim verticalFraction As Double = 0.0
            For Each c As Control In Me.Controls
                Dim location As Point = c.Location
                Dim newX As Integer = location.X
                Dim newY As Integer = location.Y
                Dim newWidth As Integer = c.Width
                Dim newHeight As Integer = c.Height
                ' Each axis is scaled on its own, and only if that side actually changed. For
                ' example, with an old width of 200, a child at X 50 with width 100 becomes X 100
                ' with width 200 when the panel grows to 400. The Double results are rounded to
                ' Integer on assignment.
                If widthOrigin <> width Then
                    horizontalOffset = location.X / widthOrigin
                    horizontalFraction = c.Width / widthOrigin
                    newX = horizontalOffset * width
                    newWidth = horizontalFraction * width
                End If
                If heightOrigin <> height Then
                    verticalOffset = location.Y / heightOrigin
                    verticalFraction = c.Height / heightOrigin
                    newY = verticalOffset * height
                    newHeight = verticalFraction * height
                End If
                c.Location = New Point(newX, newY)
                c.Size = New Size(newWidth, newHeight)
            Next
        End If

        ' The stored size is updated even when children are not scaled, so turning RESIZE CHILDREN
        ' on later scales children from the most recent size, not an older one.
        m_OldWidth = width
        m_OldHeight = height

        ' Every size change is logged, whatever the SizeControl mode.
        WidgetManagement.BPW_log_event(Me, EVENT_RESIZED, "RESIZED")
    End Sub

    Private Sub WPanel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        WidgetManagement.BPW_log_event(Me, EVENT_REPAINT, "REPAINT")
    End Sub

    Private Sub WPanel_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        ' Context help needs both a right-button click and the global WidgetManagement setting.
        ' Focus is requested after any click, through the Focus property's form-aware routing.
        If (e.Button = Windows.Forms.MouseButtons.Right) AndAlso (WidgetManagement.ShowContextHelpOnRightClick) Then
            WidgetSharedLibrary.ShowContextHelp(Me, WidgetName)
        End If
        Focus = True
    End Sub

#End Region

#Region "Help on F1"
    ''' <summary> Add F1 to the KeyDown event capture list  </summary>
    Protected Overrides Function IsInputKey(ByVal keyData As Windows.Forms.Keys) As Boolean
        ' Treating F1 as an input key makes it reach OnKeyDown instead of being taken by the
        ' form's own key handling.
        If keyData = Windows.Forms.Keys.F1 Then Return True
        Return MyBase.IsInputKey(keyData)
    End Function

    ''' <summary> If F1 is pressed, show context help. </summary>
    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        ' Help is shown only when the global F1 setting is on. The base call runs for every key,
        ' so KeyDown handlers attached elsewhere still fire, including for F1.
        If e.KeyData = Windows.Forms.Keys.F1 Then
            If WidgetManagement.ShowContextHelpOnF1 Then
                WidgetSharedLibrary.ShowContextHelp(Me, WidgetName)
            End If
        End If
        MyBase.OnKeyDown(e)
    End Sub

#End Region

End Class
