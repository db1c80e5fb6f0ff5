' Hosts a bar graph: SingleBar controls held in m_bars inside BarsContainer, beside a BarLimits
' strip that prints the scale's Minimum and Maximum. Per-bar settings such as Value, limits, pens
' and label act on the bar CurrentBar selects. Scale and look settings go both to m_Limits and to
' shared SingleBar members that every bar draws with. ChangeOrientation docks the bars and the
' strip, and ResizeBars splits the container into equal slots; changes to orientation, count,
' scale and auto-position drive both. Initialize, the IWidget entry point, selects bar 1 and
' reapplies the shared settings, while window geometry, title and menus go through
' WidgetSharedLibrary.
#Region " IMPORTS "

Imports System.ComponentModel
Imports WidgetControl

#End Region

<System.Drawing.ToolboxBitmap(GetType(WBars), "Bars.ico")> _
Partial Public Class WBars
    Implements System.ComponentModel.ICustomTypeDescriptor, WidgetControl.IWidget, WidgetControl.IGenericAttributes, WidgetControl.IDialogAttributes

#Region " DECLARATIONS "

    ''' <summary>
    ''' The strip that prints the scale ends. It sits in this control's own Controls, beside
    ''' BarsContainer, and receives Max, Min, pen and show flags from the matching setters below.
    ''' </summary>
    Friend WithEvents m_Limits As BarLimits

    ''' <summary>
    ''' Storage for the identifiers that the IWidget ID and SysID properties hand back unchanged.
    ''' </summary>
    Private m_ID As Short
    Private m_SysID As Short

    ''' <summary>
    ''' Names of the properties a property browser may show. FilterProperties keeps only descriptors
    ''' whose Name equals an entry exactly, case included, because List.Contains uses default string
    ''' equality. PropertyNames returns this same array.
    ''' </summary>
    Private VisibleProperties As String()

    Private m_border As Boolean
    Private m_helpFile As String
    Private m_helpTopic As String
    Private m_userData As String
    ''' <summary>
    ''' Reported as it stands by the read-only Version property.
    ''' </summary>
    Private Const m_Version As String = "10.0"

#End Region

#Region " INITIALIZATION "

    ''' <summary>
    ''' Builds the container, the limits strip and the first bar, which Initialize makes the
    ''' current bar.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' The scale SingleBar starts with, 0 to 100; the limits strip sizes itself to these texts,
        ' so it needs them before its first paint.
        Me.m_maximum = New NumberOrString(100)
        Me.m_minimum = New NumberOrString(0)
        ' InitializeLimits copies Maximum and Minimum into the strip, so both fields must be set
        ' before this call; otherwise the strip would start with unset bounds.
        InitializeLimits()
        Me.VisibleProperties = New String() {"Appearance", "AlarmRanges", "AlarmType", "AutoPosition", "AutoScale", _
            "Background", "BarBackground", "BarCount", "BarLabel", "BarSeparation", "BarWidth", "Border", "Closeable", _
            "CurrentBar", "FirstBar", "HelpFile", "HelpTopic", "HighLimit", "HighPen", "InsideHeight", "InsideWidth", _
            "LabelBackground", "LabelPen", "LabelWidth", "LimitsBackground", "LimitsLine", "LimitsPen", "LimitsWidth", _
            "Logarithmic", "LowLimit", "LowPen", "Maximizable", "Maximum", "MiddlePen", "Minimizable", "Minimum", _
            "Movable", "Orientation", "Origin", "OriginPen", "Resizable", "RestoreScreen", "ScrollIncrement", _
            "Scrollable", "ShowLabels", "ShowLimits", "ShowValues", "StackingOrder", "SystemMenu", "SystemMenuCount", _
            "SystemMenuEvent", "Title", "UserData", "Value", "Values", "ValueBackground", "ValuePen", "ValueWidth", _
            "Version", "Visible", "Width", "X", "Y", "Location", "Size"}
        ' Goes through the BarCount setter, which creates a SingleBar and adds it to both m_bars
        ' and BarsContainer. m_bars is still empty here, so exactly one bar results. AutoPosition
        ' is still False, so no refit runs inside the setter.
        Me.BarCount = 1
        ' Docks the bars and the limits strip for the starting orientation.
        ChangeOrientation()
    End Sub

    ''' <summary>
    ''' Creates the limits strip and copies the current scale and display settings into it. It is
    ''' docked Left here, and ChangeOrientation moves it to Bottom for vertical bars. It runs once,
    ''' from the constructor; a second call would add another strip while m_Limits pointed only at
    ''' the new one.
    ''' </summary>
    Private Sub InitializeLimits()
        ' m_Limits
        Me.m_Limits = New BarLimits
        Me.Controls.Add(Me.m_Limits)
        Me.m_Limits.Dock = System.Windows.Forms.DockStyle.Left
        Me.m_Limits.Name = "m_Limits"
        Me.m_Limits.Max = Me.Maximum
        Me.m_Limits.Min = Me.Minimum
        Me.m_Limits.LimitsPen = Me.LimitsPen
        Me.m_Limits.ShowLabels = Me.ShowLabels
        Me.m_Limits.ShowValues = Me.ShowValues
    End Sub

    ''' <summary>
    ''' The nearest Form up the parent chain, or Nothing while the widget is not on a form. Focus
    ''' and the Inside sizes read it.
    ''' </summary>
    Private ReadOnly Property ImmediateParentForm() As System.Windows.Forms.Form
        Get
            Return Me.FindForm()
        End Get
    End Property

#End Region

#Region " IGenericAttributes Interface "

    Public Property ID() As Short Implements WidgetControl.IWidget.ID
        Get
            Return Me.m_ID
        End Get
        Set(ByVal Value As Short)
            Me.m_ID = Value
        End Set
    End Property

    Public Property SysID() As Short Implements WidgetControl.IWidget.SysID
        Get
            Return Me.m_SysID
        End Get
        Set(ByVal Value As Short)
            Me.m_SysID = Value
        End Set
    End Property

    ''' <summary>
    ''' Name-based get and set, so the host can reach properties by string; both directions are
    ''' handed to WidgetSharedLibrary together with this instance.
    ''' </summary>
    Public Property Attribute(ByVal name As String) As Object Implements WidgetControl.IWidget.Attribute
        Get
            Return WidgetSharedLibrary.Attribute(Me, name)
        End Get
        Set(ByVal Value As Object)
            WidgetSharedLibrary.Attribute(Me, name) = Value
        End Set
    End Property

    ''' <summary>
    ''' Type lookup and existence test for attribute names, both delegated to WidgetSharedLibrary in
    ''' the same way as Attribute.
    ''' </summary>
    Public ReadOnly Property AttributeType(ByVal name As String) As System.Type Implements WidgetControl.IWidget.AttributeType
        Get
            Return WidgetSharedLibrary.AttributeType(Me, name)
        End Get
    End Property

    Public ReadOnly Property HasAttribute(ByVal name As String) As Boolean Implements WidgetControl.IWidget.HasAttribute
        Get
            Return WidgetSharedLibrary.HasAttribute(Me, name)
        End Get
    End Property

#End Region

