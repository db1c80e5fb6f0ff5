#Region "Usings"

Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Windows.Forms.Design
Imports WidgetControl

#End Region

#Region "NamespaceWBar"

#End Region

#Region "Description"

''' <summary>
'''         UserControl for WBar
''' </summary>
''' <remarks>
'''       This control requires the following references
'''       WidgetControl.dll  
''' </remarks>
#End Region

#Region "Attributes"
<ToolboxBitmap(GetType(WBar), "Bar.ico")> _
 Public Class WBar
#End Region

#Region "Interfaces and inheritance from base class"

    Inherits UserControl
    Implements ICustomTypeDescriptor, WidgetControl.IWidget, WidgetControl.IGenericAttributes, WidgetControl.IDialogAttributes

#End Region

#Region "Class variables"

    ''' <summary>
    ''' The controller assigns this value, and the widget only stores and returns it.
    ''' </summary>
    Private m_ID As Short = 0
    Private m_SysID As Short = 0
    'Widget version
    Private Const m_Version As String = "10.0"
    'Control Property names to visible to designers   
    Private VisibleProperties As String() = {"Appearance", "AlarmRanges", "AlarmType", "Background", "BarWidth", _
                                              "Border", "Closeable", "HelpFile", _
                                               "HelpTopic", "HighLimit", "HighPen", _
                                               "InsideHeight", "InsideWidth", "LimitsLine", _
                                               "Logarithmic", "LowLimit", "LowPen", "Maximizable", _
                                               "Maximum", "MiddlePen", "Minimizable", "Minimum", "Movable", _
                                               "Orientation", "Origin", "OriginPen", "Resizable", _
                                               "RestoreScreen", "StackingOrder", "SystemMenu", _
                                               "SystemMenuCount", "SystemMenuEvent", "Title", _
                                               "UserData", "Value", "Version", "Visible", "Width", _
                                               "X", "Y", "Location", "Size"}

    'Winforms specific
    Private m_border As Boolean = True
    'Unsupported by this control
    Private m_helpFile As String
    Private m_helpTopic As String
    Private m_userData As String
    Private m_appearance As WidgetControl.Appearance = WidgetControl.Appearance.Legacy
    'Widget Specific                   
    Private m_AlarmRanges As String = String.Empty
    Private m_AlarmType As BarAlarmType = BarAlarmType.Beep
    <Category("Value")> _
    Private Shadows m_barWidth As Integer = 25
    Private m_highLimit As Double = 32767
    Private m_highPen As Color = Color.Red
    Private m_limitsLine As Boolean = False
    Private m_logarithmic As Boolean = False
    Private m_lowLimit As Double = -32768
    Private m_lowPen As Color = Color.LimeGreen
    Private m_maximum As Double = 100
    Private m_middlePen As Color = Color.Yellow
    Private m_minimum As Double = 1
    Private m_barOrientation As WidgetControl.BarOrientation = WidgetControl.BarOrientation.Vertical
    Private m_origin As Double = -32768
    Private m_originPen As Color = Color.Black
    Private m_value As Double = 1

#End Region

#Region "New: Is used to create the object"

    ''' <summary>
    '''     Is used to create the object
    ''' </summary>
    ''' <remarks>
    '''       
    ''' </remarks>
    Public Sub New()
        'Do not change this routine
        SetStyle(ControlStyles.UserPaint Or _
                  ControlStyles.AllPaintingInWmPaint Or _
                  ControlStyles.OptimizedDoubleBuffer, True)
        DoubleBuffered = True
        ' Maximizable, Minimizable, Movable, Resizable, Height and Width here go through the
        ' shadowed properties into WidgetSharedLibrary, not straight to the base control.
        Maximizable = True
        Minimizable = False
        Movable = True
        Resizable = True
        ' The title is written straight to the shared library here; Initialize sets the same
        ' text again through Title when the widget is placed.
        WidgetControl.WidgetSharedLibrary.DialogTitle(Me) = "Bar"
        Height = 300
        Width = 150
    End Sub

#End Region

#Region "Startup"

    ''' <summary>
    '''     Is called when the widget is placed onto a form.
    ''' </summary>
    ''' <remarks>
    '''        This routine is called automatically and is used to prepare an instance of the widget
    ''' </remarks>
    Public Sub Initialize() Implements WidgetControl.IWidget.Initialize
        ' This runs when the widget is placed, after the constructor has finished.
        Title = "Bar"
    End Sub

#End Region

#Region "ImmediateParentForm"

    ''' <summary>
    '''         Property returns the appropriate immediate parent 
    ''' </summary>
    ''' <remarks>
    '''         
    ''' </remarks>
    Private ReadOnly Property ImmediateParentForm() As Form
        Get
            Return FindForm()
        End Get
    End Property

#End Region

#Region "Designer required properties"

#Region "ID"

    ''' <summary>
    '''         ID value used by the controller for message handling
    ''' </summary>
    ''' <remarks>
    '''         Do not change the name or type
    ''' </remarks>
    Public Property ID() As Short Implements WidgetControl.IWidget.ID
        Get
            Return m_ID
        End Get
        Set(ByVal value As Short)
            m_ID = value
        End Set
    End Property

#End Region

#Region "SysID"

    ''' <summary>
    '''         System Run-time ID  used by the controller for message handling
    ''' </summary>
    ''' <remarks>
    '''         Do not change the name or type
    ''' </remarks>
    Public Property SysID() As Short Implements WidgetControl.IWidget.SysID
        Get
            Return m_SysID
        End Get
        Set(ByVal value As Short)
            m_SysID = value
        End Set
    End Property

#End Region

#Region "Attribute: Gets generic related dialog attributes"

    ''' <summary>
    '''        Gets a dialog attribute by name
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Property Attribute(ByVal name As String) As Object Implements WidgetControl.IWidget.Attribute
        Get
            Return WidgetControl.WidgetSharedLibrary.Attribute(Me, name)
        End Get
        Set(ByVal value As Object)
            WidgetControl.WidgetSharedLibrary.Attribute(Me, name) = value
        End Set
    End Property

