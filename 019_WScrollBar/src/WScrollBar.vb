Imports Sys = System
Imports Scr = System.Windows.Forms

<Sys.Drawing.ToolboxBitmapAttribute(GetType(WScrollBar), "ScrollBar.ico")> _
Public Class WScrollBar
  Inherits HVScrollBar
  Implements Sys.ComponentModel.ICustomTypeDescriptor, WidgetControl.IWidget, WidgetControl.IGenericAttributes, WidgetControl.IDialogAttributes

#Region " Constructor "

  Public Sub New()
    ' AutoSize is switched off before the width is set, so the fixed width below is what the
    ' widget starts with.
    Me.AutoSize = False
    ' Width resolves to this class's own Width property, not the one on the base control. So
    ' even in the constructor the 20 goes through WidgetSharedLibrary.DialogWidth.
    Me.Width = 20
  End Sub

  Public Sub Initialize() Implements WidgetControl.IWidget.Initialize
    'One does this to establish default values for properties that cannot
    'be made defaults via the specified default values in the widget defn.
    'Title defaults to zero-length, which results in the default title
    'if we do not change it.  However, a 0-length title in the widget defn
    'causes this property to be ignored by the engine!!!  Therefore, we
    'Must set the Title in code.
    Title = "Scrollbar"
  End Sub

  Private ReadOnly Property ImmediateParentForm() As Scr.Form
    Get
      Return Me.FindForm()
    End Get
  End Property

  ''' <summary>
  ''' KeyData includes modifier keys, so Shift+F1 or Ctrl+F1 do not match the test below. Only a
  ''' plain F1 asks for help.
  ''' </summary>
  Private Sub WScrollBar_KeyDown(ByVal sender As Object, ByVal e As Scr.KeyEventArgs) Handles Me.KeyDown
    '  Note that most widgets need to be able to pass on the F1 Help request
    '  if your widget is a container, you can safely ignore this function.
    '  That is, you usually will not need this onKeyDown() function in
    '  containers.
    If (e.KeyData = Scr.Keys.F1) Then
      '  We'd shouldn't get the F1 key unless this widget has focus.  Even
      '   if it does, the user might have set up to ignore F1 help requests.
      If (WidgetControl.WidgetManagement.ShowContextHelpOnF1()) Then
        '  Just call the library routine.
        WidgetControl.WidgetSharedLibrary.ShowContextHelp(Me, Me.WidgetName)
      End If
    End If
  End Sub

  Public Shared ReadOnly Property WidgetName() As String
    Get
      ' WidgetName is the name passed to ShowContextHelp when F1 is pressed.
      Return "ScrollBar"
    End Get
  End Property

#End Region

#Region "Misc"
  ''' <summary>
  ''' ID and SysID start at 0 until the engine or the designer assigns them.
  ''' </summary>
  Private m_ID As Short = CType(0, Short)

  Private m_SysID As Short = CType(0, Short)

#Region " Custom Property stuff"

  ''' <summary>
  ''' This one array drives both the engine's property list and the designer filter. Each entry
  ''' must match a public property name exactly, or that property disappears from the designer.
  ''' Order matters to the engine through PropertyNames.
  ''' </summary>
  Private VisibleProperties() As String = _
    {"Background", "Border", "DirectMove", "Closeable", "Height", "HelpFile", "HelpTopic", "InsideHeight", "InsideWidth", "MajorIncrement", _
     "Maximizable", "Maximum", "Minimizable", "Minimum", "MinorIncrement", "Movable", "Orientation", "Resizable", "RestoreScreen", _
     "StackingOrder", "SystemMenu", "SystemMenuCount", "SystemMenuEvent", "TabStop", "Title", "UserData", "Value", "Version", "Visible", _
     "Width", "X", "Y", "Location", "Size"}

  ''' <summary>
  ''' This is the interface to the ID column in the self-defined widget defn table.
  ''' </summary>
  ''' <value></value>
  ''' <returns>The ID for the current widget (must be unique)</returns>
  ''' <remarks>ID and SysId are the only visible items in the self-defined
  ''' widget definition table, which is where one registers widgets with CMW.</remarks>
  <Sys.ComponentModel.Browsable(False)> _
  Public Property ID() As Short Implements WidgetControl.IWidget.ID
    Get
      Return Me.m_ID
    End Get
    Set(ByVal newValue As Short)
      Me.m_ID = newValue
    End Set
  End Property

  ''' <summary>
  ''' Interface to the SysID column in the self-defined widget defn table.
  ''' </summary>
  ''' <value></value>
  ''' <returns>The ID of the System Group for this widget.</returns>
  ''' <remarks>ID and SysId are the only visible items in the self-defined
  ''' widget definition table, which is where one registers widgets with CMW.</remarks>
  <Sys.ComponentModel.Browsable(False)> _
  Public Property SysID() As Short Implements WidgetControl.IWidget.SysID
    Get
      Return Me.m_SysID
    End Get
    Set(ByVal newValue As Short)
      Me.m_SysID = newValue
    End Set
  End Property