#Region " IsCoreWidget Interface "

    ''' <summary>
    ''' Fixed True for every WBars. Being Shared, it can be asked before an instance exists.
    ''' </summary>
    Public Shared ReadOnly Property CreatesWindow() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Function AddToParent(ByVal parent As Object) As WidgetControl.Errors Implements WidgetControl.IWidget.AddToParent
        ' The widget never attaches itself; this answer asks the caller to embed it as a plain
        ' control.
        Return Errors.ParentWidgetDoesNotSupportChild
    End Function

    ''' <summary>
    ''' Hands out the same array FilterProperties reads, so the names a host sees here match the
    ''' ones the property browser shows.
    ''' </summary>
    Public ReadOnly Property PropertyNames() As String() Implements WidgetControl.IWidget.PropertyNames
        Get
            Return VisibleProperties
        End Get
    End Property

    ''' <summary>
    ''' The F1 and right-click handlers pass this text to ShowContextHelp, so help lookup keys on
    ''' it.
    ''' </summary>
    Public Shared ReadOnly Property WidgetName() As String
        Get
            Return "BARS"
        End Get
    End Property

#End Region

#Region " ICustomTypeDescriptor Members "

    ''' <summary>
    ''' Builds a new collection with only those descriptors from pdc whose names appear in
    ''' VisibleProperties. The order follows pdc, not the list. Listed names with no matching
    ''' descriptor are simply absent. Example: if pdc holds Text, Value and Maximum, the result
    ''' holds Value and Maximum, because Text is not listed.
    ''' </summary>
    Private Function FilterProperties(ByVal pdc As System.ComponentModel.PropertyDescriptorCollection) As System.ComponentModel.PropertyDescriptorCollection
        ' Filters the properties determined not to be browsable.

        Dim newPdc As System.ComponentModel.PropertyDescriptorCollection
        ' The names are copied into a List so that Contains can be used; each lookup is a linear
        ' scan of the names.
        Dim lstPropNamesToDisplay As New Generic.List(Of String)
        Dim sPropName As String, propdesc As System.ComponentModel.PropertyDescriptor

        For Each sPropName In Me.VisibleProperties
            lstPropNamesToDisplay.Add(sPropName)
        Next sPropName

        ' Starts empty, and matching descriptors are added one by one in the loop below.
        newPdc = New System.ComponentModel.PropertyDescriptorCollection(New System.ComponentModel.PropertyDescriptor() {})
        For Each propdesc In pdc
            If lstPropNamesToDisplay.Contains(propdesc.Name) Then
                newPdc.Add(propdesc)
            End If
        Next propdesc

        Return newPdc
    End Function

    ''' <summary>
    ''' Each pass-through calls TypeDescriptor with noCustomTypeDesc set to True, so TypeDescriptor
    ''' ignores this ICustomTypeDescriptor implementation. Without that flag the call would come
    ''' back into these same methods and recurse.
    ''' </summary>
    Public Overloads Function GetAttributes() As System.ComponentModel.AttributeCollection Implements ICustomTypeDescriptor.GetAttributes
        Return TypeDescriptor.GetAttributes(Me, True)
    End Function

    Public Overloads Function GetClassName() As String Implements ICustomTypeDescriptor.GetClassName
        Return TypeDescriptor.GetClassName(Me, True)
    End Function

    Public Overloads Function GetComponentName() As String Implements ICustomTypeDescriptor.GetComponentName
        Return TypeDescriptor.GetComponentName(Me, True)
    End Function

    Public Overloads Function GetConverter() As System.ComponentModel.TypeConverter Implements ICustomTypeDescriptor.GetConverter
        Return TypeDescriptor.GetConverter(Me, True)
    End Function

    Public Overloads Function GetDefaultEvent() As System.ComponentModel.EventDescriptor Implements ICustomTypeDescriptor.GetDefaultEvent
        Return TypeDescriptor.GetDefaultEvent(Me, True)
    End Function

    Public Overloads Function GetDefaultProperty() As System.ComponentModel.PropertyDescriptor Implements ICustomTypeDescriptor.GetDefaultProperty
        Return TypeDescriptor.GetDefaultProperty(Me, True)
    End Function

    Public Overloads Function GetEditor(ByVal editorBaseType As System.Type) As Object Implements ICustomTypeDescriptor.GetEditor
        Return TypeDescriptor.GetEditor(Me, editorBaseType, True)
    End Function

    Public Overloads Function GetEvents(ByVal attributes() As System.Attribute) As System.ComponentModel.EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, attributes, True)
    End Function

    Public Overloads Function GetEvents() As System.ComponentModel.EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, True)
    End Function

    ''' <summary>
    ''' Only GetProperties differs from the default behaviour. The standard descriptors are fetched,
    ''' again bypassing this implementation, and then narrowed by FilterProperties. Both overloads
    ''' filter, so attribute-filtered requests see the same subset.
    ''' </summary>
    Public Overloads Function GetProperties(ByVal attributes() As System.Attribute) As System.ComponentModel.PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
        Return FilterProperties(TypeDescriptor.GetProperties(Me, attributes, True))
    End Function

    Public Overloads Function GetProperties() As System.ComponentModel.PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
        Return FilterProperties(TypeDescriptor.GetProperties(Me, True))
    End Function

    ''' <summary>
    ''' Every descriptor, filtered or not, is applied to this instance.
    ''' </summary>
    Public Function GetPropertyOwner(ByVal pd As System.ComponentModel.PropertyDescriptor) As Object Implements ICustomTypeDescriptor.GetPropertyOwner
        Return Me
    End Function

#End Region