#End Region

#Region "AttributeType: Returns the property type of the property Name"

    ''' <summary>
    '''         Returns the type of an attribute
    ''' </summary>
    Public ReadOnly Property AttributeType(ByVal name As String) As Type Implements WidgetControl.IWidget.AttributeType
        Get
            Return WidgetControl.WidgetSharedLibrary.AttributeType(Me, name)
        End Get
    End Property

#End Region

#Region "HasAttribute: Returns if the widget has the property Name"

    ''' <summary>
    '''         Returns if the widget has and attribute of the passed value
    ''' </summary>
    Public ReadOnly Property HasAttribute(ByVal name As String) As Boolean Implements WidgetControl.IWidget.HasAttribute
        Get
            Return WidgetControl.WidgetSharedLibrary.HasAttribute(Me, name)
        End Get
    End Property

#End Region

#Region "AddToParent: Adds the widget to the passed parent"

    ''' <summary>
    '''    Used to place widget in parent container
    ''' </summary>
    Public Function AddToParent(ByVal parent As Object) As WidgetControl.Errors Implements WidgetControl.IWidget.AddToParent
        ' The widget never places itself; this answer asks the caller to embed it as a plain control.
        Return Errors.ParentWidgetDoesNotSupportChild
    End Function

#End Region

#Region "PropertyNames: Returns a list of the designer visible properties"

    ''' <summary>
    '''     Provide a list of visible properties for the designer
    ''' </summary>
    Public ReadOnly Property PropertyNames() As String() Implements WidgetControl.IWidget.PropertyNames
        Get
            ' The array itself is returned, so a change made through it also changes what
            ' FilterProperties lets through.
            Return VisibleProperties
        End Get
    End Property

#End Region

#Region "CreatesWindow: Indicates if the widget uses and underlying windows handle"

    ''' <summary>
    '''    Used to determine if the control has a underlying windows control that can be shared by the designer 
    '''    to communicate to the operator interface.
    ''' </summary>
    ''' <remarks>Do not change the name or type of this control</remarks>
    Public Shared ReadOnly Property CreatesWindow() As Boolean
        Get
            Return True                         'False if the widget is windowless (e.g. a timer)
        End Get
    End Property

#End Region

#Region "Name: Returns the name of the widget"

    ''' <summary>
    '''    Return the widget name
    ''' </summary>
    ''' <remarks>Do not change the name or type of this control</remarks>
    Public Shared ReadOnly Property WidgetName() As String
        Get
            ' This name is also the key passed to ShowContextHelp from the F1 and right-click
            ' handlers.
            Return "BAR"                        'Returns the Widget Name used by the designer
        End Get
    End Property

#End Region

#End Region

#Region "Implemented ICustomTypeDescriptor function for the designer properties"

#Region "FilterProperties: Filter the propertyollection according to VisibleProperties above"

    ''' <summary>
    '''     Used to reduce the number of properties publicly visible to the designer
    ''' </summary>
    ''' <remarks>
    '''       Property descriptors can be changed here
    '''       Don't call this function directly, it is used by the designer
    ''' </remarks>
    Private Function FilterProperties(ByVal pdc As PropertyDescriptorCollection) As PropertyDescriptorCollection
        Dim VisibleProperty As String
        Dim TmpPropertyList As List(Of String)
        Dim FilteredList As PropertyDescriptorCollection

        'Load the filter properties into a list of strings
        TmpPropertyList = New List(Of String)
        For Each VisibleProperty In VisibleProperties
            TmpPropertyList.Add(VisibleProperty)
        Next

        'Filter the requested properties
        FilteredList = New PropertyDescriptorCollection(New PropertyDescriptor(-1) {})
        ' Only descriptors whose name exactly matches an entry in VisibleProperties survive,
        ' and the match is case-sensitive. A new public property stays hidden from the
        ' designer until its name is added to that list. The result keeps the order of pdc,
        ' not the order of the list.
        For Each Item As PropertyDescriptor In pdc
            'Change the properties descriptors here if required
            If TmpPropertyList.Contains(Item.Name) Then FilteredList.Add(Item)
        Next
        Return FilteredList
    End Function

#End Region

#Region "Implemented ICustomTypeDescriptor Get support functions"

#Region "GetAttributes: Returns an attribute collection for the widget"

    ''' <summary>
    '''   Implements GetAttributes as required for the ICustomTypeDescriptor Interface
    ''' </summary>
    ''' <remarks>
    '''       Don't call this function directly, it is used by the designer
    ''' </remarks>
    Public Function GetAttributes() As System.ComponentModel.AttributeCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetAttributes
        Return TypeDescriptor.GetAttributes(Me, True)
    End Function

#End Region

#Region "GetClassName: Returns None"

    ''' <summary>
    '''   Implements GetClassName as required for the ICustomTypeDescriptor Interface
    ''' </summary>
    ''' <remarks>
    '''       Don't call this function directly, it is used by the designer
    ''' </remarks>
    Public Function GetClassName() As String Implements System.ComponentModel.ICustomTypeDescriptor.GetClassName
        Return TypeDescriptor.GetClassName(Me, True)
    End Function

#End Region

#Region "GetComponentName: Returns none"

    ''' <summary>
    '''   Implements GetComponentName as required for the ICustomTypeDescriptor Interface
    ''' </summary>
    ''' <remarks>
    '''       Don't call this function directly, it is used by the designer
    ''' </remarks>
    Public Function GetComponentName() As String Implements System.ComponentModel.ICustomTypeDescriptor.GetComponentName
        Return TypeDescriptor.GetComponentName(Me, True)
    End Function

#End Region

#Region "GetConverter: Implements GetConverter"

    ''' <summary>
    '''   Implements GetConverter as required for the ICustomTypeDescriptor Interface
    ''' </summary>
    ''' <remarks>
    '''       Don't call this function directly, it is used by the designer
    ''' </remarks>
    Public Function GetConverter() As System.ComponentModel.TypeConverter Implements System.ComponentModel.ICustomTypeDescriptor.GetConverter
        Return TypeDescriptor.GetConverter(Me, True)
    End Function