#Region "Trap undefined attributes"

  <Sys.ComponentModel.Browsable(False)> _
  Public Property Attribute(ByVal name As String) As Object Implements WidgetControl.IWidget.Attribute
    Get
      Return WidgetControl.WidgetSharedLibrary.Attribute(Me, name)
    End Get
    Set(ByVal value As Object)
      WidgetControl.WidgetSharedLibrary.Attribute(Me, name) = value
    End Set
  End Property

  <Sys.ComponentModel.Browsable(False)> _
  Public ReadOnly Property AttributeType(ByVal name As String) As Sys.Type Implements WidgetControl.IWidget.AttributeType
    Get
      Return WidgetControl.WidgetSharedLibrary.AttributeType(Me, name)
    End Get
  End Property

  <Sys.ComponentModel.Browsable(False)> _
  Public ReadOnly Property HasAttribute(ByVal name As String) _
    As Boolean Implements WidgetControl.IWidget.HasAttribute
    Get
      Return WidgetControl.WidgetSharedLibrary.HasAttribute(Me, name)
    End Get
  End Property

#End Region

  ''' <summary>
  ''' Returns a fixed list of the public properties of the widget in a specific
  ''' prescribed order.  If you are not explicitl returning values for any of the
  ''' properties on this list, then there is probably an error somewhere higher
  ''' in the class hierarchy.
  ''' </summary>
  ''' <value></value>
  ''' <returns>An array containing the list of the public properties 
  ''' of the classes which are exposed to the runtime engine.</returns>
  ''' <remarks>All your public properties might often not all be included in the ordered
  ''' list returned by this property.</remarks>
  <Sys.ComponentModel.Browsable(False)> _
  Public ReadOnly Property PropertyNames() As String() Implements WidgetControl.IWidget.PropertyNames
    Get
      ' Returns the field itself rather than a copy, so a caller that edits the array also
      ' changes what FilterProperties keeps.
      Return Me.VisibleProperties
    End Get
  End Property

  ''' <summary>
  ''' Indicates whether a widget creates a window.
  ''' </summary>
  ''' <value></value>
  ''' <remarks>Containers (eg ScreenSectionWindow), menus (eg FloatMenu), and windowed controls
  ''' (eg BPWScrollBar) return true for this property.</remarks>
  Public Shared ReadOnly Property CreatesWindow() As Boolean
    Get
      Return True
    End Get
  End Property

  ''' <summary>
  ''' This method lets one can interrogate the class
  ''' to find out if the widget can be attached
  ''' to the specifed parent.
  ''' </summary>
  ''' <param name="parent"></param> 
  ''' <returns>Error #ParentWidgetDoesNotSupportChild (562)</returns>
  ''' <remarks></remarks>
  Public Function AddToParent(ByVal parent As Object) As WidgetControl.Errors _
    Implements WidgetControl.IWidget.AddToParent

    ' Every parent is refused with the same error, whatever object, or Nothing, is passed.
    Return WidgetControl.Errors.ParentWidgetDoesNotSupportChild
  End Function

#End Region

#End Region

#Region " Interface Methods, Properties and Events "

#Region "System.ComponentModel.ICustomTypeDescriptor"

  ''' <summary>
  ''' Keeps only the descriptors whose Name appears in VisibleProperties. The match is exact and
  ''' case-sensitive. The result follows the order of the incoming collection, not the order of
  ''' VisibleProperties. A listed name with no matching property is simply left out, and an empty
  ''' input gives an empty collection.
  ''' </summary>
  Private Overloads Function FilterProperties(ByVal pdc As Sys.ComponentModel.PropertyDescriptorCollection) _
                                            As Sys.ComponentModel.PropertyDescriptorCollection

    ' The lookup list is rebuilt on every call, so a change to VisibleProperties shows up on the
    ' next query without any cache to clear.
    Dim AttributeNames As New List(Of String)
    For Each strName As String In Me.VisibleProperties
      AttributeNames.Add(strName)
    Next

    Dim pdcReturn As Sys.ComponentModel.PropertyDescriptorCollection
    pdcReturn = New Sys.ComponentModel.PropertyDescriptorCollection(New Sys.ComponentModel.PropertyDescriptor() {})
    Dim pd As Sys.ComponentModel.PropertyDescriptor
    For Each pd In pdc
      If AttributeNames.Contains(pd.Name) Then
        pdcReturn.Add(pd)
      End If
    Next
    Return pdcReturn
  End Function

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Returns a collection of custom attributes
  ''' for this instance of a component.
  ''' </summary>
  ''' <returns>An AttributeCollection containing the attributes
  ''' for this object.</returns>
  ''' -----------------------------------------------------------------------------
  Public Function GetAttributes() As Sys.ComponentModel.AttributeCollection Implements Sys.ComponentModel.ICustomTypeDescriptor.GetAttributes

    Return Sys.ComponentModel.TypeDescriptor.GetAttributes(Me, True)

  End Function

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Returns the class name of this instance of a component.
  ''' </summary>
  ''' <returns>The class name of the object, or a null reference 
  ''' (Nothing in Visual Basic) if the class does not have a name.</returns>
  ''' -----------------------------------------------------------------------------
  Public Function GetClassName() As String Implements Sys.ComponentModel.ICustomTypeDescriptor.GetClassName

    Return Sys.ComponentModel.TypeDescriptor.GetClassName(Me, True)

  End Function

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Returns the name of this instance of a component.
  ''' </summary>
  ''' <returns>The name of the object, or a null reference 
  ''' (Nothing in Visual Basic) if the object does not have
  ''' a name.</returns>
  ''' -----------------------------------------------------------------------------
  Public Function GetComponentName() As String Implements Sys.ComponentModel.ICustomTypeDescriptor.GetComponentName

    Return Sys.ComponentModel.TypeDescriptor.GetComponentName(Me, True)

  End Function

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Returns a type converter for this instance of a component.
  ''' </summary>
  ''' <returns>A TypeConverter that is the converter for this object, 
  ''' or a null reference (Nothing in Visual Basic) if there 
  ''' is no TypeConverter for this object.</returns>
  ''' -----------------------------------------------------------------------------
  Public Function GetConverter() As Sys.ComponentModel.TypeConverter Implements Sys.ComponentModel.ICustomTypeDescriptor.GetConverter

    Return Sys.ComponentModel.TypeDescriptor.GetConverter(Me, True)

  End Function

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Returns the default event for this instance of a component.
  ''' </summary>
  ''' <returns>An EventDescriptor that represents the default event for 
  ''' this object, or a null reference (Nothing in 
  ''' Visual Basic) if this object has no events.</returns>
  ''' -----------------------------------------------------------------------------
  Public Function GetDefaultEvent() As Sys.ComponentModel.EventDescriptor Implements Sys.ComponentModel.ICustomTypeDescriptor.GetDefaultEvent

    Return Sys.ComponentModel.TypeDescriptor.GetDefaultEvent(Me, True)

  End Function

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Returns the default property for this instance of a component.
  ''' </summary>
  ''' <returns>A PropertyDescriptor that represents the default 
  ''' property for this object, or a null reference 
  ''' (Nothing in Visual Basic) if this object has no 
  ''' properties.</returns>
  ''' -----------------------------------------------------------------------------
  Public Function GetDefaultProperty() As Sys.ComponentModel.PropertyDescriptor Implements Sys.ComponentModel.ICustomTypeDescriptor.GetDefaultProperty

    Return Sys.ComponentModel.TypeDescriptor.GetDefaultProperty(Me, True)

  End Function

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Returns an editor of the specified type for this instance of a component.
  ''' </summary>
  ''' <param name="editorBaseType">A Type that represents the editor for this 
  ''' object.</param>
  ''' <returns>An Object of the specified type that is the editor for this 
  ''' object, or a null reference (Nothing in Visual Basic) if the editor
  ''' cannot be found.</returns>
  ''' -----------------------------------------------------------------------------
  Public Function GetEditor(ByVal editorBaseType As Sys.Type) As Object Implements Sys.ComponentModel.ICustomTypeDescriptor.GetEditor

    Return Sys.ComponentModel.TypeDescriptor.GetEditor(Me, editorBaseType, True)

  End Function

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Returns the events for this instance of a component using the 
  ''' specified attributes as a filter.
  ''' </summary>
  ''' <param name="attributes">An array of type Attribute that is used as a 
  ''' filter.</param>
  ''' <returns>An EventDescriptorCollection that represents the filtered 
  ''' events for this component instance.</returns>
  ''' -----------------------------------------------------------------------------
  Public Function GetEvents(ByVal attributes() As Sys.Attribute) As Sys.ComponentModel.EventDescriptorCollection Implements Sys.ComponentModel.ICustomTypeDescriptor.GetEvents

    Return Sys.ComponentModel.TypeDescriptor.GetEvents(Me, attributes, True)

  End Function

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Returns the events for this instance of a component.
  ''' </summary>
  ''' <returns>An EventDescriptorCollection that represents the events 
  ''' for this component instance.</returns>
  ''' -----------------------------------------------------------------------------
  Public Function GetEvents() As Sys.ComponentModel.EventDescriptorCollection Implements Sys.ComponentModel.ICustomTypeDescriptor.GetEvents

    Return Sys.ComponentModel.TypeDescriptor.GetEvents(Me, True)

  End Function

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Returns the properties for this instance of a component using the 
  ''' attribute array as a filter.
  ''' </summary>
  ''' <param name="attributes">An array of type Attribute that is used as a 
  ''' filter.</param>
  ''' <returns>A PropertyDescriptorCollection that represents the 
  ''' filtered properties for this component instance.</returns>
  ''' -----------------------------------------------------------------------------
  Public Function GetProperties(ByVal attributes() As Sys.Attribute) As Sys.ComponentModel.PropertyDescriptorCollection Implements Sys.ComponentModel.ICustomTypeDescriptor.GetProperties

    ' Passing True makes TypeDescriptor ignore this class's own ICustomTypeDescriptor members.
    ' Without it, the call would come back into GetProperties and recurse until the stack
    ' overflows. The other TypeDescriptor calls in this region pass True for the same reason.
    Return FilterProperties(Sys.ComponentModel.TypeDescriptor.GetProperties(Me, attributes, True))

  End Function

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Returns the properties for this instance of a component.
  ''' </summary>
  ''' <returns>A PropertyDescriptorCollection that represents the 
  ''' properties for this component instance.</returns>
  ''' -----------------------------------------------------------------------------
  Public Function GetProperties() As Sys.ComponentModel.PropertyDescriptorCollection Implements Sys.ComponentModel.ICustomTypeDescriptor.GetProperties

    ' Both GetProperties overloads filter, so the property grid only ever offers the names in
    ' VisibleProperties. Events, attributes and the default property are passed through
    ' unfiltered.
    Return FilterProperties(Sys.ComponentModel.TypeDescriptor.GetProperties(Me, True))

  End Function

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Returns an object that contains the property described by the 
  ''' specified property descriptor.
  ''' </summary>
  ''' <param name="pd">A PropertyDescriptor that represents the property 
  ''' whose owner is to be found.</param>
  ''' <returns>An Object that represents the owner of the specified 
  ''' property.</returns>
  ''' -----------------------------------------------------------------------------
  Public Function GetPropertyOwner(ByVal pd As Sys.ComponentModel.PropertyDescriptor) As Object Implements Sys.ComponentModel.ICustomTypeDescriptor.GetPropertyOwner

    ' Every descriptor, including those inherited from base classes, is reported as owned by
    ' this instance.
    Return Me

  End Function

#End Region

#Region " WidgetControl.IWidget "
  ''' <summary>
  '''  The .NET color to be used for the Background attribute.  Note that within a BPW application,
  ''' this property is stored in the BPWBackColor and should be set ONLY through the BPWBackColor,
  ''' which will cause this property to be eventually set.
  ''' </summary>
  <Sys.ComponentModel.CategoryAttribute("Behavior")> _
  Public Property Background() As Sys.Drawing.Color _
      Implements WidgetControl.IGenericAttributes.Background
    Get
      ' Background bypasses the shared library and reads and writes the base BackColor directly.
      Return MyBase.BackColor
    End Get
    Set(ByVal value As Sys.Drawing.Color)
      MyBase.BackColor = value
    End Set
  End Property

  ''' <summary>
  ''' Cleaned up implementation of determining Focus state.
  ''' </summary>
  <Sys.ComponentModel.Browsable(False)> _
  Public Property Focus() As Boolean Implements WidgetControl.IGenericAttributes.Focus
    Get
      Return Me.Focused
    End Get
    Set(ByVal value As Boolean)
      ' FindForm returns Nothing when the widget is not on a form. In that case TryCast also
      ' yields Nothing and the ElseIf test is evaluated.
      Dim frmContained As WidgetControl.ContainedForm = TryCast(Me.ImmediateParentForm, WidgetControl.ContainedForm)
      ' On a ContainedForm both True and False are passed on as ApplicationFocus. On any other
      ' form only True has an effect, and False is ignored.
      If frmContained IsNot Nothing Then
        'Handles situation where this contained form is within another
        'contained form whose own ApplicationFocus is false.  This latter
        'example was discovered on a Windows 2000 system where TAB key
        'moved focus from the first contained window to the second contained
        'window, even though the second contained window was the document
        'widget of a non-focused FloatDocManager widget.
        'Analogy: In Windows, clicking on a button
        'Activates the button's containing window if it was not active, but
        ' does not set the focus to the button receiving the click.
        frmContained.ApplicationFocus = value
      ElseIf value AndAlso Me.ImmediateParentForm IsNot Nothing Then
        'Added To promote a user-defined widget's container form to have
        'the Focus when the widget received focus.  Earlier this parent
        'form was undeservedly losing its Focus after showing BPWFloatMessage
        'with its SuppressChangeFocus property set to False.
        Me.ImmediateParentForm.Focus()
      End If
    End Set
  End Property

  ''' <summary>
  '''  The height of the widget
  ''' </summary>
  Public Property Height() As Integer _
      Implements WidgetControl.IGenericAttributes.Height
    Get
      Return WidgetControl.WidgetSharedLibrary.DialogHeight(Me)
    End Get
    Set(ByVal value As Integer)
      WidgetControl.WidgetSharedLibrary.DialogHeight(Me) = value
    End Set
  End Property

  ''' <summary>
  ''' The help file name used when you hit F1 on a widget.
  ''' </summary>
  ''' <value>The file name of the windows 4.0 .CHM help file to be launched by this widget.
  ''' </value>
  <Sys.ComponentModel.CategoryAttribute("Application Specific")> _
  Public Property HelpFile() As String Implements WidgetControl.IGenericAttributes.HelpFile
    Get
      Return Me.m_helpFile
    End Get
    Set(ByVal value As String)
      Me.m_helpFile = value
    End Set
  End Property
  Private m_helpFile As String

  ''' <summary>
  ''' The help Topic name if you  hit F1 on a widget.
  ''' </summary>
  ''' <value>The topic in the windows 4.0 .CHM help file to be shown by this widget.
  ''' </value>
  <Sys.ComponentModel.CategoryAttribute("Application Specific")> _
  Public Property HelpTopic() As String Implements WidgetControl.IGenericAttributes.HelpTopic
    Get
      Return Me.m_helpTopic
    End Get
    Set(ByVal value As String)
      Me.m_helpTopic = value
    End Set
  End Property
  Private m_helpTopic As String

  ''' <summary>
  '''  The vertical space BPW has to display widgets within the physical form.
  ''' </summary>
  Public ReadOnly Property InsideHeight() As Integer _
      Implements WidgetControl.IGenericAttributes.InsideHeight
    Get
      Dim value As Integer = Me.ClientSize.Height
      ' A level-0 widget reports the client area of its form instead of its own. It must
      ' therefore be on a form when this is read, and the same applies to InsideWidth.
      If WidgetControl.WidgetSharedLibrary.IsLevel0Widget(Me) Then
        value = Me.ImmediateParentForm.ClientSize.Height
      End If

      Return value
    End Get
  End Property

  ''' <summary>
  '''  The Horizontal space BPW has to display widgets within the physical form.
  ''' </summary>
  Public ReadOnly Property InsideWidth() As Integer _
      Implements WidgetControl.IGenericAttributes.InsideWidth
    Get
      Dim value As Integer = Me.ClientSize.Width
      ' Same rule as InsideHeight: a level-0 widget uses the form's client width.
      If WidgetControl.WidgetSharedLibrary.IsLevel0Widget(Me) Then
        value = Me.ImmediateParentForm.ClientSize.Width
      End If

      Return value
    End Get
  End Property

  Public Property RestoreScreen() As Boolean Implements WidgetControl.IGenericAttributes.RestoreScreen
    Get
      Return False
    End Get
    Set(ByVal value As Boolean)

    End Set
  End Property

  ''' <summary>
  '''  Controls that touch the actual form are expected to assign the correct stacking order based
  '''  upon the array order.
  ''' </summary>
  <Sys.ComponentModel.Browsable(False)> _
  Public Property StackingOrder() As Integer Implements WidgetControl.IGenericAttributes.StackingOrder
    Get
      ' The index is this control's position in the parent's Controls collection, and index 0 is
      ' the front of the z-order. With no parent the getter ends without a Return, so it yields
      ' 0, the same value as the front-most child.
      If Me.Parent IsNot Nothing Then
        Return Me.Parent.Controls.IndexOf(Me)
      End If

    End Get
    Set(ByVal value As Integer)
      If Me.Parent IsNot Nothing Then
        ' With no parent the value is dropped. Set a parent before StackingOrder for the value
        ' to take effect.
        Me.Parent.Controls.SetChildIndex(Me, value)
      End If
    End Set
  End Property

  ''' <summary>
  '''  Userdata exists on every widget to enable the application developer to add their own
  '''  property to the dainmic property list.  This property will not go away and should not
  '''  be used for any other purpose.
  ''' </summary>
  <Sys.ComponentModel.CategoryAttribute("Behavior")> _
  Public Property UserData() As String Implements WidgetControl.IGenericAttributes.UserData
    Get
      Return Me.m_userData
    End Get
    Set(ByVal value As String)
      Me.m_userData = value
    End Set
  End Property
  Private m_userData As String

  ''' <summary>
  '''  The Author must identify the version of the registered widget correctly so that the end user
  '''  will be able to determine if the version of the code is compatible with the Blueprint functionality.
  '''  normally the first digit should reflect blueprint screens.  Then the rest is the Author's own
  '''  revision number.
  ''' </summary>
  Public ReadOnly Property Version() As String Implements WidgetControl.IGenericAttributes.Version
    Get
      Return Me.m_Version
    End Get
  End Property
  Private Const m_Version As String = "10.0" ' This version number is equivelent to this widget version developed using BPW version 10.0

  ''' <summary>
  ''' Sets the hide or show property of a form and all Icons and labels contained within it.
  ''' Similar to Visible except that the Icons and labels will be hidden regardless of the
  ''' state of their visible properties when the display of the BPWPanel becomes visible.
  ''' </summary>
  <Sys.ComponentModel.CategoryAttribute("Behavior")> _
  Public Property Visible() As Boolean _
      Implements WidgetControl.IGenericAttributes.Visible
    Get
      ' Reads come straight from the base control, while writes go through the shared library. A
      ' value read back therefore reflects whatever the library finally did to the control.
      Return MyBase.Visible
    End Get
    Set(ByVal value As Boolean)
      WidgetControl.WidgetSharedLibrary.Visible(Me) = value
    End Set
  End Property

  ''' <summary>
  ''' Indicates the Width of the widget.
  ''' </summary>
  Public Property Width() As Integer _
      Implements WidgetControl.IGenericAttributes.Width
    Get
      Return WidgetControl.WidgetSharedLibrary.DialogWidth(Me)
    End Get
    Set(ByVal value As Integer)
      WidgetControl.WidgetSharedLibrary.DialogWidth(Me) = value
    End Set
  End Property

  ''' <summary>
  ''' Returns/Sets the horizontal position relative to the left of the containing form of the widget in twips.
  ''' </summary>
  Public Property X() As Integer _
      Implements WidgetControl.IGenericAttributes.X
    Get
      Return WidgetControl.WidgetSharedLibrary.DialogX(Me)
    End Get
    Set(ByVal value As Integer)
      WidgetControl.WidgetSharedLibrary.DialogX(Me) = value
    End Set
  End Property

  ''' <summary>
  ''' Returns/Sets the vertical position of a widget
  ''' </summary>
  Public Property Y() As Integer _
      Implements WidgetControl.IGenericAttributes.Y
    Get
      Return WidgetControl.WidgetSharedLibrary.DialogY(Me)
    End Get
    Set(ByVal value As Integer)
      WidgetControl.WidgetSharedLibrary.DialogY(Me) = value
    End Set
  End Property

#End Region

#Region " WidgetControl.IDialogAttributes "

  ''' <summary>
  ''' Any widget can optionally have a border.
  ''' Note that the BorderStyle property of a Form is an enum, not a boolean!
  ''' </summary>
  ''' <remarks>This is NOT a property in WidgetControl.IDialogAttributes.</remarks>
  <Sys.ComponentModel.CategoryAttribute("Appearance")> _
  Public Property Border() As Boolean Implements WidgetControl.IGenericAttributes.Border
    Get
      Return Me.m_border
    End Get
    Set(ByVal value As Boolean)
      Me.m_border = value
    End Set
  End Property
  Private m_border As Boolean = False

  ''' <summary>
  ''' is the widget closeable
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  <Sys.ComponentModel.CategoryAttribute("Behavior")> _
  Public Property Closeable() As Boolean
    Get
      Return WidgetControl.WidgetSharedLibrary.Closable(Me)
    End Get
    Set(ByVal value As Boolean)
      WidgetControl.WidgetSharedLibrary.Closable(Me) = value
    End Set
  End Property

  ''' <summary>
  ''' is the widget maximizable
  ''' </summary>
  <Sys.ComponentModel.CategoryAttribute("Behavior")> _
  Public Property Maximizable() As Boolean Implements WidgetControl.IDialogAttributes.Maximizable
    Get
      Return WidgetControl.WidgetSharedLibrary.Maximizable(Me)
    End Get
    Set(ByVal value As Boolean)
      WidgetControl.WidgetSharedLibrary.Maximizable(Me) = value
    End Set
  End Property

  ''' <summary>
  ''' is the widget minimizable
  ''' </summary>
  <Sys.ComponentModel.CategoryAttribute("Behavior")> _
  Public Property Minimizable() As Boolean Implements WidgetControl.IDialogAttributes.Minimizable
    Get
      Return WidgetControl.WidgetSharedLibrary.Minimizable(Me)
    End Get
    Set(ByVal value As Boolean)
      WidgetControl.WidgetSharedLibrary.Minimizable(Me) = value
    End Set
  End Property

  ''' <summary>
  ''' is the widget movable
  ''' </summary>
  Public Property Movable() As Boolean Implements WidgetControl.IDialogAttributes.Movable
    Get
      Return WidgetControl.WidgetSharedLibrary.Movable(Me)
    End Get
    Set(ByVal value As Boolean)
      WidgetControl.WidgetSharedLibrary.Movable(Me) = value
    End Set
  End Property

  ''' <summary>
  ''' is this widget resizeable
  ''' </summary>
  Public Property Resizable() As Boolean Implements WidgetControl.IDialogAttributes.Resizable
    Get
      Return WidgetControl.WidgetSharedLibrary.Resizable(Me)
    End Get
    Set(ByVal value As Boolean)
      WidgetControl.WidgetSharedLibrary.Resizable(Me) = value
    End Set
  End Property

  ''' <summary>
  ''' The array of the system menu buttons which are being shown
  ''' </summary>
  Public Property SystemMenu() As String() Implements WidgetControl.IDialogAttributes.SystemMenu
    Get
      Return WidgetControl.WidgetSharedLibrary.SystemMenu(Me)
    End Get
    Set(ByVal value As String())
      WidgetControl.WidgetSharedLibrary.SystemMenu(Me) = value
    End Set
  End Property

  Public Property S_SYS_MENU() As String Implements WidgetControl.IDialogAttributes.S_SYS_MENU
    Get
      ' Returns the first system menu entry, or an empty string when the menu has no entries.
      If SystemMenu.Length = 0 Then
        Return String.Empty
      Else
        Return SystemMenu(0)
      End If

    End Get
    Set(ByVal Value As String)
      ' Replaces the whole system menu with a one-element array. For example, {"Close", "Move"}
      ' followed by S_SYS_MENU = "Help" leaves just {"Help"}.
      Dim strs As New List(Of String)
      strs.Add(Value)
      SystemMenu = strs.ToArray
    End Set
  End Property

  <Sys.ComponentModel.Browsable(False)> _
  Public Property A_SYS_MENU() As String() Implements WidgetControl.IDialogAttributes.A_SYS_MENU
    Get
      ' This is another name for SystemMenu: reads and writes go to the same shared library
      ' storage.
      Return SystemMenu
    End Get
    Set(ByVal value As String())
      SystemMenu = value
    End Set
  End Property

  ''' <summary>
  ''' The number of System Menu buttons which are being shown
  ''' </summary>
  <Sys.ComponentModel.Browsable(False)> _
  Public ReadOnly Property SystemMenuCount() As Integer Implements WidgetControl.IDialogAttributes.SystemMenuCount
    Get
      Return WidgetControl.WidgetSharedLibrary.SystemMenuCount(Me)
    End Get
  End Property

  ''' <summary>
  ''' The event mask to fire when a system menu button is clicked
  ''' </summary>
  Public ReadOnly Property SystemMenuEvent() As Integer Implements WidgetControl.IDialogAttributes.SystemMenuEvent
    Get
      Return WidgetControl.WidgetSharedLibrary.SystemMenuEvent(Me)
    End Get
  End Property

  ''' <summary>
  ''' The Title property is only valid for top level widgets.
  ''' </summary>
  <Sys.ComponentModel.CategoryAttribute("BPW")> _
  Public Property Title() As String Implements WidgetControl.IDialogAttributes.Title
    Get
      Return WidgetControl.WidgetSharedLibrary.DialogTitle(Me)
    End Get
    Set(ByVal value As String)
      WidgetControl.WidgetSharedLibrary.DialogTitle(Me) = value
    End Set
  End Property