#Region " APIDllFunction Interface "

    ''' <summary>
    ''' Maps onto the widget's own BackColor. The bar area takes its colour from BarBackground
    ''' instead.
    ''' </summary>
    Public Property Background() As System.Drawing.Color Implements WidgetControl.IGenericAttributes.Background
        Get
            Return Me.BackColor
        End Get
        Set(ByVal Value As Color)
            Me.BackColor = Value
        End Set
    End Property

    Public Property Border() As Boolean Implements WidgetControl.IGenericAttributes.Border
        Get
            Return Me.m_border
        End Get
        Set(ByVal Value As Boolean)
            Me.m_border = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter reads Control.Focused. This property hides the Control.Focus method, so the
    ''' setter focuses the form instead.
    ''' </summary>
    Public Property Focus() As Boolean Implements WidgetControl.IGenericAttributes.Focus
        Get
            Return Me.Focused
        End Get
        Set(ByVal Value As Boolean)
            ' Inside a ContainedForm both true and false go to ApplicationFocus, while on any
            ' other form only true acts. Off any form nothing is done, as FindForm returns
            ' Nothing there.
            Dim cf As WidgetControl.ContainedForm = TryCast(Me.ImmediateParentForm, WidgetControl.ContainedForm)
            If cf IsNot Nothing Then
                cf.ApplicationFocus = Value
            ElseIf Value = True AndAlso Me.ImmediateParentForm IsNot Nothing Then
                Me.ImmediateParentForm.Focus()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Height and Width hide Control.Height and Control.Width, so code holding a WBars reference
    ''' reaches WidgetSharedLibrary's dialog geometry. The bar Height and Width set elsewhere in
    ''' this class are SingleBar members.
    ''' </summary>
    Public Property Height() As Integer Implements WidgetControl.IGenericAttributes.Height
        Get
            Return WidgetSharedLibrary.DialogHeight(Me)
        End Get
        Set(ByVal Value As Integer)
            WidgetSharedLibrary.DialogHeight(Me) = Value
        End Set
    End Property

    Public Property HelpFile() As String Implements WidgetControl.IGenericAttributes.HelpFile
        Get
            Return Me.m_helpFile
        End Get
        Set(ByVal Value As String)
            Me.m_helpFile = Value
        End Set
    End Property

    Public Property HelpTopic() As String Implements WidgetControl.IGenericAttributes.HelpTopic
        Get
            Return Me.m_helpTopic
        End Get
        Set(ByVal Value As String)
            Me.m_helpTopic = Value
        End Set
    End Property

    ''' <summary>
    ''' Normally this is the widget's client height. When WidgetSharedLibrary treats the widget as
    ''' level 0, the enclosing form's client height is reported instead, and that branch needs the
    ''' widget to be on a form. InsideWidth follows the same rule.
    ''' </summary>
    Public ReadOnly Property InsideHeight() As Integer Implements WidgetControl.IGenericAttributes.InsideHeight
        Get
            Dim clientHeight As Integer = Me.ClientSize.Height
            If WidgetSharedLibrary.IsLevel0Widget(Me) Then
                clientHeight = Me.ImmediateParentForm.ClientSize.Height
            End If
            Return clientHeight
        End Get
    End Property

    Public ReadOnly Property InsideWidth() As Integer Implements WidgetControl.IGenericAttributes.InsideWidth
        Get
            Dim clientWidth As Integer = Me.ClientSize.Width
            If WidgetSharedLibrary.IsLevel0Widget(Me) Then
                clientWidth = Me.ImmediateParentForm.ClientSize.Width
            End If
            Return clientWidth
        End Get
    End Property

    ''' <summary>
    ''' Always reports False and discards writes.
    ''' </summary>
    Public Property RestoreScreen() As Boolean Implements WidgetControl.IGenericAttributes.RestoreScreen
        Get
            Return False
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' The widget's index in its parent's Controls, where 0 is the front of the z-order. With no
    ''' parent, the getter ends without a Return, so VB yields 0, and the setter does nothing.
    ''' </summary>
    Public Property StackingOrder() As Integer Implements WidgetControl.IGenericAttributes.StackingOrder
        Get
            If Me.Parent IsNot Nothing AndAlso Me.Parent.Controls IsNot Nothing Then
                Return Me.Parent.Controls.IndexOf(Me)
            End If
        End Get
        Set(ByVal Value As Integer)
            If Me.Parent IsNot Nothing AndAlso Me.Parent.Controls IsNot Nothing Then
                Me.Parent.Controls.SetChildIndex(Me, Value)
            End If
        End Set
    End Property

    Public Property UserData() As String Implements WidgetControl.IGenericAttributes.UserData
        Get
            Return Me.m_userData
        End Get
        Set(ByVal Value As String)
            Me.m_userData = Value
        End Set
    End Property

    Public ReadOnly Property Version() As String Implements WidgetControl.IGenericAttributes.Version
        Get
            Return m_Version
        End Get
    End Property

    ''' <summary>
    ''' The getter reads MyBase.Visible because Me.Visible would call this property again. The
    ''' setter goes through WidgetSharedLibrary.
    ''' </summary>
    Public Property Visible() As Boolean Implements WidgetControl.IGenericAttributes.Visible
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal Value As Boolean)
            WidgetSharedLibrary.Visible(Me) = Value
        End Set
    End Property

    Public Property Width() As Integer Implements WidgetControl.IGenericAttributes.Width
        Get
            Return WidgetSharedLibrary.DialogWidth(Me)
        End Get
        Set(ByVal Value As Integer)
            WidgetSharedLibrary.DialogWidth(Me) = Value
        End Set
    End Property

    Public Property X() As Integer Implements WidgetControl.IGenericAttributes.X
        Get
            Return WidgetSharedLibrary.DialogX(Me)
        End Get
        Set(ByVal Value As Integer)
            WidgetSharedLibrary.DialogX(Me) = Value
        End Set
    End Property

    Public Property Y() As Integer Implements WidgetControl.IGenericAttributes.Y
        Get
            Return WidgetSharedLibrary.DialogY(Me)
        End Get
        Set(ByVal Value As Integer)
            WidgetSharedLibrary.DialogY(Me) = Value
        End Set
    End Property

#End Region

#Region " IDialogAttributes Interface "

    Public Property Maximizable() As Boolean Implements WidgetControl.IDialogAttributes.Maximizable
        Get
            Return WidgetSharedLibrary.Maximizable(Me)
        End Get
        Set(ByVal Value As Boolean)
            WidgetSharedLibrary.Maximizable(Me) = Value
        End Set
    End Property

    Public Property Minimizable() As Boolean Implements WidgetControl.IDialogAttributes.Minimizable
        Get
            Return WidgetSharedLibrary.Minimizable(Me)
        End Get
        Set(ByVal Value As Boolean)
            WidgetSharedLibrary.Minimizable(Me) = Value
        End Set
    End Property

    Public Property Movable() As Boolean Implements WidgetControl.IDialogAttributes.Movable
        Get
            Return WidgetSharedLibrary.Movable(Me)
        End Get
        Set(ByVal Value As Boolean)
            WidgetSharedLibrary.Movable(Me) = Value
        End Set
    End Property

    Public Property Resizable() As Boolean Implements WidgetControl.IDialogAttributes.Resizable
        Get
            Return WidgetSharedLibrary.Resizable(Me)
        End Get
        Set(ByVal Value As Boolean)
            WidgetSharedLibrary.Resizable(Me) = Value
        End Set
    End Property

    Public Property SystemMenu() As String() Implements WidgetControl.IDialogAttributes.SystemMenu
        Get
            Return WidgetSharedLibrary.SystemMenu(Me)
        End Get
        Set(ByVal Value As String())
            WidgetSharedLibrary.SystemMenu(Me) = Value
        End Set
    End Property

    ''' <summary>
    ''' Single-string view of the system menu. The getter returns the first entry, or an empty
    ''' string when the menu is empty. The setter replaces the whole menu with a one-element array.
    ''' Example: after setting this to "Quit" on a menu of {"Open", "Close"}, the menu holds only
    ''' {"Quit"}.
    ''' </summary>
    Public Property S_SYS_MENU() As String Implements WidgetControl.IDialogAttributes.S_SYS_MENU
        Get
            If SystemMenu.Length = 0 Then Return String.Empty

            Return SystemMenu(0)
        End Get
        Set(ByVal Value As String)
            Dim l As New List(Of String)
            l.Add(Value)
            SystemMenu = l.ToArray
        End Set
    End Property

    ''' <summary>
    ''' Array alias of SystemMenu; reads and writes pass straight through.
    ''' </summary>
    Public Property A_SYS_MENU() As String() Implements WidgetControl.IDialogAttributes.A_SYS_MENU
        Get
            Return SystemMenu()
        End Get
        Set(ByVal Value As String())
            SystemMenu() = Value
        End Set
    End Property

    Public ReadOnly Property SystemMenuCount() As Integer Implements WidgetControl.IDialogAttributes.SystemMenuCount
        Get
            Return WidgetSharedLibrary.SystemMenuCount(Me)
        End Get
    End Property

    Public ReadOnly Property SystemMenuEvent() As Integer Implements WidgetControl.IDialogAttributes.SystemMenuEvent
        Get
            Return WidgetSharedLibrary.SystemMenuEvent(Me)
        End Get
    End Property

    Public Property Title() As String Implements WidgetControl.IDialogAttributes.Title
        Get
            Return WidgetSharedLibrary.DialogTitle(Me)
        End Get
        Set(ByVal Value As String)
            WidgetSharedLibrary.DialogTitle(Me) = Value
        End Set
    End Property

    ''' <summary>
    ''' Not part of any interface here, but listed in VisibleProperties, so the property browser
    ''' shows it.
    ''' </summary>
    Public Property Closeable() As Boolean
        Get
            Return WidgetSharedLibrary.Closable(Me)
        End Get
        Set(ByVal Value As Boolean)
            WidgetSharedLibrary.Closable(Me) = Value
        End Set
    End Property