#End Region

#Region "GetDefaultEvent: Implements GetDefault Event"

    ''' <summary>
    '''   Implements GetDefaultEvent as required for the ICustomTypeDescriptor Interface
    ''' </summary>
    ''' <remarks>
    '''       Don't call this function directly, it is used by the designer
    ''' </remarks>
    Public Function GetDefaultEvent() As System.ComponentModel.EventDescriptor Implements System.ComponentModel.ICustomTypeDescriptor.GetDefaultEvent
        Return TypeDescriptor.GetDefaultEvent(Me, True)
    End Function

#End Region

#Region "GetDefaultProperty: Implements GetDefaultProperty"

    ''' <summary>
    '''   Implements GetDefaultProperty as required for the ICustomTypeDescriptor Interface
    ''' </summary>
    ''' <remarks>
    '''       Don't call this function directly, it is used by the designer
    ''' </remarks>
    Public Function GetDefaultProperty() As System.ComponentModel.PropertyDescriptor Implements System.ComponentModel.ICustomTypeDescriptor.GetDefaultProperty
        Return TypeDescriptor.GetDefaultProperty(Me, True)
    End Function

#End Region

#Region "GetEditor: Returns Nothing"

    ''' <summary>
    '''   Implements GetEditor as required for the ICustomTypeDescriptor Interface
    ''' </summary>
    ''' <remarks>
    '''       Don't call this function directly, it is used by the designer
    ''' </remarks>
    Public Function GetEditor(ByVal editorBaseType As System.Type) As Object Implements System.ComponentModel.ICustomTypeDescriptor.GetEditor
        Return TypeDescriptor.GetEditor(Me, editorBaseType, True)
    End Function

#End Region

#Region "GetEvents: Returns nothing"

    ''' <summary>
    '''   Implements GetEvents with Attributes as required for the ICustomTypeDescriptor Interface
    ''' </summary>
    ''' <remarks>
    '''       Don't call this function directly, it is used by the designer
    ''' </remarks>
    Public Function GetEvents(ByVal attributes() As System.Attribute) As System.ComponentModel.EventDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, attributes, True)
    End Function

    ''' <summary>
    '''   Implements GetEvents as required for the ICustomTypeDescriptor Interface
    ''' </summary>
    ''' <remarks>
    '''       Don't call this function directly, it is used by the designer
    ''' </remarks>
    Public Function GetEvents() As System.ComponentModel.EventDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, True)
    End Function

#End Region

#Region "GetProperties: Returns custom properties descriptors"

    ''' <summary>
    '''   Implements GetProperties with Attributes as required for the ICustomTypeDescriptor Interface
    ''' </summary>
    ''' <remarks>
    '''       Don't call this function directly, it is used by the designer
    '''       Property descriptors can be changed here
    ''' </remarks>
    Public Function GetProperties(ByVal attributes() As System.Attribute) As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties
        Return FilterProperties(TypeDescriptor.GetProperties(Me, attributes, True))
    End Function

    ''' <summary>
    '''   Implements GetProperties as required for the ICustomTypeDescriptor Interface
    ''' </summary>
    ''' <remarks>
    '''       Don't call this function directly, it is used by the designer
    '''       Property descriptors can be changed here
    ''' </remarks>
    Public Function GetProperties() As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties
        Return FilterProperties(TypeDescriptor.GetProperties(Me, True))
    End Function

#End Region

#Region "GetPropertyOwner: Implements GetPropertyOwner"

    ''' <summary>
    '''   Implements GetPropertyOwner as required for the ICustomTypeDescriptor Interface
    ''' </summary>
    ''' <remarks>
    '''       Don't call this function directly, it is used by the designer
    ''' </remarks>
    Public Function GetPropertyOwner(ByVal pd As System.ComponentModel.PropertyDescriptor) As Object Implements System.ComponentModel.ICustomTypeDescriptor.GetPropertyOwner
        ' Every descriptor, filtered or not, is owned by this instance.
        Return Me
    End Function

#End Region

#End Region

#End Region

#Region "Support interfaces for WindowStyle"

#Region "Background: Hides the standard control property"

    ''' <summary>
    '''         Override standard background function to hide it from the
    ''' designer when interface is implemented.
    ''' </summary>
    ''' <remarks></remarks>
    <Browsable(False)> _
    Shadows Property Background() As System.Drawing.Color Implements WidgetControl.IGenericAttributes.Background
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            MyBase.BackColor = value
        End Set
    End Property

#End Region

#Region "Border: Hides the standard control property"

    ''' <summary>
    '''         Override standard border function to hide it from the
    ''' designer when interface is implemented.
    ''' </summary>
    ''' <remarks></remarks>
    <Browsable(False)> _
      Property Border() As Boolean Implements WidgetControl.IGenericAttributes.Border
        Get
            Return m_border
        End Get
        Set(ByVal value As Boolean)
            m_border = value
        End Set
    End Property

#End Region

#Region "Focus: Hides the standard control property"

    ''' <summary>
    '''         Hides the standard focus property from the designer
    ''' </summary>
    ''' <remarks></remarks>
    <Browsable(False)> _
    Property Focus() As Boolean Implements WidgetControl.IGenericAttributes.Focus
        Get
            Return MyBase.Focused
        End Get
        Set(ByVal value As Boolean)
            ' A ContainedForm receives both true and false. On a plain form only true has an
            ' effect, and it focuses the whole form rather than this control.
            Dim ContainedScreen As ContainedForm = TryCast(ImmediateParentForm, ContainedForm)
            If Not ContainedScreen Is Nothing Then
                ContainedScreen.ApplicationFocus = value
            ElseIf value AndAlso ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.Focus()
            End If
        End Set
    End Property

#End Region

