' Wraps a ToolStripMenuItem as a widget that a host drives through IWidget: the host places it
' under a menu bar or another menu item with AddToParent, reads and writes attributes through
' WidgetSharedLibrary, and is told of clicks through WidgetManagement. It also implements
' ICustomTypeDescriptor so that property grids and other descriptor-based callers see only the
' properties named in VisibleProperties. Label and Sensitive are views onto the base item's Text
' and Enabled, and Label also splits off a shortcut display text.
Option Explicit On

Imports System.Drawing
Imports System.ComponentModel
Imports WidgetControl


<ToolboxBitmap(GetType(ToolStripMenuItem))> _
Public Class WMenuButton
    Inherits ToolStripMenuItem
    Implements ICustomTypeDescriptor
    Implements IWidget

    ''' <summary>
    ''' ID and SysID are stored as given, with no range check, and are read back through IWidget.
    ''' </summary>
    Private m_ID As Int16 = 0
    Private m_SysID As Int16 = 0
    ''' <summary>
    ''' The same array serves as the PropertyNames result and as the whitelist in FilterProperties,
    ''' so a name added here is exposed only if a public property with exactly that name exists.
    ''' </summary>
    Private VisibleProperties() As String = {"HelpFile", "HelpTopic", "UserData", "Version", "Label", "Sensitive"}
    Private m_helpFile As String
    Private m_helpTopic As String
    Private m_userData As String
    Private Const m_Version As String = "10.0"

    Public Sub New()
        MyBase.New()
        ' The item shows "Menu Button" until Label is set.
        MyBase.Text = WidgetName
    End Sub

    ''' <summary>
    ''' Event code passed to WidgetManagement when the item is clicked.
    ''' </summary>
    Private Const EVENT_ACTIVATED As Short = 0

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
    ''' Attribute access is delegated entirely to WidgetSharedLibrary with this instance, so the
    ''' meaning of each name is defined there.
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

    Public Shared ReadOnly Property CreatesWindow() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' A MenuStrip parent makes this a top-level entry in the bar, and a ToolStripMenuItem parent
    ''' makes it a submenu entry. The MenuStrip test runs first. Any other object, including Nothing
    ''' (TryCast yields Nothing), returns MenuNotAllowedInChildWidget and adds nothing.
    ''' </summary>
    Public Function AddToParent(ByVal parent As Object) As Errors Implements IWidget.AddToParent
        Dim ms As MenuStrip = TryCast(parent, MenuStrip)
        If ms IsNot Nothing Then
            ms.Items.Add(Me)
            Return Errors.Success
        End If
        Dim tsmi As ToolStripMenuItem = TryCast(parent, ToolStripMenuItem)
        If tsmi IsNot Nothing Then
            tsmi.DropDownItems.Add(Me)
            Return Errors.Success
        End If
        Return Errors.MenuNotAllowedInChildWidget
    End Function

    Public ReadOnly Property PropertyNames() As String() Implements IWidget.PropertyNames
        Get
            Return VisibleProperties
        End Get
    End Property

    Public Shared ReadOnly Property WidgetName() As String
        Get
            Return "Menu Button"
        End Get
    End Property

    ''' <summary>
    ''' Keeps the descriptors from pdc whose Name appears in VisibleProperties, in pdc's order, with
    ''' a case-sensitive match. Names with no matching descriptor are silently absent, and the
    ''' result may be empty.
    ''' </summary>
    Private Function FilterProperties(ByVal pdc As PropertyDescriptorCollection) As PropertyDescriptorCollection
        Dim newlist As New List(Of String)
        For Each prop As String In VisibleProperties
            newlist.Add(prop)
        Next
        Dim propertydescriptors As New PropertyDescriptorCollection(Nothing)
        For Each p As PropertyDescriptor In pdc
            If newlist.Contains(p.Name) Then
                propertydescriptors.Add(p)
            End If
        Next

        Return propertydescriptors
    End Function
#Region "ICustomTypeDescriptor"
    ''' <summary>
    ''' Each member passes True for noCustomTypeDesc so that TypeDescriptor reflects over the type
    ''' directly instead of calling back into this interface, which would recurse. Only the two
    ''' GetProperties overloads are filtered; attributes, events and the default property come back
    ''' unfiltered.
    ''' </summary>
    Public Function GetAttributes() As AttributeCollection Implements ICustomTypeDescriptor.GetAttributes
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
        ' The attribute filter is applied by TypeDescriptor first, and the name whitelist is
        ' applied to what remains.
        Return FilterProperties(TypeDescriptor.GetProperties(Me, attributes, True))
    End Function

    Public Function GetProperties() As System.ComponentModel.PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
        Return FilterProperties(TypeDescriptor.GetProperties(Me, True))
    End Function

    ''' <summary>
    ''' Every property, including inherited ones, is reported as owned by this instance.
    ''' </summary>
    Public Function GetPropertyOwner(ByVal pd As System.ComponentModel.PropertyDescriptor) As Object Implements ICustomTypeDescriptor.GetPropertyOwner
        Return Me
    End Function
#End Region

    Public Property HelpFile() As String
        Get
            Return m_helpFile
        End Get
        Set(ByVal value As String)
            m_helpFile = value
        End Set
    End Property

    Public Property HelpTopic() As String
        Get
            Return m_helpTopic
        End Get
        Set(ByVal value As String)
            m_helpTopic = value
        End Set
    End Property

    Public Property UserData() As String
        Get
            Return m_userData
        End Get
        Set(ByVal value As String)
            m_userData = value
        End Set
    End Property

    Public ReadOnly Property Version() As String
        Get
            Return m_Version
        End Get
    End Property

    ''' <summary>
    ''' The text before the first tab becomes Text and the remainder becomes
    ''' ShortcutKeyDisplayString. For example, "Open" &amp; vbTab &amp; "Ctrl+O" gives Text "Open"
    ''' and display "Ctrl+O". With no tab, or with nothing after the tab, the existing display
    ''' string is kept. The getter returns only Text, so the shortcut part does not round-trip. A
    ''' Nothing value fails at IndexOf.
    ''' </summary>
    Public Property Label() As String
        Get
            Return Text
        End Get
        Set(ByVal value As String)
            Dim tabindex As Integer
            Dim l As String = value
            Dim KeyDisplay As String = String.Empty
            tabindex = value.IndexOf(vbTab)
            If tabindex > -1 Then
                l = value.Substring(0, tabindex)
                KeyDisplay = value.Substring(tabindex + 1)
                If Not String.IsNullOrEmpty(KeyDisplay) Then
                    ShortcutKeyDisplayString = KeyDisplay
                End If
            End If
            Text = l
        End Set
    End Property

    ''' <summary>
    ''' Maps straight onto Enabled, so a disabled item greys out and stops raising Click.
    ''' </summary>
    Public Property Sensitive() As Boolean
        Get
            Return Enabled
        End Get
        Set(ByVal value As Boolean)
            Enabled = value
        End Set
    End Property

    ''' <summary>
    ''' Every click is reported as activation code 0, named "ACTIVATED", with this instance as the
    ''' source.
    ''' </summary>
    Private Sub WMenuButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
        WidgetManagement.BPW_log_event(Me, EVENT_ACTIVATED, "ACTIVATED")
    End Sub

    ''' <summary>
    ''' Required by IWidget; hosts may call it at any time, since it changes no state.
    ''' </summary>
    Sub Initialize() Implements IWidget.Initialize
        'base menuitem takes care of initialization
    End Sub
End Class