#End Region

#Region " PUBLIC PROPERTIES "

    ''' <summary>
    ''' Stored for the widget and pushed to the shared SingleBar.Appearance, so every bar uses it,
    ''' not just the current one.
    ''' </summary>
    <System.ComponentModel.Category("Appearance")> _
    Public Property Appearance() As WidgetControl.Appearance
        Get
            Return Me.m_appearance
        End Get
        Set(ByVal Value As WidgetControl.Appearance)
            Me.m_appearance = Value
            SingleBar.Appearance = Me.m_appearance
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Applies to the current bar only. The setter splits on spaces and commas and checks each
    ''' token against high, low and middle, ignoring case. Empty tokens from adjacent separators are
    ''' skipped. Example: "High, low" splits into "High", "" and "low" and passes. Each bad token
    ''' calls Report_Error; if that returns, the loop goes on and the string is stored as given.
    ''' </summary>
    Public Property AlarmRanges() As String
        Get
            Return Me.m_currentBar.AlarmRanges
        End Get
        Set(ByVal Value As String)
            For Each range As String In Value.Split(" "c, ","c)
                If Not String.IsNullOrEmpty(range) Then
                    If Not range.ToLower = "high" AndAlso _
                       Not range.ToLower = "low" AndAlso _
                       Not range.ToLower = "middle" Then
                        WidgetManagement.Report_Error(Errors.InvalidValue)
                    End If
                End If
            Next
            Me.m_currentBar.AlarmRanges = Value
        End Set
    End Property

    ''' <summary>
    ''' Per-bar, like every property from AlarmRanges down to OriginPen: each reads or writes
    ''' m_currentBar, so set CurrentBar first to address another bar.
    ''' </summary>
    Public Property AlarmType() As WBars.BarsAlarmType
        Get
            Return Me.m_currentBar.AlarmType
        End Get
        Set(ByVal Value As WBars.BarsAlarmType)
            Me.m_currentBar.AlarmType = Value
        End Set
    End Property

    Public Property BarLabel() As String
        Get
            Return Me.m_currentBar.BarLabel
        End Get
        Set(ByVal Value As String)
            Me.m_currentBar.BarLabel = Value
            Me.m_currentBar.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Under a logarithmic scale, zero and negative values are rejected because they have no
    ''' logarithm. Example: HighLimit = 0 reports InvalidValue and keeps the old limit, since the
    ''' assignment sits only in the Else branch. The limit is not compared with Minimum or Maximum.
    ''' </summary>
    Public Property HighLimit() As Double
        Get
            Return Me.m_currentBar.HighLimit
        End Get
        Set(ByVal Value As Double)
            If Me.Logarithmic AndAlso Value <= 0 Then
                WidgetManagement.Report_Error(Errors.InvalidValue)
            Else
                Me.m_currentBar.HighLimit = Value
                Me.m_currentBar.Invalidate()
            End If
        End Set
    End Property

    Public Property HighPen() As System.Drawing.Color
        Get
            Return Me.m_currentBar.HighPen
        End Get
        Set(ByVal Value As Color)
            Me.m_currentBar.HighPen = Value
            Me.m_currentBar.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' The same positive-only rule as HighLimit applies when Logarithmic is on.
    ''' </summary>
    Public Property LowLimit() As Double
        Get
            Return Me.m_currentBar.LowLimit
        End Get
        Set(ByVal Value As Double)
            If Me.Logarithmic AndAlso Value <= 0 Then
                WidgetManagement.Report_Error(Errors.InvalidValue)
            Else
                Me.m_currentBar.LowLimit = Value
                Me.m_currentBar.Invalidate()
            End If
        End Set
    End Property

    Public Property LowPen() As System.Drawing.Color
        Get
            Return Me.m_currentBar.LowPen
        End Get
        Set(ByVal Value As Color)
            Me.m_currentBar.LowPen = Value
            Me.m_currentBar.Invalidate()
        End Set
    End Property

    Public Property MiddlePen() As System.Drawing.Color
        Get
            Return Me.m_currentBar.MiddlePen
        End Get
        Set(ByVal Value As Color)
            Me.m_currentBar.MiddlePen = Value
            Me.m_currentBar.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' The same positive-only rule applies when Logarithmic is on; the origin is stored per bar.
    ''' </summary>
    Public Property Origin() As Double
        Get
            Return Me.m_currentBar.Origin
        End Get
        Set(ByVal Value As Double)
            If Me.Logarithmic AndAlso Value <= 0 Then
                WidgetManagement.Report_Error(Errors.InvalidValue)
            Else
                Me.m_currentBar.Origin = Value
                Me.m_currentBar.Invalidate()
            End If
        End Set
    End Property

    Public Property OriginPen() As System.Drawing.Color
        Get
            Return Me.m_currentBar.OriginPen
        End Get
        Set(ByVal Value As Color)
            Me.m_currentBar.OriginPen = Value
            Me.m_currentBar.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Numbers and strings share one NumberOrString. The logarithmic check looks only at its
    ''' numeric part n.
    ''' </summary>
    Public Property Value() As NumberOrString
        Get
            Return Me.m_currentBar.Value
        End Get
        Set(ByVal Val As NumberOrString)
            If Me.Logarithmic AndAlso Val.n <= 0 Then
                WidgetManagement.Report_Error(Errors.InvalidValue)
            Else
                Me.m_currentBar.Value = Val
                ' Auto-scaling only widens the range, one side per value, through Maximum or
                ' Minimum so the limits strip and the painted scale follow.
                If Me.m_autoScale Then
                    ' Example with Minimum 0, Maximum 100 and AutoScale on: Value 150 raises
                    ' Maximum to 150, Value -5 lowers Minimum to -5, and Value 50 changes neither.
                    ' The comparisons use NumberOrString's own operators.
                    If Val > Me.m_maximum Then
                        Me.Maximum = Val
                    ElseIf Val < Me.m_minimum Then
                        Me.Minimum = Val
                    End If
                End If
                Me.m_currentBar.Invalidate()
            End If
        End Set
    End Property

    ''' <summary>
    ''' RVALUE, SVALUE and IVALUE write m_currentBar.Value directly. Unlike Value, they make no
    ''' logarithmic check, do no auto-scaling and request no repaint.
    ''' </summary>
    Public Property RVALUE() As Double
        Get
            Return Me.m_currentBar.Value.n
        End Get
        Set(ByVal value As Double)
            Me.m_currentBar.Value = New NumberOrString(value)
        End Set
    End Property

    Public Property SVALUE() As String
        Get
            Return Me.m_currentBar.Value.s
        End Get
        Set(ByVal value As String)
            Me.m_currentBar.Value = New NumberOrString(value)
        End Set
    End Property

    ''' <summary>
    ''' The getter converts with CType, which rounds half to even: 2.5 gives 2 and 3.5 gives 4.
    ''' </summary>
    Public Property IVALUE() As Integer
        Get
            Return CType(Me.m_currentBar.Value.n, Integer)
        End Get
        Set(ByVal value As Integer)
            Me.m_currentBar.Value = New NumberOrString(value)
        End Set
    End Property

    ''' <summary>
    ''' Turning this on clears m_scrollable through the field and fits all bars into the container
    ''' at once. Turning it off keeps the current sizes. BarsContainer.AutoScroll is left as
    ''' Scrollable last set it.
    ''' </summary>
    Public Property AutoPosition() As Boolean
        Get
            Return Me.m_autoPosition
        End Get
        Set(ByVal Value As Boolean)
            Me.m_autoPosition = Value
            If Value Then
                Me.m_scrollable = False
                Me.ResizeBars()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Read by the Value and Values setters. When it is on, incoming values outside the range widen
    ''' Maximum or Minimum.
    ''' </summary>
    Public Property AutoScale() As Boolean
        Get
            Return Me.m_autoScale
        End Get
        Set(ByVal Value As Boolean)
            Me.m_autoScale = Value
        End Set
    End Property

    ''' <summary>
    ''' Colours the container and, through the shared SingleBar.Background, every bar.
    ''' </summary>
    Public Property BarBackground() As System.Drawing.Color
        Get
            Return Me.m_barBackground
        End Get
        Set(ByVal value As Color)
            Me.m_barBackground = value
            Me.BarsContainer.BackColor = value
            SingleBar.Background = value
            Me.BarsContainer.Invalidate()
        End Set
    End Property

    Public Property BarCount() As Integer
        Get
            Return Me.m_bars.Count
        End Get
        Set(ByVal value As Integer)
            ' Counts outside 1 to 2000 are reported and then skip the resize below.
            If value <= 0 Or value > 2000 Then
                WidgetManagement.Report_Error(Errors.ValueOutOfRange)
            Else
                ' Layout is suspended so that adding or removing many bars docks them once, at
                ' ResumeLayout.
                Me.BarsContainer.SuspendLayout()
                If value > Me.m_bars.Count Then
                    While value > Me.m_bars.Count
                        ' New bars take the widget's current orientation and scale type.
                        ' BringToFront moves each one to the start of the Controls collection, and
                        ' docking processes controls from the end. Each new bar therefore lands
                        ' after those already present, and screen order matches m_bars.
                        Dim bar As New SingleBar(Me)
                        Me.m_bars.Add(bar)
                        Me.BarsContainer.Controls.Add(bar)
                        bar.Orientation = Me.m_orientation
                        bar.Logarithmic = Me.m_logarithmic
                        Select Case Me.Orientation
                            Case WidgetControl.BarOrientation.Vertical
                                bar.Dock = System.Windows.Forms.DockStyle.Top
                            Case WidgetControl.BarOrientation.Horizontal
                                bar.Dock = System.Windows.Forms.DockStyle.Left
                        End Select
                        bar.BringToFront()
                    End While
                ElseIf value < Me.m_bars.Count Then
                    While value < Me.m_bars.Count
                        ' Bars are removed from the end. If the current bar goes, the selection
                        ' falls back to the first bar, which remains because value is at least 1.
                        Dim ctrl As System.Windows.Forms.Control = Me.m_bars.Item(Me.m_bars.Count - 1)
                        Me.m_bars.RemoveAt((Me.m_bars.Count - 1))
                        Me.BarsContainer.Controls.Remove(ctrl)
                        If ctrl Is Me.m_currentBar Then Me.m_currentBar = Me.m_bars.Item(0)
                        ' Disposed only after it is out of both m_bars and the container and is no
                        ' longer current.
                        ctrl.Dispose()
                    End While
                End If
                ' Example: with AutoPosition on, vertical bars and a container 302 pixels high,
                ' going from 1 bar to 3 gives three 100-pixel slots through ResizeBars.
                If Me.AutoPosition Then
                    ResizeBars()
                End If
                Me.BarsContainer.ResumeLayout()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The gap added to each bar's slot. Outside auto-position mode, the total extent (bar count
    ''' times gap plus BarWidth) must stay within c_MaxDisplayWidth; 1000 bars with BarWidth 25 and
    ''' gap 10 need 35000 and are reported. In auto-position mode the check is skipped, but an
    ''' accepted gap still ends that mode. Negative gaps are ignored without a report.
    ''' </summary>
    Public Property BarSeparation() As Integer
        Get
            Return Me.m_barSeparation
        End Get
        Set(ByVal value As Integer)
            If Not Me.m_autoPosition And (Me.m_bars.Count * (value + Me.m_barWidth)) > c_MaxDisplayWidth Then
                WidgetManagement.Report_Error(Errors.ValueOutOfRange)
            ElseIf value >= 0 Then
                Me.AutoPosition = False
                Me.m_barSeparation = value
                ' Each slot becomes gap plus BarWidth along the stacking direction: height for
                ' vertical bars, width for horizontal ones.
                If Me.m_orientation = WidgetControl.BarOrientation.Vertical Then
                    For Each bar As SingleBar In Me.m_bars
                        bar.Height = Me.m_barSeparation + Me.m_barWidth
                    Next
                Else
                    For Each bar As SingleBar In Me.m_bars
                        bar.Width = Me.m_barSeparation + Me.m_barWidth
                    Next
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Zero and negative values are ignored. The new width goes to the shared
    ''' SingleBar.SingleBarWidth. Slot sizes are not recomputed here, so they change only at the
    ''' next ResizeBars or BarSeparation set.
    ''' </summary>
    Public Property BarWidth() As Integer
        Get
            Return Me.m_barWidth
        End Get
        Set(ByVal value As Integer)
            If value > 0 Then
                Me.m_barWidth = value
                SingleBar.SingleBarWidth = value
                Me.BarsContainer.Invalidate()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The 1-based index of m_currentBar in m_bars, or -1 when there are no bars. Out-of-range
    ''' writes, including 0, are ignored without a report.
    ''' </summary>
    Public Property CurrentBar() As Integer
        Get
            If Me.m_currentBar Is Nothing AndAlso Me.m_bars.Count > 0 Then
                Me.m_currentBar = Me.m_bars.Item(0)
            ElseIf Me.m_bars.Count = 0 Then
                Return -1
            End If
            Return Me.m_bars.IndexOf(Me.m_currentBar) + 1
        End Get
        Set(ByVal value As Integer)
            If value > 0 AndAlso value <= Me.m_bars.Count Then
                Me.m_currentBar = Me.m_bars.Item(value - 1)
            End If
        End Set
    End Property

    Public Property FirstBar() As Integer
        Get
            Return Me.m_firstBar
        End Get
        Set(ByVal Value As Integer)
            Me.m_firstBar = Value
            ' The stored value is kept either way. It scrolls only when scrollable and 1 <= Value <=
            ' BarCount; like CurrentBar it counts bars from 1.
            If Me.m_scrollable AndAlso Value > 0 AndAlso Value <= Me.BarCount Then
                Me.BarsContainer.ScrollControlIntoView(Me.m_bars.Item(Value - 1))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Like LabelPen, the colour is set on SingleBar as a whole and the widget is invalidated.
    ''' </summary>
    Public Property LabelBackground() As System.Drawing.Color
        Get
            Return Me.m_labelBackground
        End Get
        Set(ByVal Value As Color)
            Me.m_labelBackground = Value
            SingleBar.LabelBackground = Value
            Me.Invalidate()
        End Set
    End Property

    Public Property LabelPen() As System.Drawing.Color
        Get
            Return Me.m_LabelPen
        End Get
        Set(ByVal Value As Color)
            Me.m_LabelPen = Value
            SingleBar.LabelPen = Value
            Me.Invalidate()
        End Set
    End Property

    Public Property LabelWidth() As Integer
        Get
            Return Me.m_labelWidth
        End Get
        Set(ByVal Value As Integer)
            Me.m_labelWidth = Value
        End Set
    End Property

    ''' <summary>
    ''' Only the limits strip uses this colour, so it is passed on and only the strip repaints.
    ''' </summary>
    Public Property LimitsBackground() As System.Drawing.Color
        Get
            Return Me.m_limitsBackground
        End Get
        Set(ByVal Value As Color)
            Me.m_limitsBackground = Value
            Me.m_Limits.LimitsBackground = Value
            Me.m_Limits.Invalidate()
        End Set
    End Property

    Public Property LimitsLine() As Boolean
        Get
            Return Me.m_limitsLine
        End Get
        Set(ByVal Value As Boolean)
            Me.m_limitsLine = Value
        End Set
    End Property

    Public Property LimitsPen() As System.Drawing.Color
        Get
            Return Me.m_limitsPen
        End Get
        Set(ByVal Value As Color)
            Me.m_limitsPen = Value
            Me.m_Limits.LimitsPen = Value
            Me.m_Limits.Invalidate()
        End Set
    End Property

    Public Property LimitsWidth() As Integer
        Get
            Return Me.m_limitsWidth
        End Get
        Set(ByVal Value As Integer)
            Me.m_limitsWidth = Value
        End Set
    End Property

    ''' <summary>
    ''' Each existing bar gets the new flag, and bars made later copy m_logarithmic in BarCount.
    ''' Values already stored are kept as they are; only later writes through Value, Maximum,
    ''' Minimum, the limits and Origin face the positive-only check.
    ''' </summary>
    Public Property Logarithmic() As Boolean
        Get
            Return Me.m_logarithmic
        End Get
        Set(ByVal Value As Boolean)
            Me.m_logarithmic = Value
            For Each bar As SingleBar In Me.m_bars
                bar.Logarithmic = Value
            Next
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Setting the top of the scale updates three places that must agree: m_maximum, the limits
    ''' strip, and the numeric part in the shared SingleBar.Max. ResizeBars then runs whatever
    ''' AutoPosition is, which recomputes m_barSeparation from the container size.
    ''' </summary>
    Public Property Maximum() As NumberOrString
        Get
            Return Me.m_maximum
        End Get
        Set(ByVal Val As NumberOrString)
            If Me.Logarithmic AndAlso Val.n <= 0 Then
                WidgetManagement.Report_Error(Errors.InvalidValue)
            Else
                Me.m_maximum = Val
                Me.m_Limits.Max = Val
                Me.m_Limits.Invalidate()
                SingleBar.Max = Val.n
                ResizeBars()
            End If
        End Set
    End Property

    ''' <summary>
    ''' RMAXIMUM, SMAXIMUM and IMAXIMUM wrap their argument in a NumberOrString and go through
    ''' Maximum, so the same check and updates apply. The integer getter rounds half to even.
    ''' </summary>
    Public Property RMAXIMUM() As Double
        Get
            Return Me.m_maximum.n
        End Get
        Set(ByVal value As Double)
            Me.Maximum = New NumberOrString(value)
        End Set
    End Property

    Public Property SMAXIMUM() As String
        Get
            Return Me.m_maximum.s
        End Get
        Set(ByVal value As String)
            Me.Maximum = New NumberOrString(value)
        End Set
    End Property

    Public Property IMAXIMUM() As Integer
        Get
            Return CType(Me.m_maximum.n, Integer)
        End Get
        Set(ByVal value As Integer)
            Me.Maximum = New NumberOrString(value)
        End Set
    End Property

    ''' <summary>
    ''' Mirror of Maximum for the bottom of the scale, feeding m_Limits.Min and SingleBar.Min and
    ''' then refitting the bars.
    ''' </summary>
    Public Property Minimum() As NumberOrString
        Get
            Return Me.m_minimum
        End Get
        Set(ByVal Val As NumberOrString)
            If Me.Logarithmic AndAlso Val.n <= 0 Then
                WidgetManagement.Report_Error(Errors.InvalidValue)
            Else
                Me.m_minimum = Val
                Me.m_Limits.Min = Val
                Me.m_Limits.Invalidate()
                SingleBar.Min = Val.n
                ResizeBars()
            End If
        End Set
    End Property

    Public Property RMINIMUM() As Double
        Get
            Return Me.m_minimum.n
        End Get
        Set(ByVal value As Double)
            Me.Minimum = New NumberOrString(value)
        End Set
    End Property

    Public Property SMINIMUM() As String
        Get
            Return Me.m_minimum.s
        End Get
        Set(ByVal value As String)
            Me.Minimum = New NumberOrString(value)
        End Set
    End Property

    Public Property IMINIMUM() As Integer
        Get
            Return CType(Me.m_minimum.n, Integer)
        End Get
        Set(ByVal value As Integer)
            Me.Minimum = New NumberOrString(value)
        End Set
    End Property

    ''' <summary>
    ''' ChangeOrientation re-docks the bars and the limits strip and re-slots the bars, so a change
    ''' shows at once.
    ''' </summary>
    Public Property Orientation() As WidgetControl.BarOrientation
        Get
            Return Me.m_orientation
        End Get
        Set(ByVal Value As WidgetControl.BarOrientation)
            Me.m_orientation = Value
            Me.ChangeOrientation()
        End Set
    End Property

    Public Property ScrollIncrement() As WBars.BarsScrollIncrement
        Get
            Return Me.m_scrollIncrement
        End Get
        Set(ByVal Value As WBars.BarsScrollIncrement)
            Me.m_scrollIncrement = Value
        End Set
    End Property

    ''' <summary>
    ''' Turning scrolling on lets BarsContainer show scroll bars and clears the auto-position flag
    ''' directly, so no refit runs. FirstBar scrolls only while this is on.
    ''' </summary>
    Public Property Scrollable() As Boolean
        Get
            Return Me.m_scrollable
        End Get
        Set(ByVal Value As Boolean)
            Me.m_scrollable = Value
            If Value Then
                Me.BarsContainer.AutoScroll = True
                Me.m_autoPosition = False
            Else
                Me.BarsContainer.AutoScroll = False
            End If
        End Set
    End Property

    ''' <summary>
    ''' Goes to every bar through SingleBar and to the limits strip, which shows or hides its labels
    ''' to match.
    ''' </summary>
    Public Property ShowLabels() As Boolean
        Get
            Return Me.m_showLabels
        End Get
        Set(ByVal Value As Boolean)
            Me.m_showLabels = Value
            SingleBar.ShowLabels = Value
            Me.m_Limits.ShowLabels = Value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Showing or hiding the strip changes the room the bars can use, so the slots are recomputed
    ''' straight away.
    ''' </summary>
    Public Property ShowLimits() As Boolean
        Get
            Return Me.m_showLimits
        End Get
        Set(ByVal Value As Boolean)
            Me.m_showLimits = Value
            Me.m_Limits.Visible = Value
            ResizeBars()
        End Set
    End Property

    ''' <summary>
    ''' Refresh repaints the container and its bars immediately rather than queueing a repaint.
    ''' </summary>
    Public Property ShowValues() As Boolean
        Get
            Return Me.m_showValues
        End Get
        Set(ByVal Value As Boolean)
            Me.m_showValues = Value
            SingleBar.ShowValues = Value
            Me.BarsContainer.Refresh()
        End Set
    End Property

    ''' <summary>
    ''' SingleBar.ValueBackground is shared by all bars, but only the current bar is invalidated;
    ''' the others show the change at their next repaint. ValuePen works the same way.
    ''' </summary>
    Public Property ValueBackground() As System.Drawing.Color
        Get
            Return Me.m_valueBackground
        End Get
        Set(ByVal Value As Color)
            Me.m_valueBackground = Value
            SingleBar.ValueBackground = Value
            Me.m_currentBar.Invalidate()
        End Set
    End Property

    Public Property ValuePen() As System.Drawing.Color
        Get
            Return Me.m_valuePen
        End Get
        Set(ByVal Value As Color)
            Me.m_valuePen = Value
            SingleBar.ValuePen = Value
            Me.m_currentBar.Invalidate()
        End Set
    End Property

    Public Property ValueWidth() As Integer
        Get
            Return Me.m_valueWidth
        End Get
        Set(ByVal Value As Integer)
            If Value > 0 Then
                Me.m_valueWidth = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' One entry per bar in m_bars order, so index 0 holds bar 1.
    ''' </summary>
    Public Property Values() As NumberOrString()
        Get
            Dim rtnList As New List(Of NumberOrString)
            For Each bar As SingleBar In Me.m_bars
                rtnList.Add(bar.Value)
            Next
            Return rtnList.ToArray
        End Get
        Set(ByVal Vals As NumberOrString())
            ' Writes the smaller of Vals.Length and BarCount, starting from bar 1. Example with 3
            ' bars: 5 values set bars 1 to 3 and drop the last two; 2 values set bars 1 and 2 and
            ' leave bar 3 as it was. An empty array sets nothing but still refreshes. No
            ' logarithmic check is made here.
            Dim length As Integer
            If Vals.Length >= m_bars.Count Then
                length = m_bars.Count - 1
            Else
                length = Vals.Length() - 1
            End If
            For i As Integer = 0 To length
                m_bars.Item(i).Value = Vals(i)
                ' Auto-scaling only widens the range, through Maximum or Minimum so m_Limits and
                ' SingleBar.Max/Min follow.
                If m_autoScale Then
                    If Vals(i) > m_maximum Then
                        Maximum = Vals(i)
                    ElseIf Vals(i) < m_minimum Then
                        Minimum = Vals(i)
                    End If
                End If
            Next
            Me.BarsContainer.Refresh()
        End Set
    End Property

    ''' <summary>
    ''' RVALUES, SVALUES and IVALUES convert each element to a NumberOrString and assign through
    ''' Values, so the truncation and auto-scaling rules there apply.
    ''' </summary>
    Public Property RVALUES() As Double()
        Get
            Dim rtnList As New List(Of Double)
            For Each bar As SingleBar In Me.m_bars
                rtnList.Add(bar.Value.n)
            Next
            Return rtnList.ToArray
        End Get
        Set(ByVal value() As Double)
            Dim nosList As New List(Of NumberOrString)
            For Each v As Double In value
                nosList.Add(New NumberOrString(v))
            Next
            Me.Values = nosList.ToArray
        End Set
    End Property

    Public Property SVALUES() As String()
        Get
            Dim rtnList As New List(Of String)
            For Each bar As SingleBar In Me.m_bars
                rtnList.Add(bar.Value.s)
            Next
            Return rtnList.ToArray
        End Get
        Set(ByVal value() As String)
            Dim nosList As New List(Of NumberOrString)
            For Each v As String In value
                nosList.Add(New NumberOrString(v))
            Next
            Me.Values = nosList.ToArray
        End Set
    End Property

    Public Property IVALUES() As Integer()
        Get
            Dim rtnList As New List(Of Integer)
            For Each bar As SingleBar In Me.m_bars
                rtnList.Add(CType(bar.Value.n, Integer))
            Next
            Return rtnList.ToArray
        End Get
        Set(ByVal value() As Integer)
            Dim nosList As New List(Of NumberOrString)
            For Each v As Integer In value
                nosList.Add(New NumberOrString(v))
            Next
            Me.Values = nosList.ToArray
        End Set
    End Property

#End Region

#Region " DECLARATIONS FOR RUNTIME "

    ''' <summary>
    ''' This is Nothing until Initialize or the CurrentBar getter assigns it. The per-bar
    ''' properties, ValueBackground and ValuePen use it without a check.
    ''' </summary>
    Private m_currentBar As SingleBar
    ''' <summary>
    ''' Public fields that ShowLimits and BarWidth read back. Writing them directly skips what those
    ''' setters pass on to the strip and to SingleBar. Bars start 25 pixels wide.
    ''' </summary>
    Public m_showLimits As Boolean
    Public m_barWidth As Integer = 25

    Private m_appearance As WidgetControl.Appearance
    Private m_autoPosition As Boolean
    Private m_autoScale As Boolean
    Private m_barBackground As System.Drawing.Color
    ''' <summary>
    ''' The bars in display order; index i is bar i + 1 for CurrentBar, FirstBar and Values.
    ''' BarCount keeps between 1 and 2000 entries here once the constructor has run.
    ''' </summary>
    Private m_bars As New System.Collections.Generic.List(Of SingleBar)
    ''' <summary>
    ''' Extra space per slot beyond BarWidth. It is set by BarSeparation and Initialize and
    ''' overwritten by every ResizeBars.
    ''' </summary>
    Private m_barSeparation As Integer

    Private m_firstBar As Integer

    Private m_labelBackground As System.Drawing.Color
    Private m_LabelPen As System.Drawing.Color

    Private m_labelWidth As Integer
    Private m_limitsBackground As System.Drawing.Color
    Private m_limitsLine As Boolean
    Private m_limitsPen As System.Drawing.Color
    Private m_limitsWidth As Integer
    Private m_logarithmic As Boolean
    ''' <summary>
    ''' Scale bounds. Besides Maximum and Minimum, the Value and Values setters compare against them
    ''' when auto-scaling.
    ''' </summary>
    Private m_maximum As WidgetControl.NumberOrString
    Private averageWidth As Integer
    Private labelHeight As Integer
    Private m_minimum As WidgetControl.NumberOrString
    Private m_orientation As WidgetControl.BarOrientation
    Private m_scrollIncrement As WBars.BarsScrollIncrement
    Private m_scrollPosition As Integer
    Private m_scrollable As Boolean

    Private m_showLabels As Boolean
    Private m_showValues As Boolean

    Private m_valueBackground As System.Drawing.Color
    Private m_valuePen As System.Drawing.Color
    Private m_valueWidth As Integer

    ''' <summary>
    ''' Upper bound that BarSeparation checks bar count times slot size against.
    ''' </summary>
    Private Const c_MaxDisplayWidth As Integer = 32767