#Region "Height: Height of the control"

    ''' <summary>
    '''   Attribute:     The Height of the control
    ''' </summary>
    ''' <remarks></remarks>
    Shadows Property Height() As Integer Implements WidgetControl.IGenericAttributes.Height
        Get
            Return WidgetControl.WidgetSharedLibrary.DialogHeight(Me)
        End Get
        Set(ByVal value As Integer)
            WidgetControl.WidgetSharedLibrary.DialogHeight(Me) = value
        End Set
    End Property

#End Region

#Region "HelpFile: Help file name"

    ''' <summary>
    '''   Attribute:       Used to support Winforms behavior
    ''' </summary>
    Property HelpFile() As String Implements WidgetControl.IGenericAttributes.HelpFile
        Get
            Return m_helpFile
        End Get
        Set(ByVal value As String)
            m_helpFile = value
        End Set
    End Property

#End Region

#Region "HelpTopic: Index or Keyword within the help file"

    ''' <summary>
    '''   Attribute:        Used to support Winforms behavior
    ''' </summary>
    Property HelpTopic() As String Implements WidgetControl.IGenericAttributes.HelpTopic
        Get
            Return m_helpTopic
        End Get
        Set(ByVal value As String)
            m_helpTopic = value
        End Set
    End Property

#End Region

#Region "InsideHeight: Internal Height of the Control or DesignSurface"

    ''' <summary>
    '''   Attribute:   Return the inside height of the Widget (working surface)
    ''' </summary>
    ReadOnly Property InsideHeight() As Integer Implements WidgetControl.IGenericAttributes.InsideHeight
        Get
            Dim Height As Integer
            ' For a widget placed directly on the form, the form's client height is reported
            ' instead of the control's own.
            Height = ClientSize.Height
            'Handle level 0 Widgets :- that is widgets on the form
            If WidgetControl.WidgetSharedLibrary.IsLevel0Widget(Me) Then _
            Height = ImmediateParentForm.ClientSize.Height  'Level 0 widget
            Return Height
        End Get
    End Property

#End Region

#Region "INsideWidth: Internal width of the Control or DesignSurface"

    ''' <summary>
    '''   Attribute:     Return the inside width of the Widget (working surface)
    ''' </summary>
    ReadOnly Property InsideWidth() As Integer Implements WidgetControl.IGenericAttributes.InsideWidth
        Get
            Dim Width As Integer
            ' For a widget placed directly on the form, the form's client width is reported
            ' instead of the control's own.
            Width = ClientSize.Width
            'Handle level 0 Widgets :- that is widgets directly on the form
            If WidgetControl.WidgetSharedLibrary.IsLevel0Widget(Me) Then _
            Width = ImmediateParentForm.ClientSize.Width  'Level 0 widget
            Return Width
        End Get
    End Property

#End Region

#Region "RestoreScreen: Instructs the runtime toa Redraw the screen surface"

    ''' <summary>
    '''   Restores the screen after a close operation
    ''' </summary>
    ''' <remarks></remarks>
    Property RestoreScreen() As Boolean Implements WidgetControl.IGenericAttributes.RestoreScreen
        Get
            ' This always reads False, and any value set is discarded.
            Return False
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

#End Region

#Region "StackingOrder: Manages the stacking order on the desktop"

    ''' <summary>
    '''   Position of the control in the stacking order of its parent
    ''' </summary>
    ''' <value>new order of the control</value>
    ''' <returns>current order of the control</returns>
    ''' <remarks>Not callable by scripting host</remarks>
    Property StackingOrder() As Integer Implements WidgetControl.IGenericAttributes.StackingOrder
        Get
            ' Index 0 is the front of the parent's z-order. Without a parent the getter falls
            ' through and returns 0.
            If Not Parent Is Nothing AndAlso Not Parent.Controls Is Nothing Then
                Return Parent.Controls.IndexOf(Me)
            End If
        End Get
        Set(ByVal value As Integer)
            ' Without a parent the requested order is ignored.
            If Not Me.Parent Is Nothing AndAlso Not Parent.Controls Is Nothing Then _
            Me.Parent.Controls.SetChildIndex(Me, value)
        End Set
    End Property

#End Region

#Region "UserData: Used to support Winforms behavior"

    ''' <summary>
    '''   Attribute:        Used to support Winforms behavior
    ''' </summary>
    Property UserData() As String Implements WidgetControl.IGenericAttributes.UserData
        Get
            Return m_userData
        End Get
        Set(ByVal value As String)
            m_userData = value
        End Set
    End Property

#End Region

#Region "Version: Returns the version of the control"

    ''' <summary>
    '''         The version of the control
    ''' </summary>
    ReadOnly Property Version() As String Implements WidgetControl.IGenericAttributes.Version
        Get
            Return m_Version
        End Get
    End Property

#End Region

#Region "Visible: Hides the standard control property"

    ''' <summary>
    '''   Attribute:     Hides the standard Visible property
    ''' </summary>
    ''' <remarks></remarks>
    Shadows Property Visible() As Boolean Implements WidgetControl.IGenericAttributes.Visible
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal value As Boolean)
            WidgetControl.WidgetSharedLibrary.Visible(Me) = value
        End Set
    End Property

#End Region

#Region "Hides the standard control property"

    ''' <summary>
    '''   Attribute:       Hides the standard Width property
    ''' </summary>
    Shadows Property Width() As Integer Implements WidgetControl.IGenericAttributes.Width
        Get
            Return WidgetControl.WidgetSharedLibrary.DialogWidth(Me)
        End Get
        Set(ByVal value As Integer)
            WidgetControl.WidgetSharedLibrary.DialogWidth(Me) = value
        End Set
    End Property

#End Region

#Region "X: Controls the Left position of the control"

    ''' <summary>
    '''   Returns or sets the X position of the control
    ''' </summary>
    Property X() As Integer Implements WidgetControl.IGenericAttributes.X
        Get
            Return WidgetControl.WidgetSharedLibrary.DialogX(Me)
        End Get
        Set(ByVal value As Integer)
            WidgetControl.WidgetSharedLibrary.DialogX(Me) = value
        End Set
    End Property

#End Region