#End Region

#Region " Standard Non-Active BPW Botton Attributes "
#End Region

#Region " Standard BPW Active Botton Attributes "
#End Region

#Region "Standard BPW Widget Attributes "

  Public Property MajorIncrement() As Double
    Get
      ' LargeChange is an Integer, so this property only ever reads back whole numbers, whatever
      ' fraction was written.
      Return LargeChange
    End Get
    Set(ByVal value As Double)
      LargeChange = CInt(value)
    End Set
  End Property

  Public Property Maximum() As Double
    Get
      Return MyBase.Maximum
    End Get
    Set(ByVal value As Double)
      MyBase.Maximum = CInt(value)
    End Set
  End Property

  Public Property Minimum() As Double
    Get
      Return MyBase.Minimum
    End Get
    Set(ByVal value As Double)
      MyBase.Minimum = CInt(value)
    End Set
  End Property

  Public Property MinorIncrement() As Double
    Get
      Return SmallChange
    End Get
    Set(ByVal value As Double)
      SmallChange = CInt(value)
    End Set
  End Property

  Public Property Orientation() As ScrollBarOrientation
    Get
      ' Anything other than Horizontal in the base is reported as Vertical.
      If MyBase.Orientation = Scr.Orientation.Horizontal Then
        Return ScrollBarOrientation.Horizontal
      End If
      Return ScrollBarOrientation.Vertical
    End Get
    Set(ByVal value As ScrollBarOrientation)
      If value = ScrollBarOrientation.Horizontal Then
        MyBase.Orientation = Scr.Orientation.Horizontal
        ' Height and Width here are this class's properties, so the new thickness goes through
        ' the shared library. Only the thickness across the bar is forced to 20, matching the
        ' constructor's width. The length along the bar keeps its old value. The orientation is
        ' changed before the thickness is applied.
        Height = 20
      Else
        MyBase.Orientation = Scr.Orientation.Vertical
        Width = 20
      End If
    End Set
  End Property

  Public Property Value() As Double
    Get
      Return MyBase.Value
    End Get
    Set(ByVal value As Double)
      ' The Double is rounded to an Integer with CInt, which rounds halves to the even
      ' neighbour. For example, 7.6 is stored as 8 and reads back as 8.0, 2.5 is stored as 2,
      ' and 3.5 as 4. The same rounding applies to Maximum, Minimum, MajorIncrement and
      ' MinorIncrement.
      MyBase.Value = CInt(value)
    End Set
  End Property

  ''' <summary>
  ''' Right shares the value 0 with Horizontal, and Up shares 1 with Vertical. Setting Right
  ''' behaves exactly like Horizontal, and the getter never tells the two names apart.
  ''' </summary>
  Public Enum ScrollBarOrientation As Integer
    Horizontal = 0
    Vertical = 1
    Right = 0
    Up = 1
  End Enum

#End Region

#End Region

#Region " BPW Trappable Events "

  ''' <summary>
  ''' These are the event codes passed to BPW_log_event. They are converted to Short at the call.
  ''' </summary>
  Private Const DONE As Integer = 0
  Private Const CHANGED As Integer = 1

  Private Sub WScrollBar_Scroll(ByVal sender As Object, ByVal e As Scr.ScrollEventArgs) Handles Me.Scroll
    ' Only EndScroll counts as DONE. Every other scroll type, including each thumb-track step,
    ' logs CHANGED. A single drag therefore logs many CHANGED events followed by one DONE.
    If e.Type = Scr.ScrollEventType.EndScroll Then
      WidgetControl.WidgetManagement.BPW_log_event(Me, CShort(DONE), "DONE")
    Else
      WidgetControl.WidgetManagement.BPW_log_event(Me, CShort(CHANGED), "CHANGED")
    End If
  End Sub

#End Region
End Class