#End Region

#Region " PRIVATE METHODS "

    ''' <summary>
    ''' Splits the container's client extent, less 2 pixels, into one equal slot per bar along the
    ''' stacking direction. When a slot exceeds BarWidth, the surplus becomes m_barSeparation;
    ''' otherwise the separation drops to 0 and each bar gets the smaller slot. Example, vertical: a
    ''' client height of 302 and 3 bars give 300 / 3 = 100, so separation 75 with BarWidth 25. At
    ''' height 62, 60 / 3 = 20 is not above 25, so separation is 0 and each bar is 20 high.
    ''' </summary>
    Private Sub ResizeBars()
        If Me.Orientation = WidgetControl.BarOrientation.Vertical Then
            ' The / operator yields a Double and CType rounds half to even, so 299 / 3 = 99.67
            ' becomes 100. The count is at least 1 once the constructor has set BarCount.
            Dim slotHeight As Integer = CType(((Me.BarsContainer.ClientRectangle.Height - 2) / Me.m_bars.Count), Integer)
            If slotHeight > m_barWidth Then
                Me.m_barSeparation = slotHeight - m_barWidth
                For Each bar As SingleBar In Me.m_bars
                    bar.Height = Me.m_barSeparation + Me.m_barWidth
                Next
            Else
                Me.m_barSeparation = 0
                For Each bar As SingleBar In Me.m_bars
                    bar.Height = slotHeight
                Next
            End If
        Else
            Dim slotWidth As Integer = CType(((Me.BarsContainer.ClientRectangle.Width - 2) / Me.m_bars.Count), Integer)
            If slotWidth > m_barWidth Then
                Me.m_barSeparation = slotWidth - m_barWidth
                For Each bar As SingleBar In Me.m_bars
                    bar.Width = Me.m_barSeparation + Me.m_barWidth
                Next
            Else
                Me.m_barSeparation = 0
                For Each bar As SingleBar In Me.m_bars
                    bar.Width = slotWidth
                Next
            End If
        End If
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Vertical stacks the bars from the top with the limits strip along the bottom; horizontal
    ''' lines them up from the left with the strip on the left. Orientation is pushed to each bar
    ''' and to the strip before ResizeBars, because the slot size depends on which extent is
    ''' divided.
    ''' </summary>
    Private Sub ChangeOrientation()
        If Me.Orientation = WidgetControl.BarOrientation.Vertical Then
            For Each bar As SingleBar In Me.m_bars
                bar.Dock = System.Windows.Forms.DockStyle.Top
                bar.Orientation = Me.m_orientation
            Next
            Me.m_Limits.Dock = System.Windows.Forms.DockStyle.Bottom
        Else
            For Each bar As SingleBar In Me.m_bars
                bar.Dock = System.Windows.Forms.DockStyle.Left
                bar.Orientation = Me.m_orientation
            Next
            Me.m_Limits.Dock = System.Windows.Forms.DockStyle.Left
        End If
        Me.m_Limits.Orientation = Me.m_orientation
        Me.ResizeBars()
    End Sub

#End Region

#Region " EVENT HANDLERS "

    ''' <summary>
    ''' KeyData includes modifier flags, so only F1 with no Shift, Ctrl or Alt matches. Whether help
    ''' appears depends on a global WidgetManagement switch.
    ''' </summary>
    Private Sub WBars_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyData = System.Windows.Forms.Keys.F1 Then
            If WidgetManagement.ShowContextHelpOnF1 Then
                WidgetSharedLibrary.ShowContextHelp(Me, WidgetName)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Load is raised before the control is first shown, so an auto-positioned widget is fitted
    ''' here.
    ''' </summary>
    Private Sub WBars_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Me.AutoPosition Then
            ResizeBars()
        End If
    End Sub

    ''' <summary>
    ''' Right-click help follows its own global switch, separate from the F1 one.
    ''' </summary>
    Private Sub WBars_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        If e.Button = Windows.Forms.MouseButtons.Right Then
            If WidgetManagement.ShowContextHelpOnRightClick Then
                WidgetSharedLibrary.ShowContextHelp(Me, WidgetName)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Bound to BarsContainer.Resize, not to the widget's own Resize, so it reacts whenever the bar
    ''' area changes size.
    ''' </summary>
    Private Sub WBars_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BarsContainer.Resize
        If Me.AutoPosition Then
            Me.ResizeBars()
        End If
    End Sub