#Region "Y: Controls the Top position of the control"

    ''' <summary>
    '''   Control the top of the control
    ''' </summary>
    ''' <remarks></remarks>
    Property Y() As Integer Implements WidgetControl.IGenericAttributes.Y
        Get
            Return WidgetControl.WidgetSharedLibrary.DialogY(Me)
        End Get
        Set(ByVal value As Integer)
            WidgetControl.WidgetSharedLibrary.DialogY(Me) = value
        End Set
    End Property

#End Region

#End Region

#Region "Support interfaces for TitleBar"

#Region "Maximizable: Support maximization capabilities"

    ''' <summary>
    '''   Configures the widget to permit maximization at runtime
    ''' </summary>
    Property Maximizable() As Boolean Implements WidgetControl.IDialogAttributes.Maximizable
        Get
            Return WidgetControl.WidgetSharedLibrary.Maximizable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetControl.WidgetSharedLibrary.Maximizable(Me) = value
        End Set
    End Property

#End Region

#Region "Minimizable: Support minimization capabilities"

    ''' <summary>
    '''   Configures the widget to permit minimization at runtime
    ''' </summary>
    Property Minimizable() As Boolean Implements WidgetControl.IDialogAttributes.Minimizable
        Get
            Return WidgetControl.WidgetSharedLibrary.Minimizable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetControl.WidgetSharedLibrary.Minimizable(Me) = value
        End Set
    End Property

#End Region

#Region "Movable: Support movable at runtime property"

    ''' <summary>
    '''   Used to enable movement at runtime of the widget by the user
    ''' </summary>
    Property Movable() As Boolean Implements WidgetControl.IDialogAttributes.Movable
        Get
            Return WidgetControl.WidgetSharedLibrary.Movable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetControl.WidgetSharedLibrary.Movable(Me) = value
        End Set
    End Property

#End Region

#Region "Resizable: Support resizing at runtime"

    ''' <summary>
    '''   Enables resizing of the ionstance at runtime
    ''' </summary>
    Property Resizable() As Boolean Implements WidgetControl.IDialogAttributes.Resizable
        Get
            Return WidgetControl.WidgetSharedLibrary.Resizable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetControl.WidgetSharedLibrary.Resizable(Me) = value
        End Set
    End Property

#End Region

#Region "S_SYS_MENU: A String Array containing the contents of the system menu"

    ''' <summary>
    '''   Attribute:      Legacy - used to support system menu
    ''' </summary>
    Property S_SYS_MENU() As String Implements WidgetControl.IDialogAttributes.S_SYS_MENU
        Get
            ' Only the first menu entry is exposed here, and an empty menu reads as an empty
            ' string.
            If SystemMenu.Length = 0 Then
                Return String.Empty
            Else : Return SystemMenu(0)
            End If
        End Get
        Set(ByVal value As String)
            ' Setting this replaces the whole menu with a single entry.
            Dim TempList As New List(Of String)
            TempList.Add(value)
            SystemMenu = TempList.ToArray
        End Set
    End Property

#End Region

#Region "A_SYS_MENU: A String Array containing the contents of the system menu"

    ''' <summary>
    '''   Attribute:     Used to support legacy system menu
    ''' </summary>
    Property A_SYS_MENU() As String() Implements WidgetControl.IDialogAttributes.A_SYS_MENU
        Get
            Return SystemMenu
        End Get
        Set(ByVal value As String())
            SystemMenu = value
        End Set
    End Property

#End Region

#Region "SystemMenu: A String Array containing the contents or Name of the system menu"

    ''' <summary>
    '''   Provides support for the system menu
    ''' </summary>
    Property SystemMenu() As String() Implements WidgetControl.IDialogAttributes.SystemMenu
        Get
            Return WidgetControl.WidgetSharedLibrary.SystemMenu(Me)
        End Get
        Set(ByVal value As String())
            WidgetControl.WidgetSharedLibrary.SystemMenu(Me) = value
        End Set
    End Property

#End Region

#Region "SystemMenuCount: Number of system menu currently loaded"

    ''' <summary>
    '''   Attribute:       returns the number of system menus loaded
    ''' </summary>
    ReadOnly Property SystemMenuCount() As Integer Implements WidgetControl.IDialogAttributes.SystemMenuCount
        Get
            Return WidgetControl.WidgetSharedLibrary.SystemMenuCount(Me)
        End Get
    End Property

#End Region

#Region "SystemMenuEvent: Event that causes a menu item to be added or removed"

    ''' <summary>
    '''     Attribute:        Instructs the runtime to prepare or display the system menus
    ''' </summary>
    ReadOnly Property SystemMenuEvent() As Integer Implements WidgetControl.IDialogAttributes.SystemMenuEvent
        Get
            Return WidgetControl.WidgetSharedLibrary.SystemMenuEvent(Me)
        End Get
    End Property

#End Region

#Region "Title: Text Displayed in the Titlebar of a Screen"

    ''' <summary>
    '''         Sets or returns the text displayed in the titlebar of a screen
    ''' </summary>
    Property Title() As String Implements WidgetControl.IDialogAttributes.Title
        Get
            Return WidgetControl.WidgetSharedLibrary.DialogTitle(Me)
        End Get
        Set(ByVal value As String)
            WidgetControl.WidgetSharedLibrary.DialogTitle(Me) = value
        End Set
    End Property

#End Region

#End Region

#Region "Widget Specific Code"

