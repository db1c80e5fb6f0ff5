' A list-box widget that exposes its state as named attributes for the surrounding widget
' framework, which reads and writes them through WidgetSharedLibrary and the ICustomTypeDescriptor
' members. Geometry, title, visibility and system-menu attributes are forwarded to
' WidgetSharedLibrary with the control itself as the key, while list contents, selection, colours
' and enabled state map onto the inherited ListBox. The property grid only ever sees the names in
' VisibleProperties, because both GetProperties overloads filter the reflected descriptors through
' that array. User actions flow outward: a selection change is logged as a "SELECTION" event
' unless events were turned off at construction, and F1 or a right click can open context help.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports WidgetControl

<ToolboxBitmap(GetType(ListBox))> _
Public Class WList
    Inherits ListBox
    Implements ICustomTypeDescriptor, IWidget, IGenericAttributes, IDialogAttributes

    ''' <summary>
    ''' Set only by the constructors; when False, WList_SelectedIndexChanged logs nothing, so the
    ''' list can be used without reporting selections to the framework.
    ''' </summary>
    Protected m_PassEvents As Boolean = True

    Public Sub New()
        DoubleBuffered = True
    End Sub

    ''' <summary>
    ''' Passing False builds a list whose selection changes are never logged; the parameterless
    ''' constructor keeps the default of True.
    ''' </summary>
    Public Sub New(ByVal passEvents As Boolean)
        m_PassEvents = passEvents
        DoubleBuffered = True
    End Sub

    ''' <summary>
    ''' IntegralHeight is turned off so the height set through the framework is kept exactly rather
    ''' than snapped to a whole number of item rows; Title, Columns and Rows then go through their
    ''' property setters and so through WidgetSharedLibrary.
    ''' </summary>
    Public Sub Initialize() Implements IWidget.Initialize
        IntegralHeight = False
        Title = "List"
        Columns = 10
        Rows = 5
    End Sub

#Region "boilerplate code"
    ' **************************************************
    ' ** All of this code is all but mandated by BPW. **
    ' **************************************************
    Private m_ID As Short = 0
    Private m_SysID As Short = 0
    ''' <summary>
    ''' The single whitelist of attribute names: FilterProperties hides every property not named
    ''' here, and PropertyNames hands out this same array. Members such as Focus, FONTS,
    ''' SelectedItem, SelectedItems, S_SYS_MENU, A_SYS_MENU, ID and SysID are absent, so they never
    ''' appear among the filtered descriptors.
    ''' </summary>
    Private VisibleProperties() As String = New String() {"Background", "Border", _
                                                          "Columns", "Closeable", "Height", _
                                                          "HelpFile", "HelpTopic", _
                                                          "InsideHeight", "InsideWidth", _
                                                          "ItemCount", "Items", "Maximizable", _
      "Minimizable", "Movable", "MultiSelect", "Pen", "Resizable", "RestoreScreen", "Rows", "Selection", _
      "Sensitive", "StackingOrder", "SystemMenu", "SystemMenuCount", "SystemMenuEvent", "TabStop", "Title", "TopItem", _
      "UserData", "Version", "Visible", "Width", "X", "Y", "Location", "Size"}

    ''' <summary>
    ''' HelpFile and HelpTopic are only stored and returned here; nothing else in this class reads
    ''' them.
    ''' </summary>
    Private m_helpFile As String
    Private m_helpTopic As String

    '***********************************************************************
    '* Version number for this widget.
    '***********************************************************************
    Private Const m_Version As String = "10.0"

    ''' <summary>
    ''' Font handle from the last FONTS assignment; the FONTS getter builds its font spec from this
    ''' handle rather than from the Font object.
    ''' </summary>
    Private m_hFont As IntPtr

#Region "IWidget implementation"
    ' ReadOnly required by BPW.
    Public Shared ReadOnly Property CreatesWindow() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Function AddToParent(ByVal parent As Object) As Errors Implements IWidget.AddToParent
        ' This always returns ParentWidgetDoesNotSupportChild and never attaches the list to parent.
        Return Errors.ParentWidgetDoesNotSupportChild
    End Function

    ''' <summary>
    ''' Also passed to ShowContextHelp by the F1 and right-click handlers, so changing it changes
    ''' which help is shown.
    ''' </summary>
    Public Shared ReadOnly Property WidgetName() As String
        Get
            Return "LIST"
        End Get
    End Property

    Public Property ID() As Short Implements IWidget.ID
        Get
            Return Me.m_ID
        End Get
        Set(ByVal value As Short)
            m_ID = value
        End Set
    End Property

    Public Property SysID() As Short Implements IWidget.SysID
        Get
            Return Me.m_SysID
        End Get
        Set(ByVal value As Short)
            m_SysID = value
        End Set
    End Property
#End Region

#Region " IGenericAttributes "
    ''' <summary>
    ''' Generic by-name access: the name and this control are passed to WidgetSharedLibrary, which
    ''' decides how to read or write the attribute.
    ''' </summary>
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
    ''' <summary>
    ''' Returns the same array FilterProperties uses, so the advertised names and the filtered
    ''' descriptors always agree.
    ''' </summary>
    Public ReadOnly Property PropertyNames() As String() Implements WidgetControl.IWidget.PropertyNames
        Get
            Return Me.VisibleProperties
        End Get
    End Property
#End Region

#Region "boilerplate ICustomTypeDescriptor implementation"
    ''' <summary>
    ''' Copies the whitelist into a list, then keeps each descriptor whose Name matches an entry
    ''' exactly and case-sensitively. The result follows the order of the incoming collection, not
    ''' the whitelist, and names with no matching property are simply dropped.
    ''' </summary>
    Private Function FilterProperties(ByVal pdc As PropertyDescriptorCollection) As PropertyDescriptorCollection
        Dim filteredProperties As New List(Of String)
        For Each property_name As String In VisibleProperties
            filteredProperties.Add(property_name)
        Next

        ' Rebuild propertydescriptorcollection.

        Dim properties As New PropertyDescriptorCollection(New PropertyDescriptor() {})
        For Each pd As PropertyDescriptor In pdc
            If filteredProperties.Contains(pd.Name) Then
                properties.Add(pd)
            End If
        Next
        Return properties
    End Function

    Public Function GetAttributes() As AttributeCollection Implements ICustomTypeDescriptor.GetAttributes
        ' The True argument makes TypeDescriptor ignore this class's own ICustomTypeDescriptor
        ' implementation; without it each of these methods would call back into itself endlessly.
        Return TypeDescriptor.GetAttributes(Me, True)
    End Function

    Public Function GetClassName() As String Implements ICustomTypeDescriptor.GetClassName
        Return TypeDescriptor.GetClassName(Me, True)
    End Function

    Public Function GetComponentName() As String Implements ICustomTypeDescriptor.GetComponentName
        Return TypeDescriptor.GetComponentName(Me, True)
    End Function

    Public Function GetConverter() As TypeConverter Implements ICustomTypeDescriptor.GetConverter
        Return TypeDescriptor.GetConverter(Me, True)
    End Function

    Public Function GetDefaultEvent() As EventDescriptor Implements ICustomTypeDescriptor.GetDefaultEvent
        Return TypeDescriptor.GetDefaultEvent(Me, True)
    End Function

    Public Function GetDefaultProperty() As PropertyDescriptor Implements ICustomTypeDescriptor.GetDefaultProperty
        Return TypeDescriptor.GetDefaultProperty(Me, True)
    End Function

    Public Function GetEditor(ByVal editorBaseType As Type) As Object Implements ICustomTypeDescriptor.GetEditor
        Return TypeDescriptor.GetEditor(Me, editorBaseType, True)
    End Function

    Public Function GetEvents(ByVal attributes() As System.Attribute) As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, attributes, True)
    End Function

    Public Function GetEvents() As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, True)
    End Function

    Public Function GetProperties(ByVal attributes() As System.Attribute) As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
        ' Both overloads reflect the full property set first and only then filter it, so an
        ' attribute filter and the whitelist must both admit a property for it to be shown.
        Return Me.FilterProperties(TypeDescriptor.GetProperties(Me, attributes, True))
    End Function

    Public Function GetProperties() As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
        Return Me.FilterProperties(TypeDescriptor.GetProperties(Me, True))
    End Function

    ''' <summary>
    ''' Every descriptor is applied to this list itself, since no wrapped component exists.
    ''' </summary>
    Public Function GetPropertyOwner(ByVal pd As PropertyDescriptor) As Object Implements ICustomTypeDescriptor.GetPropertyOwner
        Return Me
    End Function
#End Region
#End Region

    Public Property Background() As Color Implements IGenericAttributes.Background
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal value As Color)
            MyBase.BackColor = value
        End Set
    End Property

    ''' <summary>
    ''' Only Fixed3D reads as True; a FixedSingle border set elsewhere reads as False, and assigning
    ''' False always removes the border entirely.
    ''' </summary>
    Public Property Border() As Boolean Implements IGenericAttributes.Border
        Get
            Return BorderStyle = Windows.Forms.BorderStyle.Fixed3D
        End Get
        Set(ByVal value As Boolean)
            If value Then
                BorderStyle = Windows.Forms.BorderStyle.Fixed3D
            Else
                BorderStyle = Windows.Forms.BorderStyle.None
            End If
        End Set
    End Property

    ''' <summary>
    ''' Shadows Control.Focus and acts on the parent form, not the list. Under a ContainedForm both
    ''' True and False go to ApplicationFocus; under any other form only True calls Focus on the
    ''' form, and False does nothing. With no form, the setter does nothing.
    ''' </summary>
    Public Shadows Property Focus() As Boolean Implements IGenericAttributes.Focus
        Get
            Return MyBase.Focused
        End Get
        Set(ByVal value As Boolean)
            Dim cf As ContainedForm = TryCast(ImmediateParentForm, ContainedForm)
            If cf IsNot Nothing Then
                cf.ApplicationFocus = value
            ElseIf value AndAlso ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.Focus()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Size and position (Height, Width, X, Y) are held by WidgetSharedLibrary in dialog units
    ''' keyed by this control, not read straight from the control's Size or Location.
    ''' </summary>
    Public Property Height() As Integer Implements IGenericAttributes.Height
        Get
            Return WidgetSharedLibrary.DialogHeight(Me)
        End Get
        Set(ByVal value As Integer)
            WidgetSharedLibrary.DialogHeight(Me) = value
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
    ''' Normally the list's own client height, but for a level-0 widget the client height of the
    ''' containing form is returned instead.
    ''' </summary>
    Public ReadOnly Property InsideHeight() As Integer Implements IGenericAttributes.InsideHeight
        Get
            Dim h As Integer = Me.ClientSize.Height
            If WidgetSharedLibrary.IsLevel0Widget(Me) Then
                h = Me.ImmediateParentForm.ClientSize.Height
            End If
            Return h
        End Get
    End Property

    Public ReadOnly Property InsideWidth() As Integer Implements IGenericAttributes.InsideWidth
        Get
            Dim w As Integer = Me.ClientSize.Width
            If WidgetSharedLibrary.IsLevel0Widget(Me) Then
                w = Me.ImmediateParentForm.ClientSize.Width
            End If
            Return w
        End Get
    End Property

#Region "IgnoredProperties"
    ''' <summary>
    ''' FindForm walks up the parent chain, so a list inside nested containers still reaches its
    ''' form.
    ''' </summary>
    Private ReadOnly Property ImmediateParentForm() As Form
        Get
            Return Me.FindForm()
        End Get
    End Property

    ''' <summary>
    ''' Always reads False; the setter discards the value.
    ''' </summary>
    Public Property RestoreScreen() As Boolean Implements IGenericAttributes.RestoreScreen
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' The index in the parent's Controls collection. With no parent the getter reaches End Get
    ''' without a Return, so VB yields the default value 0.
    ''' </summary>
    Public Property StackingOrder() As Integer Implements IGenericAttributes.StackingOrder
        Get
            If Me.Parent IsNot Nothing AndAlso Me.Parent.Controls IsNot Nothing Then
                Return Me.Parent.Controls.IndexOf(Me)
            End If
        End Get
        Set(ByVal value As Integer)
            If Me.Parent IsNot Nothing AndAlso Me.Parent.Controls IsNot Nothing Then
                ' SetChildIndex reorders the sibling controls, which also changes their z-order;
                ' with no parent the value is ignored.
                Me.Parent.Controls.SetChildIndex(Me, value)
            End If
        End Set
    End Property

    Private m_userData As String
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
    ''' Reads the inherited flag directly but writes through WidgetSharedLibrary, which is then
    ''' responsible for the actual change.
    ''' </summary>
    Public Property Visible() As Boolean Implements IGenericAttributes.Visible
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal value As Boolean)
            WidgetSharedLibrary.Visible(Me) = value
        End Set
    End Property

    Public Property Width() As Integer Implements IGenericAttributes.Width
        Get
            Return WidgetSharedLibrary.DialogWidth(Me)
        End Get
        Set(ByVal value As Integer)
            WidgetSharedLibrary.DialogWidth(Me) = value
        End Set
    End Property

    Public Property X() As Integer Implements IGenericAttributes.X
        Get
            Return WidgetSharedLibrary.DialogX(Me)
        End Get
        Set(ByVal value As Integer)
            WidgetSharedLibrary.DialogX(Me) = value
        End Set
    End Property

    Public Property Y() As Integer Implements IGenericAttributes.Y
        Get
            Return WidgetSharedLibrary.DialogY(Me)
        End Get
        Set(ByVal value As Integer)
            WidgetSharedLibrary.DialogY(Me) = value
        End Set
    End Property

    Public Property Maximizable() As Boolean Implements IDialogAttributes.Maximizable
        Get
            Return WidgetSharedLibrary.Maximizable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetSharedLibrary.Maximizable(Me) = value
        End Set
    End Property

    Public Property Minimizable() As Boolean Implements IDialogAttributes.Minimizable
        Get
            Return WidgetSharedLibrary.Minimizable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetSharedLibrary.Minimizable(Me) = value
        End Set
    End Property

    Public Property Movable() As Boolean Implements IDialogAttributes.Movable
        Get
            Return WidgetSharedLibrary.Movable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetSharedLibrary.Movable(Me) = value
        End Set
    End Property

    Public Property Resizable() As Boolean Implements IDialogAttributes.Resizable
        Get
            Return WidgetSharedLibrary.Resizable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetSharedLibrary.Resizable(Me) = value
        End Set
    End Property

    Public Property SystemMenu() As String() Implements IDialogAttributes.SystemMenu
        Get
            Return WidgetSharedLibrary.SystemMenu(Me)
        End Get
        Set(ByVal value As String())
            WidgetSharedLibrary.SystemMenu(Me) = value
        End Set
    End Property

    'Property to set / obtain S_SYS_MENU attribute
    Public Property S_SYS_MENU() As String Implements IDialogAttributes.S_SYS_MENU
        Get
            ' Each use of SystemMenu calls WidgetSharedLibrary again. This getter returns only the
            ' first entry, or String.Empty when the menu is empty.
            If SystemMenu.Length = 0 Then
                Return String.Empty
            Else
                Return SystemMenu(0)
            End If
        End Get
        Set(ByVal value As String)
            ' Assigning this replaces the whole system menu with a one-entry array; for example,
            ' setting "Close" leaves SystemMenu as {"Close"} and SystemMenuCount taken from that
            ' menu.
            Dim menuItems As New List(Of String)
            menuItems.Add(value)
            SystemMenu = menuItems.ToArray()
        End Set
    End Property

    'Property to set / obtain A_SYS_MENU attribute
    Public Property A_SYS_MENU() As String() Implements IDialogAttributes.A_SYS_MENU
        Get
            ' A plain alias of SystemMenu in both directions.
            Return SystemMenu
        End Get
        Set(ByVal value As String())
            SystemMenu = value
        End Set
    End Property

    ReadOnly Property SystemMenuCount() As Integer Implements IDialogAttributes.SystemMenuCount
        Get
            Return WidgetSharedLibrary.SystemMenuCount(Me)
        End Get
    End Property

    ReadOnly Property SystemMenuEvent() As Integer Implements IDialogAttributes.SystemMenuEvent
        Get
            Return WidgetSharedLibrary.SystemMenuEvent(Me)
        End Get
    End Property

    Public Property Title() As String Implements IDialogAttributes.Title
        Get
            Return WidgetSharedLibrary.DialogTitle(Me)
        End Get
        Set(ByVal value As String)
            WidgetSharedLibrary.DialogTitle(Me) = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Like Rows, stored and interpreted by WidgetSharedLibrary; it is not the ListBox multi-column
    ''' setting.
    ''' </summary>
    Public Property Columns() As Integer
        Get
            Return WidgetSharedLibrary.DialogColumns(Me)
        End Get
        Set(ByVal value As Integer)
            WidgetSharedLibrary.DialogColumns(Me) = value
        End Set
    End Property

    Public Property Closeable() As Boolean
        Get
            Return WidgetSharedLibrary.Closable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetSharedLibrary.Closable(Me) = value
        End Set
    End Property

    ''' <summary>
    ''' WidgetCreateFont returns the managed Font and passes the native handle out through hFont.
    ''' The Font is applied to the list and the handle is kept for the getter.
    ''' </summary>
    Public Property FONTS() As String
        Get
            Return WidgetManagement.WidgetGetFontSpec(m_hFont)
        End Get
        Set(ByVal value As String)
            Dim hFont As IntPtr
            Dim f As Font = WidgetManagement.WidgetCreateFont(value, hFont)
            MyBase.Font = f
            m_hFont = hFont
        End Set
    End Property

    Public ReadOnly Property ItemCount() As Integer
        Get
            Return MyBase.Items.Count
        End Get
    End Property

    ''' <summary>
    ''' Exposes the contents as a string array. The getter copies each item into a new array; the
    ''' setter clears the list and adds the given strings in order, so any previous selection is
    ''' lost.
    ''' </summary>
    Public Property Items() As String()
        Get
            Dim lst As New List(Of String)
            For Each o As String In MyBase.Items
                lst.Add(o)
            Next
            Return lst.ToArray()
        End Get
        Set(ByVal value As String())
            MyBase.Items.Clear()
            MyBase.Items.AddRange(value)
        End Set
    End Property

    ''' <summary>
    ''' Only MultiExtended counts as multi-select; MultiSimple or None read as False. Selection,
    ''' SelectedItem and SelectedItems all change behaviour on this flag.
    ''' </summary>
    Public Property MultiSelect() As Boolean
        Get
            Return MyBase.SelectionMode = Windows.Forms.SelectionMode.MultiExtended
        End Get
        Set(ByVal value As Boolean)
            If value Then
                MyBase.SelectionMode = Windows.Forms.SelectionMode.MultiExtended
            Else
                MyBase.SelectionMode = Windows.Forms.SelectionMode.One
            End If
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
            Return WidgetSharedLibrary.DialogRows(Me)
        End Get
        Set(ByVal value As Integer)
            WidgetSharedLibrary.DialogRows(Me) = value
        End Set
    End Property

    ''' <summary>
    ''' In multi-select mode the result is one flag per item: 1 if selected, 0 if not. For example,
    ''' with four items and indices 1 and 3 selected, a = {0,1,0,1}. In single mode n holds
    ''' SelectedIndex, which is -1 when nothing is selected. The t field records which form was
    ''' filled.
    ''' </summary>
    Public Property Selection() As IntegerOrIntegerArray
        Get
            ' Return an IntegerOrIntegerArray
            Dim sel As New IntegerOrIntegerArray()
            If Me.MultiSelect Then
                Dim l As New List(Of Integer)
                Dim lim As Integer = MyBase.Items.Count - 1
                For i As Integer = 0 To lim
                    If MyBase.SelectedIndices.Contains(i) Then
                        l.Add(1)
                    Else
                        l.Add(0)
                    End If
                Next
                sel.a = l.ToArray()
                sel.t = GetType(Integer())
            Else
                sel.n = MyBase.SelectedIndex
                sel.t = GetType(Integer)
            End If
            Return sel
        End Get
        Set(ByVal value As IntegerOrIntegerArray)
            ' The form of the value must match the current mode; a mismatch reports
            ' WrongParamterType and leaves the selection unchanged.
            If value.t Is GetType(Integer) Then
                If Me.MultiSelect Then
                    WidgetManagement.Report_Error(Errors.WrongParamterType)
                    Return
                Else
                    ' Sets a single index directly on the base ListBox; -1 clears the selection.
                    MyBase.SelectedIndex = value.n
                End If
            Else
                If Not Me.MultiSelect Then
                    WidgetManagement.Report_Error(Errors.WrongParamterType)
                    Return
                Else
                    ' Any non-zero flag selects its position, so {1,0,2} selects indices 0 and 2.
                    ' Positions beyond the end of the array stay unselected after the Clear.
                    MyBase.SelectedIndices.Clear()
                    For i As Integer = 0 To value.a.Length - 1
                        If value.a(i) <> 0 Then
                            MyBase.SelectedIndices.Add(i)
                        End If
                    Next i
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Single-select view of Selection. In multi-select mode the getter reports WrongParamterType
    ''' and returns 0; the setter builds a scalar selection, which Selection itself rejects in that
    ''' mode.
    ''' </summary>
    Public Property SelectedItem() As Integer
        Get
            Dim sel As IntegerOrIntegerArray = Me.Selection()
            If Not Me.MultiSelect Then
                Return sel.n
            Else
                WidgetManagement.Report_Error(Errors.WrongParamterType)
                Return 0
            End If
        End Get
        Set(ByVal value As Integer)
            Dim sel As New IntegerOrIntegerArray()
            sel.n = value
            sel.t = GetType(Integer)
            Me.Selection() = sel
        End Set
    End Property

    ''' <summary>
    ''' Returns the 0/1 flag array from Selection, one entry per item, not a list of selected
    ''' indices. In single mode it reports WrongParamterType and returns an empty array; the setter
    ''' expects the same flag layout.
    ''' </summary>
    Public Property SelectedItems() As Integer()
        Get
            Dim sel As IntegerOrIntegerArray = Me.Selection()
            Dim selected As New List(Of Integer)
            If Me.MultiSelect Then
                Dim x As Integer
                For Each x In sel.a
                    selected.Add(x)
                Next
            Else
                WidgetManagement.Report_Error(Errors.WrongParamterType)
            End If
            Return selected.ToArray()
        End Get
        Set(ByVal value As Integer())
            Dim sel As New IntegerOrIntegerArray()
            sel.a = value
            sel.t = GetType(Integer())
            Me.Selection() = sel
        End Set
    End Property

    ''' <summary>
    ''' Pen (above) and Sensitive map the widget's attribute names onto ForeColor and Enabled of the
    ''' base control.
    ''' </summary>
    Public Property Sensitive() As Boolean
        Get
            Return MyBase.Enabled
        End Get
        Set(ByVal value As Boolean)
            MyBase.Enabled = value
        End Set
    End Property

    ' Contrary to the documentation, the TopItem property has a read access
    ' specifier and must return an integer.
    Public Property TopItem() As Integer
        Get
            Return MyBase.TopIndex
        End Get
        Set(ByVal value As Integer)
            ' Accepts only 0 through ItemCount - 1, so on an empty list every value is rejected
            ' with ValueOutOfRange and TopIndex is left alone.
            If value < 0 Or value >= ItemCount Then
                WidgetManagement.Report_Error(Errors.ValueOutOfRange)
            Else
                MyBase.TopIndex = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' A change that leaves nothing selected (SelectedIndex of -1, as after clearing the items) is
    ''' not logged; only changes that end with a selected item produce a "SELECTION" event, and then
    ''' only if m_PassEvents is True.
    ''' </summary>
    Private Sub WList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SelectedIndexChanged
        If MyBase.SelectedIndex < 0 Then
            Return
        End If

        If m_PassEvents Then
            WidgetManagement.BPW_log_event(Me, 0, "SELECTION")
        End If
    End Sub

    Private Sub WList_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' KeyData includes modifier keys, so only a bare F1 matches; Shift+F1 or Ctrl+F1 does not
        ' open help.
        If e.KeyData = Keys.F1 AndAlso WidgetManagement.ShowContextHelpOnF1() Then
            WidgetSharedLibrary.ShowContextHelp(Me, WidgetName)
        End If
    End Sub

    Private Sub WList_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        ' Right-click help is shown only when WidgetManagement allows it, separately from the F1
        ' setting checked in the KeyDown handler.
        If e.Button = Windows.Forms.MouseButtons.Right AndAlso WidgetManagement.ShowContextHelpOnRightClick() Then
            WidgetSharedLibrary.ShowContextHelp(Me, WidgetName)
        End If
    End Sub

End Class