#End Region

#Region " PUBLIC METHODS "

    ''' <summary>
    ''' Makes bar 1 current and pushes the scale, bar width, label, value and background settings
    ''' into the shared SingleBar members, so properties set before this call take effect. The
    ''' container is brought to the front of the widget's z-order and given a single border. The
    ''' bars are then taken out and added back with orientation and docking reapplied, and refitted
    ''' if AutoPosition is on.
    ''' </summary>
    Public Sub Initialize() Implements WidgetControl.IWidget.Initialize
        ' m_bars is non-empty here because the constructor set BarCount to 1 and the BarCount
        ' setter rejects anything below 1; an empty list would make Item(0) throw.
        Me.m_currentBar = m_bars.Item(0)
        ' Uses the container's width whatever the orientation; ResizeBars replaces this value if
        ' it runs below.
        Me.m_barSeparation = Me.BarsContainer.ClientRectangle.Width - Me.BarWidth
        SingleBar.Max = Me.Maximum.n
        SingleBar.Min = Me.Minimum.n
        SingleBar.SingleBarWidth = Me.BarWidth
        SingleBar.ShowLabels = Me.ShowLabels
        SingleBar.ShowValues = Me.ShowValues
        SingleBar.Background = Me.BarBackground
        Me.BarsContainer.BringToFront()
        Me.BarsContainer.BackColor = Me.BarBackground
        Me.BarsContainer.BorderStyle = Windows.Forms.BorderStyle.FixedSingle
        ' Clearing first keeps the bars from being added twice, and the loop re-adds them in
        ' m_bars order.
        Me.BarsContainer.Controls.Clear()
        For Each bar As SingleBar In m_bars
            Me.BarsContainer.Controls.Add(bar)
            bar.Parent = Me.BarsContainer
            bar.Orientation = Me.m_orientation
            Select Case Me.Orientation
                Case WidgetControl.BarOrientation.Vertical
                    bar.Dock = System.Windows.Forms.DockStyle.Top
                Case Else
                    bar.Dock = System.Windows.Forms.DockStyle.Left
            End Select
        Next
        If Me.AutoPosition Then
            ResizeBars()
        End If
        ' Goes through the Title property, so it reaches WidgetSharedLibrary.DialogTitle and
        ' replaces any earlier title.
        Me.Title = "Bars"
    End Sub

#End Region

#Region " ENUMERATIONS "

    ''' <summary>
    ''' The choice is stored per bar through AlarmType; this class only passes it on to the current
    ''' bar.
    ''' </summary>
    Public Enum BarsAlarmType
        Beep
        [Event]
    End Enum

    ''' <summary>
    ''' Held by the ScrollIncrement property, which only stores the choice.
    ''' </summary>
    Public Enum BarsScrollIncrement
        Bar
        Pixel
    End Enum

#End Region

End Class