#Region "OnPaint"

    ''' <summary>
    '''         Custom paint operations
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        'Declarations
        Dim g As Graphics = e.Graphics
        Dim SolidBrush As New SolidBrush(Background)
        Dim HighLimit, LowLimit, origin, lowerLimit, upperLimit, barValue As Double
        ' Two pixels are taken off each dimension and the bar rectangle starts at 1,1, which
        ' leaves a one-pixel frame around it. For example, a 150 by 300 client area gives a
        ' 148 by 298 bar area starting at 1,1.
        Dim Width As Integer = ClientRectangle.Width - 2, Height As Integer = ClientRectangle.Height - 2
        'Paint background brush color
        g.FillRectangle(SolidBrush, New Rectangle(0, 0, MyBase.Width, MyBase.Height))
        SolidBrush.Dispose()

        'Determine if logarithmic.  If so and if the minimum, maximum, limits, origin or value is
        '   less than or equal to 0, report an error.
        If m_logarithmic Then
            ' Log10 of zero gives -Infinity and of a negative number gives NaN, so all six
            ' inputs must be positive. If any is not, an error is reported on every paint, and
            ' DrawBar is still called with every value left at 0.
            If m_minimum > 0 AndAlso _
                m_maximum > 0 AndAlso _
                m_lowLimit > 0 AndAlso _
                m_highLimit > 0 AndAlso _
                m_value > 0 AndAlso _
                m_origin > 0 Then
                ' All six values are converted together so they stay on one scale. For
                ' example, Minimum 1, Maximum 1000 and Value 100 reach DrawBar as 0, 3 and 2.
                lowerLimit = Math.Log10(m_minimum)         'Value minimum
                upperLimit = Math.Log10(m_maximum)         'Value maximum
                LowLimit = Math.Log10(m_lowLimit)
                HighLimit = Math.Log10(m_highLimit)        'Value of High Limit
                barValue = Math.Log10(m_value)
                'Value of origin
                origin = Math.Log10(m_origin)
            Else : WidgetControl.WidgetManagement.Report_Error(Errors.LogOfNonPositiveNumber)
            End If
        Else 'Not Logarithmic
            lowerLimit = m_minimum    'Value minimum
            upperLimit = m_maximum    'Value maximum
            LowLimit = m_lowLimit    'Value of Low limit
            HighLimit = m_highLimit    'Value of High limit
            barValue = m_value        'Current Bar Value
            origin = m_origin        'Value of origin
        End If
        WidgetControl.CustomDrawing.DrawBar(e.Graphics, New Rectangle(1, 1, Width, Height), _
                HighPen, MiddlePen, LowPen, BarWidth, upperLimit, lowerLimit, barValue, origin, HighLimit, LowLimit, Orientation, LimitsLine, m_appearance)

        'Draw border
        If m_border Then WidgetControl.CustomDrawing.RenderBorder(e.Graphics, New Rectangle(DisplayRectangle.X, DisplayRectangle.Y, DisplayRectangle.Width - 1, DisplayRectangle.Height - 1), Color.Empty)
    End Sub

#End Region

#Region "Properties"

#Region "Appearance"

    ''' <summary>
    '''         Obtains or sets the appearance of the Bar
    ''' </summary>
    <Category("Appearance")> _
    Property Appearance() As WidgetControl.Appearance
        Get
            Return m_appearance
        End Get
        Set(ByVal value As WidgetControl.Appearance)
            m_appearance = value
            Invalidate()
        End Set
    End Property

#End Region

#Region "AlarmRanges (CSV string using keywords high, middle, low)"

    ''' <summary>
    '''         Obtains or sets the ranges in which an alarm is raised
    ''' </summary>
    <Description("Allowed Values are any combination of LOW, MIDDLE and HIGH"), Category("Data")>
Property AlarmRanges() As String
        Get
            Return m_AlarmRanges
        End Get
        Set(ByVal value As String)
            ' Splitting on both space and comma lets "High, Low" work: it yields "High", ""
            ' and "Low", and the empty piece is skipped. A null string throws here, because
            ' Split is called on it.
            For Each TestValue As String In value.Split(" "c, ","c)
                'Test each array item and ignore empty
                If String.IsNullOrEmpty(TestValue) _
                OrElse TestValue.ToLower = "high" _
                OrElse TestValue.ToLower = "low" _
                OrElse TestValue.ToLower = "middle" Then

                    Continue For
                End If
                ' An error is reported for each unknown word, but the loop goes on, and the
                ' string is stored below exactly as given.
                WidgetControl.WidgetManagement.Report_Error(WidgetControl.Errors.InvalidValue)
            Next
            m_AlarmRanges = value
        End Set
    End Property

#End Region

#Region "AlarmType"

    ''' <summary>
    '''         Sets or returns the type of alarm ouptut to produce
    ''' </summary>
    <Category("Behavior")>
      Property AlarmType() As BarAlarmType
        Get
            Return m_AlarmType
        End Get
        Set(ByVal value As BarAlarmType)
            m_AlarmType = value
        End Set
    End Property

#End Region

#Region "BarWidth"

    ''' <summary>
    '''         Obtains or sets the width of the bar
    ''' </summary>
    <Category("Data")>
Shadows Property BarWidth() As Integer
        Get
            Return m_barWidth
        End Get
        Set(ByVal value As Integer)
            ' A negative width reports an error and keeps the old width; zero is accepted.
            If value < 0 Then
                WidgetControl.WidgetManagement.Report_Error(Errors.ValueOutOfRange)
                Return
            Else
                ' Widths larger than the control less two pixels are clamped. For example, on
                ' a 150-pixel control a width of 200 becomes 148.
                If value > Width - 2 Then value = MyBase.Width - 2
                m_barWidth = value
                Invalidate()
            End If
        End Set
    End Property

#End Region        

#Region "Window Style: Closeable"

    ''' <summary>
    '''         User menu can close a screen.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    <Category("WindowStyle")> _
    Property Closeable() As Boolean
        'True menu can close a screen.  False 
        Get
            Return WidgetControl.WidgetSharedLibrary.Closable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetControl.WidgetSharedLibrary.Closable(Me) = value
        End Set
    End Property

#End Region

#Region "HighLimit"

    ''' <summary>
    '''         Gets or sets the UpperLimit value.  If the UpperLimit is set to
    '''         less than or equal to the LowerLimit, the new value is ignored.
    ''' </summary>
    ''' <value>The UpperLimit Value</value>
    ''' <returns>The UpperLimit Value</returns>
    ''' <remarks>
    '''         Set method verifies the UpperLimit is within the bounds of the 
    '''         other settings.
    ''' </remarks>
    <Category("Data")>
Property HighLimit() As Double
        Get
            Return m_highLimit 'Returns the value of the high limit
        End Get
        Set(ByVal value As Double)
            'Value must be greater than 0 if logarithmic
            If Logarithmic AndAlso value <= 0 Then
                ' On a logarithmic scale a non-positive limit reports an error, and the old
                ' limit stays with no repaint.
                WidgetControl.WidgetManagement.Report_Error(Errors.LogOfNonPositiveNumber)
            Else
                'Value must be greater than the low limit
                If value > m_lowLimit Then m_highLimit = value

                Invalidate()
            End If
        End Set
    End Property

#End Region

#Region "HighPen"

    ''' <summary>
    '''         Obtains or Sets the color of the high pen
    ''' </summary>
    ''' <value>The Color of High Pen</value>
    ''' <returns>The Color of High Pen</returns>
    <Category("Appearance")>
Property HighPen() As Color
        Get
            Return m_highPen 'Returns the Color of the high pen
        End Get
        Set(ByVal value As Color)
            m_highPen = value

            Invalidate()
        End Set
    End Property

#End Region

#Region "LimitsLine"

    ''' <summary>
    '''         Obtains or sets the appearance of limits lines
    ''' </summary>
    <DefaultValue(False), Category("Appearance")>
Property LimitsLine() As Boolean
        Get
            Return m_limitsLine
        End Get
        Set(ByVal value As Boolean)
            m_limitsLine = value
            Invalidate()
        End Set
    End Property

#End Region

#Region "Logarithmic"

    ''' <summary>
    '''         Obtains or sets the logarithmic scale
    ''' </summary>
    <DefaultValue(False), Category("Behavior")> _
Property Logarithmic() As Boolean
        Get
            Return m_logarithmic
        End Get
        Set(ByVal value As Boolean)
            ' The flag is stored before the clamps below, and each clamp goes through its
            ' property setter, so the limit ordering rules still apply. For example, with
            ' LowLimit 0.2 and HighLimit 0.5, HighLimit becomes 1 but LowLimit stays 0.2,
            ' because 1 is not below the new HighLimit of 1. Turning the scale off restores
            ' nothing; the clamped values stay.
            m_logarithmic = value
            If value Then
                ' Any value below 1 is raised to 1, not only values at or below 0, so a
                ' fraction such as 0.5 is also lifted.
                If Minimum < 1 Then Minimum = 1
                If Maximum < 1 Then Maximum = 1
                If Origin < 1 Then Origin = 1
                If HighLimit < 1 Then HighLimit = 1
                If LowLimit < 1 Then LowLimit = 1
            End If
        End Set
    End Property

#End Region

#Region "LowLimit"

    ''' <summary>
    '''         Obtains or sets the value of the low limitt
    ''' </summary>
    ''' <value>The LowerLimit value</value>
    ''' <returns>The LowerLimit value</returns>
    ''' <remarks>
    ''' </remarks>
    <Category("Data")>
Property LowLimit() As Double
        Get
            Return m_lowLimit 'Returns the value of the low limit
        End Get
        Set(ByVal value As Double)
            'Value must be greater than 0 if logorithmic
            If Logarithmic AndAlso value <= 0 Then
                WidgetControl.WidgetManagement.Report_Error(Errors.LogOfNonPositiveNumber)
            Else
                'Value must be less than then high limit
                If value < m_highLimit Then m_lowLimit = value

                Invalidate()
            End If
        End Set
    End Property

#End Region

#Region "LowPen"

    ''' <summary>
    '''         Obtains Low pen in RGB
    ''' </summary>
    ''' <value>The pen color of the low limit bar</value>
    ''' <returns>The pen color of the low limit bar</returns>
    <Category("Appearance")>
Property LowPen() As Color
        Get
            Return m_lowPen 'Returns the of the low pen in RGB
        End Get
        Set(ByVal value As Color)
            m_lowPen = value  'Color of the low pen

            Invalidate()
        End Set
    End Property

#End Region

#Region "Maximumi"

    ''' <summary>
    '''         Gets, or sets the maximum value.  If the maximum is set to &lt;= 0 while in 
    '''         logarithmic scale, an error is reported and the value is not changed.
    ''' </summary>
    ''' <value>The MaximumValue</value>
    ''' <returns>The MaximumValue</returns>
    ''' <remarks>
    ''' </remarks>
    <Category("Data")>
Property Maximum() As Double
        Get
            Return m_maximum 'Returns the value of the maximum
        End Get
        Set(ByVal value As Double)

            'Value must be greater than 0 if logrithmic
            If Logarithmic AndAlso value <= 0 Then
                ' As with Minimum, Maximum is not compared with the other bounds here.
                WidgetControl.WidgetManagement.Report_Error(Errors.LogOfNonPositiveNumber)
            Else : m_maximum = value
                Invalidate()
            End If
        End Set
    End Property

#End Region

#Region "MiddlePen"

    ''' <summary>
    '''         Obtains or sets the Bar pen color
    ''' </summary>
    <Category("Appearance")>
Property MiddlePen() As Color
        Get
            Return m_middlePen 'Returns Middle Pen
        End Get
        Set(ByVal value As Color)
            m_middlePen = value 'Color of Middle Pen

            Invalidate()
        End Set
    End Property

#End Region

#Region "Minimum"

    ''' <summary>
    '''         Gets or sets the minimum value.  If the minimum is set to less than or equal 
    '''         to 0 and the graph is set to logarithmic, an error is reported and the value is not changed.
    ''' </summary>
    ''' <value>The MinimumValue</value>
    ''' <returns>The MinimumValue</returns>
    ''' <remarks>
    '''         Set method verifies the MinimumValue is within the bounds of the setting 
    '''         for  Logarithmic.
    ''' </remarks>
    <Category("Data")>
Property Minimum() As Double
        Get
            Return m_minimum 'Returns the value of the minimum
        End Get
        Set(ByVal value As Double)
            'Value must be >0 if logorithmic
            If Logarithmic AndAlso value <= 0 Then
                WidgetControl.WidgetManagement.Report_Error(Errors.LogOfNonPositiveNumber)
            Else
                m_minimum = value
                Invalidate()
            End If
        End Set
    End Property

#End Region

#Region "Orientation (or Position in Historical Bar)"

    ''' <summary>
    '''         Obtains or Sets the orientaion of the bar 
    ''' </summary>
    <Category("Appearance")>
Property Orientation() As WidgetControl.BarOrientation
        Get
            Return m_barOrientation 'Returns the bar type
        End Get
        Set(ByVal value As WidgetControl.BarOrientation)
            m_barOrientation = value
            Invalidate()
        End Set
    End Property

#End Region

#Region "Origin"

    ''' <summary>
    '''         Obtains or sets the the immediate value at which the bar is drawn.
    ''' </summary>
    ''' <value>
    ''' Defines where the top of the bar is placed.
    ''' </value>
    ''' <returns>
    ''' Defines where the top of the bar is placed.
    ''' </returns>
    ''' <remarks></remarks>
    <Category("Data")>
Property Origin() As Double
        Get
            Return m_origin 'Returns the value of origin
        End Get
        Set(ByVal value As Double)
            ' Origin may lie outside Minimum and Maximum; only positivity on a logarithmic
            ' scale is checked.
            If Logarithmic AndAlso value <= 0 Then
                WidgetControl.WidgetManagement.Report_Error(Errors.LogOfNonPositiveNumber)
            Else
                m_origin = value 'Value of origin
                Invalidate()
            End If
        End Set
    End Property

#End Region

#Region "OriginPen"

    ''' <summary>
    '''         Obtains or sets the color of the origin bar
    ''' </summary>
    ''' <value>The Color of the origin bar</value>
    ''' <returns>The value of the color</returns>
    ''' <remarks></remarks>
    <Category("Appearance")>
Property OriginPen() As Color
        Get
            Return m_originPen 'Returns the color of the origin bar
        End Get
        Set(ByVal value As Color)

            m_originPen = value
            Invalidate()
        End Set
    End Property

#End Region

#Region "Value"

    ''' <summary>
    '''         Gets or sets the current value of the bar
    ''' </summary>
    ''' <value>value between the limits</value>
    ''' <returns>the value between the limits</returns>
    ''' <remarks></remarks>
    <Category("Data")>
Property Value() As Double
        Get
            Return m_value 'Returns the Current Value
        End Get
        Set(ByVal value As Double)
            'Value must be >0 if logorithmic
            If Logarithmic AndAlso value <= 0 Then
                ' A non-positive value on a logarithmic scale is rejected before it is stored,
                ' so the old value stays and no alarm is checked.
                WidgetControl.WidgetManagement.Report_Error(Errors.LogOfNonPositiveNumber)
                Return
            Else
                'Set the RuntimeValue directly
                m_value = value

                ' Alarm checks run on every assignment, not only when the value crosses into a
                ' range, so setting the same in-range value again raises the alarm again. The
                ' raw value is compared even on a logarithmic scale. A value equal to a limit
                ' counts as high or low, never middle.
                If AlarmRanges.Length > 0 Then
                    'Set the value of the alarm
                    If AlarmRanges.ToLower.Contains("high") AndAlso value >= HighLimit Then RaiseAlarm()
                    If AlarmRanges.ToLower.Contains("low") AndAlso value <= LowLimit Then RaiseAlarm()
                    If AlarmRanges.ToLower.Contains("middle") AndAlso value > LowLimit AndAlso value < HighLimit Then RaiseAlarm()
                End If

                'Raise the paint event
                Invalidate()
            End If
        End Set
    End Property

#End Region

#Region "Events"

    ''' <summary>
    '''         Pressing F1 from widget
    ''' </summary>
    ''' <param name="sender">widget sending the event</param>
    ''' <param name="e">event arguments</param>
    ''' <remarks></remarks>
    Private Sub WBar_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' KeyData includes modifier keys, so Shift+F1 or Ctrl+F1 does not open help. The
        ' global switch must also be on.
        If e.KeyData = Keys.F1 AndAlso WidgetControl.WidgetManagement.ShowContextHelpOnF1 Then _
            WidgetControl.WidgetSharedLibrary.ShowContextHelp(Me, WidgetName)
        Return
    End Sub

    ''' <summary>
    '''         Called when the right button is clicked and displays context help
    ''' </summary>
    ''' <param name="sender">The object sending the event</param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub WBar_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        ' Help opens only for the right button, and only while the global switch allows it;
        ' other clicks are ignored.
        If e.Button = Windows.Forms.MouseButtons.Right _
        AndAlso WidgetControl.WidgetManagement.ShowContextHelpOnRightClick Then _
            WidgetControl.WidgetSharedLibrary.ShowContextHelp(Me, WidgetName)
    End Sub

    ''' <summary>
    '''         Resize event
    ''' </summary>
    ''' <param name="sender">The widget sending the event</param>
    ''' <param name="e">The event arguments</param>
    ''' <remarks></remarks>
    Private Sub WBar_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' OnPaint derives the bar rectangle from the client size, so any size change needs a
        ' full repaint.
        Invalidate()
    End Sub

#End Region

#Region "Private Functions"

    ''' <summary>
    '''     Raises the bar alarm 
    ''' </summary>
    Private Sub RaiseAlarm()
        ' Any AlarmType other than Beep or Event raises nothing.
        If AlarmType = BarAlarmType.Beep Then                 'Beep Alarm
            Beep()
        ElseIf AlarmType = BarAlarmType.Event Then            'Event alarm
            ' Every range logs the same id 0 and the text ALARM, so the entry does not say
            ' which range fired.
            WidgetControl.WidgetManagement.BPW_log_event(Me, 0S, "ALARM")
        End If
    End Sub

    ''' <summary>
    ''' These are the alarm outputs AlarmType can choose; Beep is the starting setting.
    ''' </summary>
    Public Enum BarAlarmType As Integer
        Beep = 0
        [Event] = 1
    End Enum

#End Region

#End Region

#End Region

End Class
