Imports System.ComponentModel
Imports System.Diagnostics.CodeAnalysis
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.VisualStyles
Imports WidgetControl

''' <summary>
''' Stripchart widget
''' </summary>
<ToolboxBitmap(GetType(WStripChart), "StripChart.ico")> _
<Designer(GetType(WidgetControl.CustomControlDesigner))> _
Partial Public Class WStripChart
    Inherits UserControl
    Implements ICustomTypeDescriptor
    Implements IWidget
    Implements IGenericAttributes
    Implements IDialogAttributes

#Region "Variable Declarations"

#Region "Stock Properties"
    Private m_ID As Short = 0
    Private m_SysID As Short = 0
    ''' <summary>
    ''' These are the names shown by GetProperties. A name appears only if a browsable property with
    ''' it exists, so Size and Name, marked Browsable(False), stay hidden. Visible is listed twice,
    ''' and each descriptor is still added once.
    ''' </summary>
    Private VisibleProperties As String() = {"Appearance", _
                                             "Background", _
                                             "Border", _
                                             "Height", _
                                             "HelpFile", _
                                             "HelpTopic", _
                                             "InsideHeight", _
                                             "InsideWidth", _
                                             "StackingOrder", _
                                             "UserData", _
                                             "Version", _
                                             "Visible", _
                                             "Width", _
                                             "X", _
                                             "Y", _
                                             "Maximizable", _
                                             "Minimizable", _
                                             "Movable", _
                                             "Resizable", _
                                             "SystemMenu", _
                                             "SystemMenuCount", _
                                             "SystemMenuEvent", _
                                             "Title", _
                                             "AutoScale", _
                                             "AutoTick", _
                                             "AxisLabel", _
                                             "Closeable", _
                                             "CurrentAxis", _
                                             "CurrentTrace", _
                                             "Digits", _
                                             "GridPen", _
                                             "LogTicks", _
                                             "Logarithmic", _
                                             "Marker", _
                                             "Marker1Trace", _
                                             "Marker2Trace", _
                                             "Marker1X", _
                                             "Marker1Y", _
                                             "Marker2X", _
                                             "Marker2Y", _
                                             "MinimumScroll", _
                                             "MinorTicks", _
                                             "NumberFormat", _
                                             "Orientation", _
                                             "Origin", _
                                             "Pen", _
                                             "PointCapacity", _
                                             "PointLocation", _
                                             "PointSymbol", _
                                             "Range", _
                                             "SharedX", _
                                             "ShowGrid", _
                                             "ShowNumbering", _
                                             "ShowTicks", _
                                             "TabStop", _
                                             "TickOrigin", _
                                             "TickSpacing", _
                                             "TraceBackground", _
                                             "TraceCount", _
                                             "TraceLabel", _
                                             "TracePen", _
                                             "TraceVisible", _
                                             "UserScroll", _
                                             "ValidPoints", _
                                             "Value", _
                                             "Values", _
                                             "Visible", _
                                             "Location", _
                                             "Size", _
                                             "Name"}
#End Region

    Private m_border As Boolean = True
    Private m_helpFile As String = ""
    Private m_helpTopic As String = ""
    Private m_userData As String = ""

    Private Const m_Version As String = "10.0"

    Private m_Visible As Boolean = True

    ''' <summary>
    ''' The control has exactly these two axes, and m_currentAxis points at one of them.
    ''' </summary>
    Private m_XAxis As New StripChartAxis
    Private m_YAxis As New StripChartAxis
    Private m_LabelFont As New Font("Consolas", 11, FontStyle.Regular)
    Private m_appearance As Appearance = Appearance.Standard
    ''' <summary>
    ''' Field initialisers run in declaration order, so m_XAxis already exists here.
    ''' </summary>
    Private m_currentAxis As StripChartAxis = m_XAxis

    ''' <summary>Stripchart traces</summary>
    Private m_traces As New List(Of StripChartTrace)(4)

    ''' <summary>Current stripchart trace</summary>
    Private m_currentTrace As StripChartTrace

    ''' <summary>Color of stripchart grid</summary>
    Private m_GridPen As Color = Color.Black

    ''' <summary>
    ''' Marker type
    ''' </summary>
    Private m_Marker As StripChartGraphMarker = StripChartGraphMarker.None

    ''' <summary>Trace number for the first marker</summary>
    Private m_Marker1Trace As Integer = 1

    ''' <summary>Trace number for the second marker</summary>
    Private m_Marker2Trace As Integer = 1

    ''' <summary>first marker X position</summary>
    Private m_Marker1X As Double
    ''' <summary>first marker Y position</summary>
    Private m_Marker1Y As Double

    ''' <summary>second marker X position</summary>
    Private m_Marker2X As Double
    ''' <summary>second marker Y position</summary>
    Private m_Marker2Y As Double

    ''' <summary>Stripchart orientation</summary>
    Private m_Orientation As StripChartOrientation = StripChartOrientation.Up
    ''' <summary>
    ''' Derived from Orientation: True for Up and Down, and updated by the Orientation setter.
    ''' </summary>
    Private m_horizontal As Boolean = True

    ''' <summary>Share X axis flag</summary>
    Private m_SharedX As Boolean

    Private m_ShowGrid As StripChartShowGrid = StripChartShowGrid.Minor
    Private m_TraceBackground As Color = Color.White
    Private m_Pen As Color = Color.Black

    ''' <summary>
    ''' Draws ticks, axis boxes and marker value boxes. The Pen setter rebuilds it.
    ''' </summary>
    Private m_truePen As New Pen(Color.Black)
    Private m_trueBrush As New SolidBrush(Color.Black)

    ''' <summary>
    ''' A percentage of the X range; see the Values setter.
    ''' </summary>
    Private m_minimumScroll As Integer = 5

    ''' <summary>
    ''' The X position given to the next value written through Value or Values.
    ''' </summary>
    Private m_pointLocation As Single
    Private m_userScroll As Boolean
    ''' <summary>
    ''' This format is shared by both axes. Every Auto evaluation in NumberFormat, Value and Values
    ''' overwrites it, and GetTickLabel formats the labels of an Auto axis with it.
    ''' </summary>
    Private chosenFormat As StripChartNumberFormat

#End Region

#Region "Private Fields"

    'Drawing areas
    Private m_fullRect As Rectangle                  'Area enclosing whole widget
    Private m_leftAxisRect, m_bottomAxisRect As Rectangle       'Left and bottom axes (numbering, label)
    Private m_topTickBarRect, m_bottomTickBarRect As Rectangle  'Top and bottom tick bars
    Private m_leftTickBarRect As Rectangle                      'Left tick bar
    Private m_leftLabelRect, m_bottomLabelRect As Rectangle     'Left and bottom label areas
    Private m_rightTickBarRect As Rectangle                     'Right tick bar
    Private m_markerRect, m_marker1Rect, m_marker2Rect, m_marker3Rect As Rectangle  'Marker drawing rectangle
    Private m_gridRect As Rectangle                             'Grid drawing area
    Private m_traceLabelRect As Rectangle                       'Rectangle for trace colors and labels
    Private m_bottomScrollRect, m_rightScrollRect As Rectangle  'Scroll bar area for horizontal and vertical stripchart
    Private m_dataRect As Rectangle                             'Data rectangle

    ''' <summary>
    ''' A value above 0 enables DrawTraceLabels and divides the label count there.
    ''' </summary>
    Private m_traceLines As Integer          'Trace lines
    Private m_traceLabels As Integer         'Trace labels
    Private m_textBoxHeight As Integer
    Private m_fontWidth As Integer
    Private Const m_padding As Integer = 2
    ''' <summary>
    ''' Tick length in pixels, given to an axis as TickHeight when the other axis shows ticks.
    ''' </summary>
    Private Const m_tickHeight As Integer = 6

    ''' <summary>
    ''' A value of 1 or 2 selects a marker, 3 the delta or ratio readout, and 0 nothing.
    ''' </summary>
    Private m_selectedMarker As Integer = 2  'selected marker to be moved

    ''' <summary>
    ''' Event numbers passed to BPW_log_event with the matching event names.
    ''' </summary>
    Private Const Marker1MovedEvent As Integer = 0
    Private Const Marker2MovedEvent As Integer = 1
    Private Const ScrolledEvent As Integer = 2

#End Region

    ''' <summary>
    ''' Lays out the drawing areas: the trace-label legend at the top, the marker panel (one row
    ''' per marker area) at the bottom, and around the grid the tick bars, the numbering bands and
    ''' the axis label bands of the axis drawn on each side, then the scroll bar. The axes take
    ''' their pixel lengths from the grid.
    ''' </summary>
    Private Sub CreateRectangles()
        Const scrollSize As Integer = 20
        m_fullRect = New Rectangle(0, 0, ClientSize.Width - 1, ClientSize.Height - 1)
        Dim left As Integer = m_fullRect.Left + m_padding
        Dim top As Integer = m_fullRect.Top + m_padding
        Dim right As Integer = m_fullRect.Right - m_padding
        Dim bottom As Integer = m_fullRect.Bottom - m_padding

        'Trace labels, up to 4 to a row, each row 1.5 font heights
        m_traceLabels = 0
        For Each trace As StripChartTrace In m_traces
            If Not String.IsNullOrEmpty(trace.TraceLabel) Then m_traceLabels += 1
        Next
        m_traceLines = CInt(Math.Ceiling(m_traceLabels / 4))
        m_traceLabelRect = New Rectangle(left, top, right - left, m_traceLines * m_textBoxHeight)
        If m_traceLines > 0 Then top = m_traceLabelRect.Bottom + m_padding

        'Marker panel: marker 1, marker 2 and the delta or ratio readout stacked in rows
        Dim markerRows As Integer = 0
        Select Case m_Marker
            Case StripChartGraphMarker.One
                markerRows = 1
            Case StripChartGraphMarker.Two
                markerRows = 2
            Case StripChartGraphMarker.Delta, StripChartGraphMarker.Ratio
                markerRows = 3
        End Select
        Dim rowHeight As Integer = m_textBoxHeight + 2 * m_padding
        m_markerRect = New Rectangle(left, bottom - markerRows * rowHeight, right - left, markerRows * rowHeight)
        m_marker1Rect = New Rectangle(left, m_markerRect.Top, right - left, rowHeight)
        m_marker2Rect = New Rectangle(left, m_marker1Rect.Bottom, right - left, rowHeight)
        m_marker3Rect = New Rectangle(left, m_marker2Rect.Bottom, right - left, rowHeight)
        If markerRows > 0 Then bottom = m_markerRect.Top - m_padding

        'The axis laid across the screen is numbered at the bottom, the other on the left
        Dim acrossAxis As StripChartAxis = If(m_horizontal, m_XAxis, m_YAxis)
        Dim sideAxis As StripChartAxis = If(m_horizontal, m_YAxis, m_XAxis)
        Dim halfFont As Integer = CInt(FontHeight / 2) + 1
        Dim sideTicks As Integer = If(sideAxis.ShowTicks, m_tickHeight, 0)
        Dim endTicks As Integer = If(acrossAxis.ShowTicks, m_tickHeight, 0)
        Dim sideNumbers As Integer = If(sideAxis.ShowNumbering, sideAxis.Digits * m_fontWidth, 0)
        Dim acrossNumbers As Integer = If(acrossAxis.ShowNumbering, acrossAxis.Digits * m_fontWidth, 0)
        Dim sideLabel As Integer = If(sideAxis.AxisLabel.Length > 0, m_textBoxHeight, 0)
        Dim acrossLabel As Integer = If(acrossAxis.AxisLabel.Length > 0, m_textBoxHeight, 0)
        Dim scroll As Integer = If(m_userScroll, scrollSize, 0)

        Dim gridLeft As Integer = left + sideLabel + sideNumbers + sideTicks
        Dim gridTop As Integer = top + Math.Max(endTicks, If(sideAxis.ShowNumbering, halfFont, 0))
        Dim gridRight As Integer = right - Math.Max(sideTicks, If(acrossAxis.ShowNumbering, halfFont, 0)) - If(m_horizontal, 0, scroll)
        Dim gridBottom As Integer = bottom - acrossLabel - acrossNumbers - endTicks - If(m_horizontal, scroll, 0)
        m_gridRect = New Rectangle(gridLeft, gridTop, gridRight - gridLeft, gridBottom - gridTop)

        m_leftTickBarRect = If(sideAxis.ShowTicks, New Rectangle(gridLeft - m_tickHeight, gridTop, m_tickHeight, m_gridRect.Height), Rectangle.Empty)
        m_rightTickBarRect = If(sideAxis.ShowTicks, New Rectangle(gridRight, gridTop, m_tickHeight, m_gridRect.Height), Rectangle.Empty)
        m_topTickBarRect = If(acrossAxis.ShowTicks, New Rectangle(gridLeft, gridTop - m_tickHeight, m_gridRect.Width, m_tickHeight), Rectangle.Empty)
        m_bottomTickBarRect = If(acrossAxis.ShowTicks, New Rectangle(gridLeft, gridBottom, m_gridRect.Width, m_tickHeight), Rectangle.Empty)
        'Numbering bands reach half a font height past the grid ends, so end labels fit
        m_leftAxisRect = If(sideAxis.ShowNumbering, New Rectangle(gridLeft - sideTicks - sideNumbers, gridTop - halfFont, sideNumbers, m_gridRect.Height + 2 * halfFont), Rectangle.Empty)
        m_bottomAxisRect = If(acrossAxis.ShowNumbering, New Rectangle(gridLeft - halfFont, gridBottom + endTicks, m_gridRect.Width + 2 * halfFont, acrossNumbers), Rectangle.Empty)
        m_leftLabelRect = If(sideLabel > 0, New Rectangle(left, gridTop, sideLabel, m_gridRect.Height), Rectangle.Empty)
        m_bottomLabelRect = If(acrossLabel > 0, New Rectangle(gridLeft, gridBottom + endTicks + acrossNumbers, m_gridRect.Width, acrossLabel), Rectangle.Empty)
        m_bottomScrollRect = If(m_userScroll AndAlso m_horizontal, New Rectangle(gridLeft, bottom - scroll, m_gridRect.Width, scroll), Rectangle.Empty)
        m_rightScrollRect = If(m_userScroll AndAlso Not m_horizontal, New Rectangle(right - scroll, gridTop, scroll, m_gridRect.Height), Rectangle.Empty)

        m_dataRect = m_gridRect
        For Each r As Rectangle In New Rectangle() {m_leftTickBarRect, m_rightTickBarRect, m_topTickBarRect, m_bottomTickBarRect, m_leftAxisRect, m_bottomAxisRect}
            If Not r.IsEmpty Then m_dataRect = Rectangle.Union(m_dataRect, r)
        Next

        'Axis length: the grid extent along the axis plus a tick height at each end
        If m_horizontal Then
            m_XAxis.Size = New Point(0, m_gridRect.Width + 2 * m_XAxis.TickHeight)
            m_YAxis.Size = New Point(0, m_gridRect.Height + 2 * m_YAxis.TickHeight)
        Else
            m_XAxis.Size = New Point(0, m_gridRect.Height + 2 * m_XAxis.TickHeight)
            m_YAxis.Size = New Point(0, m_gridRect.Width + 2 * m_YAxis.TickHeight)
        End If
        Invalidate()
    End Sub

    ''' <summary>
    ''' The traces must exist before m_currentTrace is pointed at the first one.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' Set internal control style
        SetStyle(ControlStyles.ResizeRedraw Or _
                 ControlStyles.UserPaint Or _
                 ControlStyles.AllPaintingInWmPaint Or _
                 ControlStyles.OptimizedDoubleBuffer, _
                 True)

        ' A font created here is disposed in Dispose, which skips system fonts.
        Font = New Font("Consolas", 8, FontStyle.Regular)
        DoubleBuffered = True
        ' This is 1.5 times the font height, rounded half to even, so a FontHeight of 13 gives 20.
        m_textBoxHeight = CInt(FontHeight * 1.5)
        m_fontWidth = CustomDrawing.FontWidth(Me, Me.Font)

        'Initialize axes and opposite interior tickmark height
        UpdatePerpAxisTickHeight()

        'Set to Y axes initially since X's are default above...
        m_currentAxis = m_YAxis
        ' NumberFormat acts on m_currentAxis, so the current axis is switched to set both axes and
        ' is left on X. Each call rewrites the shared chosenFormat, so the X axis evaluation is
        ' the one kept.
        NumberFormat = StripChartNumberFormat.Auto

        m_currentAxis = m_XAxis
        NumberFormat = StripChartNumberFormat.Auto

        'Create the default traces
        TraceCount = 4
        'Set to default trace pen
        For i As Integer = 1 To TraceCount
            ' Trace i gets logical pen "GraphTrace" & i, the same default that TraceCount gives
            ' new traces.
            m_traces(i - 1).TracePen = WidgetManagement.pen_color(Configuration.LogicalPen("GraphTrace" & i.ToString, 256))
        Next

        'Select the first trace
        m_currentTrace = m_traces.Item(0)

        TraceBackground = SystemColors.ControlDark

        Height = 300
        Width = 400
        Title = "STRIPCHART"

    End Sub

    ''' <summary>
    ''' Dispose of widget resources
    ''' </summary>
    ''' <param name="disposing"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Each trace owns its pen and brush.
        For Each trace As StripChartTrace In m_traces
            trace.Dispose()
        Next
        If m_truePen IsNot Nothing Then m_truePen.Dispose()
        If m_trueBrush IsNot Nothing Then m_trueBrush.Dispose()
        ' System fonts are shared and must not be disposed.
        If m_LabelFont IsNot Nothing AndAlso Not m_LabelFont.IsSystemFont Then m_LabelFont.Dispose()
        If Font IsNot Nothing AndAlso Not Font.IsSystemFont Then Font.Dispose()
        MyBase.Dispose(disposing)
    End Sub

#Region "IWidget Interface"

#Region "IWidget Stock Methods"

    Public Sub Initialize() Implements IWidget.Initialize
        Title = "Stripchart"
    End Sub

    Private ReadOnly Property ImmediateParentForm() As Form
        Get
            Return FindForm()
        End Get
    End Property

#End Region

#Region "IWidget Stock Properties"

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

#End Region

#Region "IWidget Extended Properties"

    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Property Attribute(ByVal name As String) As Object Implements IWidget.Attribute
        Get
            Return WidgetSharedLibrary.Attribute(Me, name)
        End Get
        Set(ByVal value As Object)
            WidgetSharedLibrary.Attribute(Me, name) = value
        End Set
    End Property

    <System.Runtime.InteropServices.ComVisible(False)> _
    Public ReadOnly Property AttributeType(ByVal name As String) As System.Type Implements IWidget.AttributeType
        Get
            Return WidgetSharedLibrary.AttributeType(Me, name)
        End Get
    End Property

    <System.Runtime.InteropServices.ComVisible(False)> _
    Public ReadOnly Property HasAttribute(ByVal name As String) As Boolean Implements IWidget.HasAttribute
        Get
            Return WidgetSharedLibrary.HasAttribute(Me, name)
        End Get
    End Property

#End Region

#Region "IWidget Stock Methods"

    <SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")> _
    Public Shared ReadOnly Property CreatesWindow() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Parent Window to which this control is added
    ''' </summary>
    ''' <param name="parent">containing parent for this control</param>
    ''' <returns>Error value</returns>
    ''' <remarks>Base class won't add widget to render tree as we don't want to suppress the creation of the native window</remarks>
    Public Function AddToParent(ByVal parent As Object) As Errors Implements IWidget.AddToParent
        ' Always reports ParentWidgetDoesNotSupportChild, so the caller embeds the widget as a
        ' plain control.
        Return Errors.ParentWidgetDoesNotSupportChild
    End Function

    Public Shared ReadOnly Property WidgetName() As String
        Get
            Return "StripChart"
        End Get
    End Property

#End Region

#End Region

#Region "ICustomTypeDescriptor Implementation"

    ''' <summary> 
    ''' Visible properties
    ''' </summary> 
    Public ReadOnly Property PropertyNames() As String() Implements IWidget.PropertyNames
        Get
            Return VisibleProperties
        End Get
    End Property

    ''' <summary> 
    ''' A method to filter property descriptors based on whether they are visible or not 
    ''' </summary> 
    Private Function FilterProperties(ByVal pdc As PropertyDescriptorCollection) As PropertyDescriptorCollection
        'List with those properties to be visible
        Dim plist = New List(Of String)
        For Each propName As String In VisibleProperties
            plist.Add(propName)
        Next

        'Construct a new PropertyDescriptorCollection with only those in plist
        Dim newPDC = New PropertyDescriptorCollection(New PropertyDescriptor() {})
        Dim pd As PropertyDescriptor
        For Each pd In pdc
            ' A property is kept only if it is listed, browsable and not already added.
            If plist.Contains(pd.Name) AndAlso pd.IsBrowsable AndAlso Not newPDC.Contains(pd) Then
                Call newPDC.Add(pd)
            End If
        Next

        'Return this PDC
        Return newPDC
    End Function

    ''' <summary> 
    ''' Returns the collection of attributes for this object. 
    ''' </summary> 
    Public Function GetAttributes() As AttributeCollection Implements ICustomTypeDescriptor.GetAttributes
        Return TypeDescriptor.GetAttributes(Me, True)
    End Function

    ''' <summary> 
    ''' Returns the class name of this object. 
    ''' </summary> 
    Public Function GetClassName() As String Implements ICustomTypeDescriptor.GetClassName
        Return TypeDescriptor.GetClassName(Me, True)
    End Function

    ''' <summary> 
    ''' Returns the name of this object. 
    ''' </summary> 
    Public Function GetComponentName() As String Implements ICustomTypeDescriptor.GetComponentName
        Return TypeDescriptor.GetComponentName(Me, True)
    End Function

    ''' <summary> 
    ''' Returns a type converter for this object. 
    ''' </summary> 
    Public Function GetConverter() As TypeConverter Implements ICustomTypeDescriptor.GetConverter
        Return TypeDescriptor.GetConverter(Me, True)
    End Function

    ''' <summary> 
    ''' Returns the default event. 
    ''' </summary> 
    Public Function GetDefaultEvent() As EventDescriptor Implements ICustomTypeDescriptor.GetDefaultEvent
        Return TypeDescriptor.GetDefaultEvent(Me, True)
    End Function

    ''' <summary> 
    ''' Returns the default property. 
    ''' </summary> 
    Public Function GetDefaultProperty() As PropertyDescriptor Implements ICustomTypeDescriptor.GetDefaultProperty
        Return TypeDescriptor.GetDefaultProperty(Me, True)
    End Function

    ''' <summary> 
    ''' Returns an editor of the specified type. 
    ''' </summary> 
    Public Function GetEditor(ByVal editorBaseType As System.Type) As Object Implements ICustomTypeDescriptor.GetEditor
        Return TypeDescriptor.GetEditor(Me, editorBaseType, True)
    End Function

    ''' <summary> 
    ''' Returns a collection of events that can be valid for this object. 
    ''' </summary> 
    Public Function GetEvents(ByVal attributes As System.Attribute()) As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, attributes, True)
    End Function

    ''' <summary> 
    ''' Returns the events for this object. 
    ''' </summary> 
    Public Function GetEvents() As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, True)
    End Function

    ''' <summary> 
    ''' Returns a collection of properties that are valid for this object. 
    ''' </summary> 
    Public Function GetProperties(ByVal attributes As System.Attribute()) As System.ComponentModel.PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
        ' Both overloads go through the filter, so a property grid sees only the listed names.
        Return FilterProperties(TypeDescriptor.GetProperties(Me, attributes, True))
    End Function

    ''' <summary> 
    ''' Returns the properties for this object. 
    ''' </summary> 
    Public Function GetProperties() As System.ComponentModel.PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
        Return FilterProperties(TypeDescriptor.GetProperties(Me, True))
    End Function

    ''' <summary> 
    ''' Returns an owner for a given property. 
    ''' </summary> 
    Public Function GetPropertyOwner(ByVal pd As System.ComponentModel.PropertyDescriptor) As Object Implements ICustomTypeDescriptor.GetPropertyOwner
        ' The control itself serves every property.
        Return Me
    End Function

#End Region

#Region "IDialogAttributes Interface Properties"

    <Browsable(True)> _
   Public Shadows Property Background() As Color Implements IGenericAttributes.Background
        Get
            Return BackColor
        End Get
        Set(ByVal value As Color)
            BackColor = value
            Invalidate()
        End Set
    End Property

    <Browsable(True)> _
   Public Shadows Property Border() As Boolean Implements IGenericAttributes.Border
        Get
            Return m_border
        End Get
        Set(ByVal value As Boolean)
            m_border = value
        End Set
    End Property

    <Browsable(True)> _
   Public Shadows Property Focus() As Boolean Implements IGenericAttributes.Focus
        Get
            Return Focused
        End Get
        Set(ByVal value As Boolean)
            '
            ' Update the "application focus" state in the form.
            '
            If (TypeOf ImmediateParentForm Is WidgetControl.ContainedForm) Then
                CType(ImmediateParentForm, WidgetControl.ContainedForm).ApplicationFocus = value
            End If

            '
            ' Set or clear the focus.
            '
            If value Then
                ' Set focus.
                ImmediateParentForm.Show()
                ' Both branches use ImmediateParentForm without a check, so the control must be on
                ' a form.
                MyBase.Focus()
            Else
                ' Clear focus.
                ImmediateParentForm.Hide()
                WidgetControl.WidgetManagement.BPW_FocusHTBasicWindow()
            End If
        End Set
    End Property

    <Browsable(True)> _
   Public Shadows Property Height() As Integer Implements IGenericAttributes.Height
        Get
            Return WidgetSharedLibrary.DialogHeight(Me)
        End Get
        Set(ByVal Value As Integer)
            WidgetSharedLibrary.DialogHeight(Me) = Value
        End Set
    End Property

    <Browsable(True)> _
   Public Shadows Property HelpFile() As String Implements IGenericAttributes.HelpFile
        Get
            Return m_helpFile
        End Get
        Set(ByVal value As String)
            m_helpFile = value
        End Set
    End Property

    <Browsable(True)> _
   Public Shadows Property HelpTopic() As String Implements IGenericAttributes.HelpTopic
        Get
            Return m_helpTopic
        End Get
        Set(ByVal value As String)
            m_helpTopic = value
        End Set
    End Property

    <Browsable(True)> _
   Public Shadows ReadOnly Property InsideHeight() As Integer Implements IGenericAttributes.InsideHeight
        Get
            Dim retval As Integer = ClientSize.Height
            ' A level-0 widget reports its parent form's client area.
            If WidgetSharedLibrary.IsLevel0Widget(Me) Then retval = ImmediateParentForm.ClientSize.Height
            Return retval
        End Get
    End Property

    <Browsable(True)> _
   Public Shadows ReadOnly Property InsideWidth() As Integer Implements IGenericAttributes.InsideWidth
        Get
            Dim retval As Integer = ClientSize.Width
            If WidgetSharedLibrary.IsLevel0Widget(Me) Then retval = ImmediateParentForm.ClientSize.Width
            Return retval
        End Get
    End Property

    <Browsable(True)> _
   Public Shadows Property RestoreScreen() As Boolean Implements IGenericAttributes.RestoreScreen
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    <Browsable(True)> _
   Public Shadows Property StackingOrder() As Integer Implements IGenericAttributes.StackingOrder
        Get
            ' Without a parent the getter yields Nothing, which reads as 0, the same as being the
            ' first child.
            Return If(Parent IsNot Nothing AndAlso Parent.Controls IsNot Nothing, Parent.Controls.IndexOf(Me), Nothing)
        End Get
        Set(ByVal value As Integer)
            If Parent IsNot Nothing AndAlso Parent.Controls IsNot Nothing Then
                Parent.Controls.SetChildIndex(Me, value)
            End If
        End Set
    End Property


    <Browsable(True)> _
   Public Shadows Property UserData() As String Implements IGenericAttributes.UserData
        Get
            Return m_userData
        End Get
        Set(ByVal value As String)
            m_userData = value
        End Set
    End Property

    <Browsable(True)> _
   Public Shadows ReadOnly Property Version() As String Implements IGenericAttributes.Version
        Get
            Return m_Version
        End Get
    End Property

    <Browsable(True)> _
   Public Shadows Property Visible() As Boolean Implements IGenericAttributes.Visible
        Get
            ' In design mode the stored flag is reported, and the setter only stores it. At run
            ' time, visibility goes through WidgetSharedLibrary.
            If DesignMode Then Return m_Visible
            Return MyBase.Visible
        End Get
        Set(ByVal value As Boolean)
            m_Visible = value
            If (Not DesignMode) Then
                WidgetSharedLibrary.Visible(Me) = value
            End If
        End Set
    End Property

    <Browsable(True)> _
   Public Shadows Property Width() As Integer Implements IGenericAttributes.Width
        Get
            Return WidgetSharedLibrary.DialogWidth(Me)
        End Get
        Set(ByVal Value As Integer)
            WidgetSharedLibrary.DialogWidth(Me) = Value
        End Set
    End Property

    <Browsable(False)> Public Overloads Property Size() As Size
        Get
            ' Width and Height go through the dialog library, so Size follows the same path.
            Return New Size(Width, Height)
        End Get
        Set(ByVal Value As Size)
            Width = Value.Width
            Height = Value.Height
        End Set
    End Property

    <Browsable(True)> _
   Public Shadows Property X() As Integer Implements IGenericAttributes.X
        Get
            Return WidgetSharedLibrary.DialogX(Me)
        End Get
        Set(ByVal Value As Integer)
            WidgetSharedLibrary.DialogX(Me) = Value
        End Set
    End Property

    <Browsable(True)> _
   Public Shadows Property Y() As Integer Implements IGenericAttributes.Y
        Get
            Return WidgetSharedLibrary.DialogY(Me)
        End Get
        Set(ByVal Value As Integer)
            WidgetSharedLibrary.DialogY(Me) = Value
        End Set
    End Property

#End Region

#Region "IDialogAutomationAttributes Interface Properties"

    <Browsable(True)> _
    Property Maximizable() As Boolean Implements IDialogAttributes.Maximizable
        Get
            Return WidgetSharedLibrary.Maximizable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetSharedLibrary.Maximizable(Me) = value
        End Set
    End Property

    <Browsable(True)> _
    Property Minimizable() As Boolean Implements IDialogAttributes.Minimizable
        Get
            Return WidgetSharedLibrary.Minimizable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetSharedLibrary.Minimizable(Me) = value
        End Set
    End Property

    <Browsable(True)> _
    Property Movable() As Boolean Implements IDialogAttributes.Movable
        Get
            Return WidgetSharedLibrary.Movable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetSharedLibrary.Movable(Me) = value
        End Set
    End Property

    <Browsable(True)> _
    Property Resizable() As Boolean Implements IDialogAttributes.Resizable
        Get
            Return WidgetSharedLibrary.Resizable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetSharedLibrary.Resizable(Me) = value
        End Set
    End Property

#End Region

#Region "IDialogAttributes2 Interface Properties"

    Property SystemMenu() As String() Implements IDialogAttributes.SystemMenu
        Get
            Return WidgetSharedLibrary.SystemMenu(Me)
        End Get
        Set(ByVal value As String())
            WidgetSharedLibrary.SystemMenu(Me) = value
        End Set
    End Property

    Property S_SYS_MENU() As String Implements IDialogAttributes.S_SYS_MENU
        Get
            ' An empty menu reads as an empty string.
            Return If(SystemMenu.Length = 0, String.Empty, SystemMenu(0))
        End Get
        Set(ByVal value As String)
            ' Setting this replaces the whole menu with a single entry.
            Dim list As New System.Collections.Generic.List(Of String)
            list.Add(value)
            SystemMenu = list.ToArray()
        End Set
    End Property

    Property A_SYS_MENU() As String() Implements IDialogAttributes.A_SYS_MENU
        Get
            Return SystemMenu
        End Get
        Set(ByVal value As String())
            SystemMenu = value
        End Set
    End Property

    <Browsable(True)> _
    ReadOnly Property SystemMenuCount() As Integer Implements IDialogAttributes.SystemMenuCount
        Get
            Return WidgetSharedLibrary.SystemMenuCount(Me)
        End Get
    End Property

    <Browsable(True)> _
    ReadOnly Property SystemMenuEvent() As Integer Implements IDialogAttributes.SystemMenuEvent
        Get
            Return WidgetSharedLibrary.SystemMenuEvent(Me)
        End Get
    End Property

    <Browsable(True)> _
    Property Title() As String Implements IDialogAttributes.Title
        Get
            Return WidgetSharedLibrary.DialogTitle(Me)
        End Get
        Set(ByVal value As String)
            WidgetSharedLibrary.DialogTitle(Me) = value
        End Set
    End Property

#End Region

#Region "IStripChartAttributes Interface Properties"

    ''' <summary>
    ''' Widget appearance
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <Category("Appearance")> _
    Public Property Appearance() As Appearance
        Get
            Return m_appearance
        End Get
        Set(ByVal value As Appearance)
            m_appearance = value
            Invalidate()
        End Set
    End Property

    <Category("WindowStyle")> _
    Public Property Closeable() As Boolean
        Get
            Return WidgetSharedLibrary.Closable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetSharedLibrary.Closable(Me) = value
        End Set
    End Property

    ''' <summary>
    ''' Current axis which attributes to be modified apply to
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <Category("Behavior")> _
    Public Property CurrentAxis() As StripChartAxisType
        Get
            ' Any value other than X selects the Y axis.
            If m_currentAxis Is m_XAxis Then Return StripChartAxisType.X
            Return StripChartAxisType.Y
        End Get
        Set(ByVal value As StripChartAxisType)
            If value = StripChartAxisType.X Then
                m_currentAxis = m_XAxis
            Else
                m_currentAxis = m_YAxis
            End If
        End Set
    End Property

    ''' <summary>
    ''' Current trace which attributes to be modified apply to
    ''' </summary>
    ''' <value></value>
    ''' <remarks>0 designates the entire stripchart</remarks>
    <Category("Behavior")> _
    Public Property CurrentTrace() As Integer
        Get
            ' 0 means no current trace: per-trace getters return defaults and setters apply to
            ' every trace. A trace dropped by TraceCount is no longer in the list, so IndexOf
            ' gives -1 and this reads 0.
            If m_traces.Count = 0 Then Return 0
            If m_currentTrace Is Nothing Then Return 0
            Return m_traces.IndexOf(m_currentTrace) + 1
        End Get
        Set(ByVal value As Integer)
            ' Valid values are 0 to TraceCount.
            If value < 0 Or value > m_traces.Count Then
                WidgetManagement.Report_Error(Errors.ValueOutOfRange)
                Exit Property
            End If
            If value = 0 Then
                m_currentTrace = Nothing
            Else
                If m_traces.Count >= value Then m_currentTrace = m_traces(value - 1)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Color of stripchart grid
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <TypeConverter(GetType(ColorNameTypeConverter)), _
    Category("Appearance"), _
    Editor(GetType(PhysicalPenColorUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property GridPen() As Color
        Get
            Return m_GridPen
        End Get
        Set(ByVal value As Color)
            m_GridPen = value
            ' Only the grid area is repainted.
            Invalidate(m_gridRect)
        End Set
    End Property

    ''' <summary>
    ''' Type of pointers 
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <Category("Behavior")> _
    Public Property Marker() As StripChartGraphMarker
        Get
            Return m_Marker
        End Get
        Set(ByVal value As StripChartGraphMarker)
            m_Marker = value
            ' Setters that change the layout call CreateRectangles; the others only invalidate.
            CreateRectangles()
        End Set
    End Property

    ''' <summary>
    ''' Trace no for the first marker
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <Category("Data")> _
    Public Property Marker1Trace() As Integer
        Get
            Return m_Marker1Trace
        End Get
        Set(ByVal value As Integer)
            ' This is 1-based and checked against the current TraceCount. Reducing TraceCount
            ' below it later moves the marker to trace 1.
            If value < 1 Or value > m_traces.Count Then
                WidgetManagement.Report_Error(Errors.ValueOutOfRange)
                Exit Property
            End If
            m_Marker1Trace = value
            Invalidate(Rectangle.Union(m_gridRect, m_markerRect))
        End Set
    End Property

    ''' <summary>
    ''' Trace no for the second marker
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <Category("Data")> _
    Public Property Marker2Trace() As Integer
        Get
            Return m_Marker2Trace
        End Get
        Set(ByVal value As Integer)
            If value < 1 Or value > m_traces.Count Then
                WidgetManagement.Report_Error(Errors.ValueOutOfRange)
                Exit Property
            End If
            m_Marker2Trace = value
            Invalidate(Rectangle.Union(m_gridRect, m_markerRect))
        End Set
    End Property

    ''' <summary>
    ''' first marker X position
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <Category("Data")> _
    Public Property Marker1X() As Double
        Get
            Return m_Marker1X
        End Get
        Set(ByVal value As Double)
            m_Marker1X = value
            Invalidate(Rectangle.Union(m_gridRect, m_markerRect))
        End Set
    End Property

    ''' <summary>
    ''' first marker X position
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <Browsable(False)> _
    Public Property MARKER1IX() As Integer
        Get
            ' CInt rounds half to even, so a position of 2.5 reads as 2 and 3.5 reads as 4.
            Return CInt(m_Marker1X)
        End Get
        Set(ByVal value As Integer)
            Marker1X = value
        End Set
    End Property

    ''' <summary>
    ''' first marker X position
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <Browsable(False)> _
    Public Property MARKER1RX() As Double
        Get
            Return m_Marker1X
        End Get
        Set(ByVal value As Double)
            Marker1X = value
        End Set
    End Property

    ''' <summary>
    ''' first marker Y position
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <Category("Data")> _
    Public Property Marker1Y() As Double
        Get
            Return m_Marker1Y
        End Get
        Set(ByVal value As Double)
            m_Marker1Y = value
            Invalidate(Rectangle.Union(m_gridRect, m_markerRect))
        End Set
    End Property


    ''' <summary>
    ''' first marker Y position
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <Browsable(False)> _
    Public Property MARKER1IY() As Integer
        Get
            Return CInt(m_Marker1Y)
        End Get
        Set(ByVal value As Integer)
            Marker1Y = value
        End Set
    End Property

    ''' <summary>
    ''' first marker Y position
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <Browsable(False)> _
    Public Property MARKER1RY() As Double
        Get
            Return m_Marker1Y
        End Get
        Set(ByVal value As Double)
            Marker1Y = value
        End Set
    End Property

    ''' <summary>
    ''' second marker X position
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <Category("Data")> _
    Public Property Marker2X() As Double
        Get
            Return m_Marker2X
        End Get
        Set(ByVal value As Double)
            m_Marker2X = value
            Invalidate(Rectangle.Union(m_gridRect, m_markerRect))
        End Set
    End Property

    ''' <summary>
    ''' second marker X position
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <Browsable(False)> _
    Public Property MARKER2IX() As Integer
        Get
            Return CInt(m_Marker2X)
        End Get
        Set(ByVal value As Integer)
            m_Marker2X = value
        End Set
    End Property

    ''' <summary>
    ''' second marker X position
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <Browsable(False)> _
    Public Property MARKER2RX() As Double
        Get
            Return m_Marker2X
        End Get
        Set(ByVal value As Double)
            Marker2X = value
        End Set
    End Property

    ''' <summary>
    ''' second marker Y position
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <Category("Data")> _
    Public Property Marker2Y() As Double
        Get
            Return m_Marker2Y
        End Get
        Set(ByVal value As Double)
            m_Marker2Y = value
            Invalidate(Rectangle.Union(m_gridRect, m_markerRect))
        End Set
    End Property

    ''' <summary>
    ''' second marker Y position
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property MARKER2IY() As Integer
        Get
            Return CInt(m_Marker2Y)
        End Get
        Set(ByVal value As Integer)
            Marker2Y = value
        End Set
    End Property

    ''' <summary>
    ''' second marker Y position
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property MARKER2RY() As Double
        Get
            Return m_Marker2Y
        End Get
        Set(ByVal value As Double)
            Marker2Y = value
        End Set
    End Property

    ''' <summary>
    ''' StripChart orientation
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <Category("Appearance")> _
    Public Property Orientation() As StripChartOrientation
        Get
            Return m_Orientation
        End Get
        Set(ByVal value As StripChartOrientation)
            m_Orientation = value
            'Create verticle or horizontal strip chart
            If value = StripChartOrientation.Up Or _
               value = StripChartOrientation.Down Then
                ' Up and Down lay the X axis across the screen, and Left and Right lay it
                ' vertically.
                m_horizontal = True
            Else
                m_horizontal = False
            End If
            CreateRectangles()
        End Set
    End Property

    ''' <summary>
    ''' Sharing a common X axis
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <Category("Behavior"), _
    Browsable(False)> _
    Public Property SharedX() As Boolean
        Get
            Return m_SharedX
        End Get
        Set(ByVal value As Boolean)
            m_SharedX = value
        End Set
    End Property

    ''' <summary>
    ''' Extent of grid within stripchart
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <Category("Appearance")> _
    Public Property ShowGrid() As StripChartShowGrid
        Get
            Return m_ShowGrid
        End Get
        Set(ByVal value As StripChartShowGrid)
            m_ShowGrid = value
            Invalidate(m_gridRect)
        End Set
    End Property

    ''' <summary>
    ''' Color of stripchart.TRACE background
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <TypeConverter(GetType(ColorNameTypeConverter)), _
    Editor(GetType(PhysicalPenColorUITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
    Category("Appearance")> _
    Public Property TraceBackground() As Color
        Get
            Return m_TraceBackground
        End Get
        Set(ByVal value As Color)
            m_TraceBackground = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Number of traces to display
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <Category("Data")> _
    Public Property TraceCount() As Integer
        Get
            Return m_traces.Count
        End Get
        Set(ByVal value As Integer)
            ' The allowed range is 1 to 100.
            If value < 1 Or value > 100 Then
                WidgetManagement.Report_Error(Errors.ValueOutOfRange)
                Exit Property
            End If

            'clear any exisiting ones and create
            Dim newlist As New List(Of StripChartTrace)
            ' Existing traces are kept by position with their data and settings. Only added traces
            ' get a default pen, from logical pen GraphTrace n. Going from 4 to 6 keeps traces 1
            ' to 4 and creates 5 and 6.
            For i As Integer = 0 To value - 1
                If m_traces.Count - 1 < i Then
                    newlist.Add(New StripChartTrace)
                    newlist(i).TracePen = WidgetManagement.pen_color(Configuration.LogicalPen("GraphTrace" & (i + 1).ToString, 256))
                Else
                    newlist.Add(m_traces(i))
                End If
            Next
            ' Dropped traces are disposed only after the new list is built, so the kept ones are
            ' never disposed.
            For Each trace As StripChartTrace In m_traces
                If Not newlist.Contains(trace) Then
                    trace.Dispose()
                End If
            Next
            If m_currentTrace IsNot Nothing AndAlso Not newlist.Contains(m_currentTrace) Then
                m_currentTrace = Nothing
            End If
            ' A marker on a dropped trace goes back to trace 1, as stepping past the last does.
            If m_Marker1Trace > value Then m_Marker1Trace = 1
            If m_Marker2Trace > value Then m_Marker2Trace = 1

            ' The same list instance is refilled rather than replaced.
            m_traces.Clear()
            m_traces.AddRange(newlist)
        End Set
    End Property

    <Category("Behavior"), _
    Browsable(False)> _
    Public Property CompressX() As Boolean
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    <Category("Behavior"), _
    Browsable(False)> _
    Public Property CompressY() As Boolean
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' Number of data values in trace
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <Category("Data")> _
    Public Property PointCapacity() As Long
        Get
            If m_currentTrace IsNot Nothing Then
                Return m_currentTrace.PointCapacity
            End If
            Return 0
        End Get
        Set(ByVal value As Long)
            ' The range is 0 to 1,000,000. With CurrentTrace 0 the value goes to every trace.
            If value < 0 Or value > 1000000 Then
                WidgetManagement.Report_Error(Errors.ValueOutOfRange)
                Exit Property
            End If

            If m_currentTrace IsNot Nothing Then
                m_currentTrace.PointCapacity = value
            Else
                For Each p As StripChartTrace In m_traces
                    p.PointCapacity = value
                Next
            End If
        End Set
    End Property

    ''' <summary>
    ''' Type of symbol at each data point
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <Category("Data")> _
    Public Property PointSymbol() As Short
        Get
            If m_currentTrace IsNot Nothing Then
                Return m_currentTrace.PointSymbol
            End If
            Return 0
        End Get
        Set(ByVal Value As Short)
            ' The range is -15 to 15; the sign and magnitude rules are on the trace's PointSymbol.
            If Value < -15 Or Value > 15 Then
                WidgetManagement.Report_Error(Errors.ValueOutOfRange)
                Exit Property
            End If

            If m_currentTrace IsNot Nothing Then
                m_currentTrace.PointSymbol = Value
            Else
                For Each p As StripChartTrace In m_traces
                    p.PointSymbol = Value
                Next
            End If

            Invalidate()
        End Set
    End Property

    <Category("Data")> _
    Public Property TraceLabel() As String
        Get
            If m_currentTrace IsNot Nothing Then
                Return m_currentTrace.TraceLabel
            End If
            Return String.Empty
        End Get
        Set(ByVal value As String)
            If m_currentTrace IsNot Nothing Then
                m_currentTrace.TraceLabel = value
            Else
                For Each p As StripChartTrace In m_traces
                    p.TraceLabel = value
                Next
            End If
            CreateRectangles()
        End Set
    End Property

    <Category("Appearance"), _
    Editor(GetType(PhysicalPenColorUITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
    TypeConverter(GetType(ColorNameTypeConverter))> _
    Public Property TracePen() As Color
        Get
            If m_currentTrace IsNot Nothing Then
                Return m_currentTrace.TracePen
            End If
            Return Color.Empty
        End Get
        Set(ByVal value As Color)

            If m_currentTrace IsNot Nothing Then
                m_currentTrace.TracePen = value
            Else
                For Each p As StripChartTrace In m_traces
                    p.TracePen = value
                Next
            End If
            Invalidate()
        End Set
    End Property

    <Category("Appearance")> _
    Public Property TraceVisible() As Boolean
        Get
            If m_currentTrace IsNot Nothing Then
                Return m_currentTrace.TraceVisible
            End If
            Return False
        End Get
        Set(ByVal value As Boolean)
            If m_currentTrace IsNot Nothing Then
                m_currentTrace.TraceVisible = value
            Else
                For Each p As StripChartTrace In m_traces
                    p.TraceVisible = value
                Next
            End If
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Number of valid points within stripchart or trace
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <Category("Data")> _
    Public Property ValidPoints() As Integer
        Get
            If m_currentTrace IsNot Nothing Then
                Return m_currentTrace.ValidPoints
            End If
            Return 0
        End Get
        Set(ByVal value As Integer)
            ' PointCapacity reads the current trace, or 0 when CurrentTrace is 0. In that case
            ' only 0 passes, and it empties every trace.
            If value < 0 Or value > PointCapacity Then
                WidgetManagement.Report_Error(Errors.ValueOutOfRange)
                Exit Property
            End If

            If m_currentTrace IsNot Nothing Then
                m_currentTrace.ValidPoints = value
            Else
                For Each p As StripChartTrace In m_traces
                    p.ValidPoints = value
                Next
            End If
            Invalidate()
        End Set
    End Property

#End Region

#Region "IAxis Interface Properties"

    <Category("Behavior")> _
    Public Property AutoScale() As Boolean
        Get
            ' Always the Y axis, whatever CurrentAxis is.
            Return m_YAxis.AutoScale
        End Get
        Set(ByVal value As Boolean)
            m_YAxis.AutoScale = value
            Invalidate()
        End Set
    End Property

    <Category("Behavior")> _
    Public Property AutoTick() As Boolean
        Get
            Return m_currentAxis.AutoTick
        End Get
        Set(ByVal value As Boolean)
            m_currentAxis.AutoTick = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Axis label 
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <Category("Data")> _
    Public Property AxisLabel() As String
        Get
            Return m_currentAxis.AxisLabel
        End Get
        Set(ByVal value As String)
            m_currentAxis.AxisLabel = value
            CreateRectangles()
        End Set
    End Property

    ''' <summary>
    ''' Number of digits on axes
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <Category("Data")> _
    Public Property Digits() As Integer
        Get
            Return m_currentAxis.Digits
        End Get
        Set(ByVal value As Integer)
            ' The range is 1 to 18 digits.
            If value < 1 Or value > 18 Then
                WidgetManagement.Report_Error(Errors.ValueOutOfRange)
                Exit Property
            End If
            m_currentAxis.Digits = value
            CreateRectangles()
        End Set
    End Property

    <Category("Behavior")> _
    Public Property LogTicks() As Short
        Get
            Return m_currentAxis.LogTicks
        End Get
        Set(ByVal value As Short)
            ' The range is 1 to 5.
            If value < 1 Or value > 5 Then
                WidgetManagement.Report_Error(Errors.ValueOutOfRange)
                Exit Property
            End If
            m_currentAxis.LogTicks = value
            Invalidate()
        End Set
    End Property

    <Category("Behavior")> _
    Public Property Logarithmic() As Boolean
        Get
            Return m_currentAxis.Logarithmic
        End Get
        Set(ByVal value As Boolean)
            m_currentAxis.Logarithmic = value

            'Force nominal values set for marker if marker is 0
            If m_currentAxis Is m_XAxis Then
                ' Log10 of zero or below has no finite value, so marker positions on this axis are
                ' raised to 1, whose log is 0. This runs whether the flag is turned on or off.
                If m_Marker1X <= 0 Then m_Marker1X = 1
                If m_Marker2X <= 0 Then m_Marker2X = 1
            ElseIf m_currentAxis Is m_YAxis Then
                If m_Marker1Y <= 0 Then m_Marker1Y = 1
                If m_Marker2Y <= 0 Then m_Marker2Y = 1
            End If

            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Number of ticks to draw between each major tick
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <Category("Data")> _
    Public Property MinorTicks() As Short
        Get
            Return m_currentAxis.MinorTicks
        End Get
        Set(ByVal value As Short)
            If value < 0 Or value > 100 Then
                WidgetManagement.Report_Error(Errors.ValueOutOfRange)
                Exit Property
            End If
            m_currentAxis.MinorTicks = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Data format on both axes
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <Category("Appearance")> _
    Public Property NumberFormat() As StripChartNumberFormat
        Get
            Return m_currentAxis.NumberFormat
        End Get
        Set(ByVal value As StripChartNumberFormat)
            m_currentAxis.NumberFormat = value
            ' Auto picks a format from a sample value of 100 and the axis's tick-spacing decimals.
            ' Writes through Value and Values evaluate it again with real values.
            If m_currentAxis.NumberFormat = StripChartNumberFormat.Auto Then
                chosenFormat = FindBestFitFormat(100.0, m_currentAxis.Logarithmic, DecimalPoints(m_currentAxis.TickSpacing))
            End If
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Origin of the trace on the chart
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <Category("Data")> _
    Public Property Origin() As Double
        Get
            Return m_currentAxis.Origin
        End Get
        Set(ByVal value As Double)
            ' On a log axis the origin must be positive, because GraphPointToScreenPoint takes its
            ' log10.
            If Logarithmic AndAlso value <= 0 Then
                WidgetManagement.Report_Error(Errors.LogOfNonPositiveNumber)
                Exit Property
            End If
            m_currentAxis.Origin = value
            Invalidate(m_dataRect)
        End Set
    End Property

    ''' <summary>
    ''' Color of Trace
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <TypeConverter(GetType(ColorNameTypeConverter)), _
    Editor(GetType(PhysicalPenColorUITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
   Category("Appearance")> _
    Public Property Pen() As Color
        Get
            Return m_Pen
        End Get
        Set(ByVal value As Color)

            m_Pen = value
            ' The old pen and brush are disposed before they are replaced. They draw ticks, axis
            ' boxes and numbering.
            If m_truePen IsNot Nothing Then m_truePen.Dispose()
            If m_trueBrush IsNot Nothing Then m_trueBrush.Dispose()
            m_truePen = New Pen(m_Pen)
            m_trueBrush = New SolidBrush(m_Pen)

            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Number of units between the origin and the axis maximum
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <Category("Data")> _
    Public Property Range() As Double
        Get
            Return m_currentAxis.Range
        End Get
        Set(ByVal value As Double)
            ' Zero is rejected, but a negative range passes.
            If value = 0 Then
                WidgetManagement.Report_Error(Errors.ValueOutOfRange)
                Exit Property
            End If
            m_currentAxis.Range = value
            Invalidate(m_dataRect)
        End Set
    End Property

    ''' <summary>
    ''' Show numbers on axes
    ''' </summary>
    ''' <value></value>
    ''' <remarks> </remarks>
    <Category("Appearance")> _
    Public Property ShowNumbering() As Boolean
        Get
            Return m_currentAxis.ShowNumbering
        End Get
        Set(ByVal value As Boolean)
            m_currentAxis.ShowNumbering = value
            CreateRectangles()
        End Set
    End Property

    ''' <summary>
    ''' Show tickmarks on axes
    ''' </summary>
    ''' <value></value>
    ''' <remarks> </remarks>
    <Category("Appearance")> _
    Public Property ShowTicks() As Boolean
        Get
            Return m_currentAxis.ShowTicks
        End Get
        Set(ByVal value As Boolean)
            m_currentAxis.ShowTicks = value
            ' ShowTicks on one axis sets the tick height of the other, so both are refreshed
            ' before the layout is rebuilt.
            UpdatePerpAxisTickHeight()
            CreateRectangles()
        End Set
    End Property

    ''' <summary>
    ''' Value of lowest tick mark visible on chart
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <Category("Data")> _
    Public Property TickOrigin() As Double
        Get
            Return m_currentAxis.TickOrigin
        End Get
        Set(ByVal value As Double)
            m_currentAxis.TickOrigin = value
            Invalidate(m_dataRect)
        End Set
    End Property

    ''' <summary>
    ''' Increment between grid and tick lines
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <Category("Data")> _
    Public Property TickSpacing() As Double
        Get
            Return m_currentAxis.TickSpacing
        End Get
        Set(ByVal value As Double)
            m_currentAxis.TickSpacing = value
            Invalidate(m_dataRect)
        End Set
    End Property

    ''' <summary>
    ''' Use big numbering on axis
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <Browsable(False)> _
    Public Property BigNumbering() As Boolean
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

#End Region

#Region "IStripChartAttributes2 Interface Properties"

    <Category("Behavior")> _
    Public Property MinimumScroll() As Integer
        Get
            Return m_minimumScroll
        End Get
        Set(ByVal value As Integer)
            ' The range is 0 to 10000 percent of the X range.
            If value < 0 Or value > 10000 Then
                WidgetManagement.Report_Error(Errors.ValueOutOfRange)
                Exit Property
            End If
            m_minimumScroll = value
        End Set
    End Property

    ''' <summary>
    ''' XData position corresponding to the next value to be acquired.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <Category("Data")> _
    Public Property PointLocation() As Single
        Get
            Return m_pointLocation
        End Get
        Set(ByVal value As Single)
            If m_currentAxis.Logarithmic AndAlso value <= 0 Then
                WidgetManagement.Report_Error(Errors.LogOfNonPositiveNumber)
            End If
            m_pointLocation = value
        End Set
    End Property

    <Category("Behavior")> _
    Public Property UserScroll() As Boolean
        Get
            Return m_userScroll
        End Get
        Set(ByVal value As Boolean)
            ' Only the X axis scrolls, so this is rejected while CurrentAxis is Y. The layout is
            ' rebuilt either way.
            If CurrentAxis = StripChartAxisType.Y Then
                WidgetManagement.Report_Error(Errors.ValueOutOfRange)
            Else
                m_userScroll = value
            End If
            CreateRectangles()
        End Set
    End Property

    ''' <summary>
    ''' Latest value entered on the XY stripchart
    ''' </summary>
    ''' <value></value>
    ''' <remarks>Setting values updates other parts of the stirpchart widget as well</remarks>
    <Category("Data")> _
    Public Property Value() As [Single]
        Get
            Return (0.0)
        End Get
        Set(ByVal value As [Single])
            ' With CurrentTrace 0 the same point is appended to every trace. This setter only
            ' appends.
            If Not m_currentTrace Is Nothing Then
                m_currentTrace.Values.Add(New PointF(PointLocation, value))
            Else
                For Each trace As StripChartTrace In m_traces
                    trace.Values.Add(New PointF(PointLocation, value))
                Next
            End If

            ' AutoScale only adjusts the Y axis, whatever CurrentAxis is.
            If m_YAxis.AutoScale Then
                'Autoscale
                If value > (m_YAxis.Origin + m_YAxis.GetRange()) Then
                    'value above range
                    Dim amount As Double = value - (m_YAxis.Origin + m_YAxis.GetRange())
                    m_YAxis.SetRange(amount)
                ElseIf value < m_YAxis.Origin Then
                    'value below origin
                    Dim amount As Double = m_YAxis.Origin - value
                    ' Moving the origin down by the shortfall puts it exactly at the value, so
                    ' Origin 0 and a value of -3 give Origin -3.
                    m_YAxis.Origin -= amount
                    m_YAxis.SetRange(amount)
                End If
                If m_YAxis.NumberFormat = StripChartNumberFormat.Auto Then
                    chosenFormat = FindBestFitFormat(m_YAxis.Origin + m_YAxis.Range, m_YAxis.Logarithmic, DecimalPoints(m_YAxis.TickSpacing))
                End If
            End If
            Invalidate(m_dataRect)
        End Set
    End Property

    ''' <summary>
    ''' Latest values entered on all the xy stripchart traces
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <Category("Data")> _
    Public Property Values() As [Single]()
        Get
            Dim l As New List(Of Single)
            For Each trace As StripChartTrace In m_traces
                ' Traces with no points are skipped, so array positions match trace numbers only
                ' while every trace holds data.
                If trace.Values.Count > 0 Then
                    l.Add(trace.Values(trace.Values.Count - 1).Y)
                End If
            Next
            Return l.ToArray
        End Get
        Set(ByVal value As [Single]())
            'Figure which points to scroll off screen
            If PointLocation > (m_XAxis.Origin + m_XAxis.GetRange()) Then
                ' This runs only once PointLocation has passed Origin + GetRange(). The origin moves
                ' by the overshoot, but at least by MinimumScroll percent of that range. With Origin
                ' 0, GetRange() returning 100 and MinimumScroll 5, PointLocation 103 moves the origin
                ' by 5 to 5, and PointLocation 110 moves it by 10, putting the new point at Origin +
                ' range.
                If PointLocation - (m_XAxis.Origin + m_XAxis.GetRange()) > m_XAxis.GetRange() * (m_minimumScroll / 100.0) Then
                    m_XAxis.Origin += PointLocation - (m_XAxis.Origin + m_XAxis.GetRange())
                Else
                    m_XAxis.Origin += m_XAxis.GetRange() * (m_minimumScroll / 100.0)
                End If
                If m_XAxis.NumberFormat = StripChartNumberFormat.Auto Then
                    chosenFormat = FindBestFitFormat(m_XAxis.Origin + m_XAxis.Range, m_XAxis.Logarithmic, DecimalPoints(m_XAxis.TickSpacing))
                End If
            End If

            ' Value i goes to trace i + 1. Extra values are ignored, and traces past the end of
            ' the array get no point. All points share PointLocation as X, which is not advanced
            ' here, so the caller sets it before each write.
            For i As Integer = 0 To m_traces.Count - 1
                If i < value.Length Then
                    m_traces(i).Values.Add(New PointF(PointLocation, value(i)))

                    If m_YAxis.AutoScale Then
                        'Autoscale
                        If value(i) > m_YAxis.Origin + m_YAxis.Range Then
                            'value above range
                            Dim amount As Double = value(i) - (m_YAxis.Origin + m_YAxis.Range)
                            m_YAxis.SetRange(amount)
                        ElseIf value(i) < m_YAxis.Origin Then
                            'value below origin
                            Dim amount As Double = m_YAxis.Origin - value(i)
                            ' Below the origin, the origin moves to the value itself: Origin 0 and
                            ' a value of -3 give Origin -3 and SetRange(3).
                            m_YAxis.Origin = value(i)
                            m_YAxis.SetRange(amount)
                        End If
                    End If

                    ' Auto format is re-evaluated from the Y axis top after each value, so the
                    ' last value written decides chosenFormat.
                    If m_YAxis.NumberFormat = StripChartNumberFormat.Auto Then
                        chosenFormat = FindBestFitFormat(m_YAxis.Origin + m_YAxis.Range, m_YAxis.Logarithmic, DecimalPoints(m_YAxis.TickSpacing))
                    End If
                End If
            Next
            Invalidate(m_dataRect)
        End Set
    End Property

    Public Property RVALUES() As Double()
        Get
            Dim l As New List(Of Double)
            Try
                For Each f As Single In Values
                    l.Add(CType(f, Double))
                Next
            Catch ex As Exception
                'do nothing
            End Try
            Return l.ToArray
        End Get
        Set(ByVal value As Double())
            Dim l As New List(Of Single)
            For Each d As Double In value
                ' Doubles are narrowed to Single, so 0.1 is stored and read back as
                ' 0.100000001490116.
                l.Add(CType(d, [Single]))
            Next
            Values = l.ToArray
        End Set
    End Property


    Public Property IVALUES() As Integer()
        Get
            Dim retval As New List(Of Integer)
            Try
                For Each f As Single In Values
                    ' Single to Integer rounds half to even, so 2.5 gives 2 and 3.5 gives 4. A
                    ' value outside the Integer range throws OverflowException; the catch absorbs
                    ' it and only the values converted before it are returned.
                    retval.Add(CType(f, Integer))
                Next
            Catch ex As Exception
                'do nothing
            End Try
            Return retval.ToArray
        End Get
        Set(ByVal value As Integer())
            Dim retval As New List(Of Single)
            For Each d As Integer In value
                retval.Add(CType(d, [Single]))
            Next
            Values = retval.ToArray
        End Set
    End Property


#End Region

#Region "StripChartTrace"

    ''' <summary>
    ''' Contains information local to each trace in the stripchart
    ''' </summary>
    Friend Class StripChartTrace
        ''' <summary>
        ''' The control sets these public fields directly. PointCapacity bounds the control's
        ''' ValidPoints setter and presizes GetVisiblePoints.
        ''' </summary>
        Public PointCapacity As Long = 100
        Private m_pointSymbol As Short
        Private m_pointImage As Bitmap
        Public TraceLabel As String = String.Empty
        Private m_TracePen As System.Drawing.Color = Color.Black
        Public TrueTracePen As New Pen(Color.Black)
        Public TrueTraceBrush As System.Drawing.Brush = New SolidBrush(Color.Black)
        Public TraceVisible As Boolean = True


        'The m_Value values are stored in pass-length adjusted values
        Public m_value As New List(Of PointF)


        Property PointSymbol() As Short
            Get
                Return m_pointSymbol
            End Get
            Set(ByVal Value As Short)

                ' Same range as the control's PointSymbol, -15 to 15. A negative value draws
                ' symbols without connecting lines. The magnitude picks the bitmap, and 0 gives no
                ' symbol.
                If Value > -16 And Value < 16 Then

                    m_pointSymbol = Value
                    SetPointImage()
                Else
                    WidgetManagement.Report_Error(Errors.InvalidValue)
                End If

            End Set
        End Property

        ReadOnly Property PointImage() As Image
            Get
                Return m_pointImage
            End Get
        End Property

        Private Sub SetPointImage()

            ' A symbol and its negative share a bitmap; only the line drawing differs.
            Select Case Math.Abs(m_pointSymbol)
                Case 1
                    m_pointImage = My.Resources.PointSymbol1
                Case 2
                    m_pointImage = My.Resources.PointSymbol2
                Case 3
                    m_pointImage = My.Resources.PointSymbol3
                Case 4
                    m_pointImage = My.Resources.PointSymbol4
                Case 5
                    m_pointImage = My.Resources.PointSymbol5
                Case 6
                    m_pointImage = My.Resources.PointSymbol6
                Case 7
                    m_pointImage = My.Resources.PointSymbol7
                Case 8
                    m_pointImage = My.Resources.PointSymbol8
                Case 9
                    m_pointImage = My.Resources.PointSymbol9
                Case 10
                    m_pointImage = My.Resources.PointSymbol10
                Case 11
                    m_pointImage = My.Resources.PointSymbol11
                Case 12
                    m_pointImage = My.Resources.PointSymbol12
                Case 13
                    m_pointImage = My.Resources.PointSymbol13
                Case 14
                    m_pointImage = My.Resources.PointSymbol14
                Case 15
                    m_pointImage = My.Resources.PointSymbol15
                Case Else
                    m_pointImage = Nothing
            End Select
            If m_pointImage IsNot Nothing Then m_pointImage.MakeTransparent()
        End Sub

        ''' <summary>
        ''' Dispose
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Dispose()
            ' Disposes only the pen and brush this trace created.
            TrueTracePen.Dispose()
            TrueTraceBrush.Dispose()
        End Sub

        ''' <summary>
        ''' Color of trace
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        <Category("Appearance"), _
        TypeConverter(GetType(ColorNameTypeConverter)), _
        Editor(GetType(PhysicalPenColorUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Property TracePen() As Color
            Get
                Return m_TracePen
            End Get
            Set(ByVal value As Color)
                m_TracePen = value
                ' The old pen and brush are disposed before new ones are made, so a reference kept
                ' from TrueTracePen or TrueTraceBrush must not be used afterwards.
                If TrueTracePen IsNot Nothing Then TrueTracePen.Dispose()
                If TrueTraceBrush IsNot Nothing Then TrueTraceBrush.Dispose()
                TrueTraceBrush = New SolidBrush(m_TracePen)
                TrueTracePen = New Pen(m_TracePen)
            End Set
        End Property

        ''' <summary>
        ''' Number of valid points within stripchart or trace
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Property ValidPoints() As Integer
            Get
                ' ValidPoints is simply the number of stored points.
                Return Values.Count
            End Get
            Set(ByVal value As Integer)
                ' This can only shorten the list: a value above the current count is refused. The
                ' list is replaced by a new instance, so a reference taken earlier from Values
                ' keeps the old points.
                If value > m_value.Count Then
                    WidgetManagement.Report_Error(Errors.ValueOutOfRange)
                    Exit Property
                End If
                Dim newlist As New List(Of PointF)
                newlist.AddRange(m_value.GetRange(0, value))
                m_value = newlist
            End Set
        End Property

        ''' <summary>
        ''' Values in stripchart or trace
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Property Values() As List(Of PointF)
            Get
                Return m_value
            End Get
            Set(ByVal value As List(Of PointF))
                m_value = value
            End Set
        End Property

        ''' <summary>
        ''' Return a List of the visible point indices
        ''' </summary>
        ''' <param name="range">graph range value</param>
        ''' <returns>List if integer where each item represents a trace which is visible</returns>
        ''' <remarks>
        ''' Will return list which is either full or empty
        ''' </remarks>
        Public Function GetVisiblePoints(ByVal range As Double, ByVal origin As Double) As List(Of Integer)
            ' The capacity only presizes the list. CInt cannot overflow when the capacity was set
            ' through the control's PointCapacity, which stops at 1,000,000.
            Dim result As New List(Of Integer)(CInt(PointCapacity))
            Dim maxval As Double = origin + range
            For i As Integer = 0 To m_value.Count - 1
                ' The lower bound is exclusive and the upper one inclusive, so a point exactly at
                ' origin is not counted as visible, and one at origin + range, where a scroll puts
                ' the newest point, is.
                If m_value(i).X > origin Then
                    If m_value(i).X <= maxval Then
                        'Remainder will be done at paint time
                        result.Add(i)
                    End If
                End If
            Next
            Return result
        End Function

        ''' <summary>
        ''' Returns the first and last in-range indices, packed as the Width and Height of a Size.
        ''' The lower bound is exclusive, the upper one inclusive. The last index is set only from the second in-range point on,
        ''' so no point gives (-1, -1) and a single point gives (first, -1).
        ''' </summary>
        Public Function GetStartEndPoint(ByVal range As Double, ByVal origin As Double) As Size
            Dim first As Integer = -1
            Dim last As Integer = -1
            Dim maxval As Double = origin + range
            For i As Integer = 0 To m_value.Count - 1
                If m_value(i).X > origin Then
                    If m_value(i).X <= maxval Then
                        If first = -1 Then
                            first = i
                        Else
                            last = i
                        End If
                    End If
                End If
            Next
            Return New Size(first, last)
        End Function

    End Class

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Opposite axis may only draw tickmarks if axis with tickmarks is also drawing them, so just enforce that
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdatePerpAxisTickHeight()
        'Perpendicular tick length
        If m_XAxis.ShowTicks Then
            ' Each axis's tick height follows the other axis's ShowTicks. Hiding the X ticks sets
            ' the Y axis TickHeight to 0; otherwise it is 6 pixels.
            m_YAxis.TickHeight = m_tickHeight
        Else
            m_YAxis.TickHeight = 0
        End If
        If m_YAxis.ShowTicks Then
            m_XAxis.TickHeight = m_tickHeight
        Else
            m_XAxis.TickHeight = 0
        End If
    End Sub

#Region "Numbering"

    ''' <summary>
    ''' Convert input value to a string that uses numbers where x in range -3 < x <= 3 and K, M and G for multiples
    ''' of 1000 as needed.
    ''' </summary>
    ''' <param name="input"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function ToEngineeringString(ByVal input As Double) As String

        ' Log10 of zero is negative infinity and of NaN is NaN. Neither value reaches the Select
        ' cases, because both fail the two magnitude tests below and the result is "0".
        Dim log10val As Double = Math.Log10(Math.Abs(input))

        Dim retval As String = "0"
        If Math.Abs(input) >= 1 Then
            ' The floor of log10 picks the prefix in groups of three. For example, 1500 gives
            ' floor(3.18) = 3 and "1.5K", and -1500 gives "-1.5K" because the magnitude picks the
            ' prefix and the sign is kept.
            Select Case CInt(Math.Floor(log10val))
                Case 0 To 2
                    retval = input.ToString()
                Case 3 To 5
                    retval = (input / 1000).ToString() + "K"
                Case 6 To 8
                    retval = (input / 1000000).ToString() + "M"
                Case 9 To 11
                    retval = (input / 1000000000).ToString() + "G"
                Case 12 To 14
                    retval = (input / 1000000000000).ToString() + "T"
                Case 15 To 17
                    retval = (input / 1000000000000000).ToString() + "P"
                Case 18 To 20
                    retval = (input / (10 ^ 18)).ToString() + "E"
                Case 21 To 23
                    retval = (input / (10 ^ 21)).ToString() + "Z"
                ' Every value from 1E24 upward shares the Y prefix, so values of 1E27 and above
                ' show four or more digits before it.
                Case Else
                    retval = (input / (10 ^ 24)).ToString() + "Y"
            End Select
        ElseIf Math.Abs(input) > 0 Then
            ' Below 1 the prefix is picked the same way, so 0.25 gives floor(-0.60) = -1 and
            ' "250m".
            Select Case CInt(Math.Floor(log10val))
                Case -3 To -1
                    retval = (input * 1000).ToString() + "m"
                Case -6 To -4
                    retval = (input * 1000000).ToString() + "u"
                Case -9 To -7
                    retval = (input * 1000000000).ToString() + "n"
                Case -12 To -10
                    retval = (input * 1000000000000).ToString() + "p"
                Case -15 To -13
                    retval = (input * 1000000000000000).ToString() + "f"
                Case -18 To -16
                    retval = (input * 10 ^ 18).ToString() + "a"
                Case -21 To -19
                    retval = (input * 10 ^ 21).ToString() + "z"
                Case Else
                    retval = (input * 10 ^ 24).ToString() + "y"
            End Select
        End If
        Return retval
    End Function

    ''' <summary>
    ''' Gets the string representation for a given double if it is displayed on an axis using the provided settings
    ''' </summary>
    ''' <param name="d">The number to be formatted</param>
    ''' <param name="numFormat">Specified format, i.e scientific, engineering etc. </param>
    ''' <param name="logFlag">Is the axis logarithmic or not. Note that the value d needs to be converted to
    ''' logarithmic form before it is passed in with this flag set to true.</param>
    ''' <returns>A string representing the tick value using the specified parameters.</returns>
    ''' <remarks></remarks>
    Public Function GetTickLabel(ByVal d As Double, ByVal numFormat As StripChartNumberFormat, Optional ByVal logFlag As Boolean = False) As String
        Dim retval As String = String.Empty
        ' TickSpacing reads the current axis, so labels on both axes use the decimal count of the
        ' axis CurrentAxis selects.
        Dim decimalPlaces As Integer = DecimalPoints(TickSpacing)

        ' An Auto axis uses chosenFormat; any other axis uses its own format.
        retval = FormatToString(d, If(numFormat = StripChartNumberFormat.Auto, chosenFormat, numFormat), decimalPlaces)
        Return retval
    End Function

    ''' <summary>
    ''' Coverts the input double to a string using the format and decimalPlaces parameters
    ''' </summary>
    ''' <param name="d"></param>
    ''' <param name="numFormat"></param>
    ''' <param name="decimalPlaces"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function FormatToString(ByVal d As Double, ByVal numFormat As StripChartNumberFormat, ByVal decimalPlaces As Integer) As String

        Select Case numFormat
            Case StripChartNumberFormat.Fixed
                'Return value to decimalPlaces number of decimal places
                Return d.ToString("F" + decimalPlaces.ToString())
            Case StripChartNumberFormat.Scientific
                Return d.ToString("E" + decimalPlaces.ToString())
            Case StripChartNumberFormat.Engineering
                Return ToEngineeringString(d)
            Case StripChartNumberFormat.Minutes
                ' Convert input to time using NET time class
                Dim timespan As System.TimeSpan = System.TimeSpan.FromSeconds(d)
                ' TimeSpan.FromSeconds throws for NaN and for values outside the TimeSpan range.
                ' Fields are not zero-padded, so 125 seconds gives "2:5".
                Return CInt(Math.Floor(timespan.TotalMinutes)).ToString() + ":" + timespan.Seconds.ToString()
            Case StripChartNumberFormat.Hours
                ' Convert input to time using NET time class
                Dim timespan As System.TimeSpan = System.TimeSpan.FromSeconds(d)
                ' For example, 3725 seconds gives "1:2:5".
                Return CInt(Math.Floor(timespan.TotalHours)).ToString() + ":" + timespan.Minutes.ToString() + ":" + timespan.Seconds.ToString()
            Case StripChartNumberFormat.Days
                ' Convert input to time using NET time class
                Dim timespan As System.TimeSpan = System.TimeSpan.FromSeconds(d)
                ' Days come first, so 90061 seconds gives "1:1:1:1".
                Return CInt(Math.Floor(timespan.TotalDays)).ToString() + ":" + timespan.Hours.ToString() + ":" + timespan.Minutes.ToString() _
                & ":" + timespan.Seconds.ToString()
            Case StripChartNumberFormat.Clock12
                ' Convert time using NET
                Dim clock12 As DateTime = New DateTime(0)
                clock12 = clock12.AddSeconds(d)
                Return clock12.ToString("h:mm:ss tt")
            Case StripChartNumberFormat.Clock24
                ' Convert time using NET
                Dim clock24 As DateTime = New DateTime(0)
                clock24 = clock24.AddSeconds(d)
                Return clock24.ToString("HH:mm:ss")
            ' Auto lands here and gives an empty string, so chosenFormat must hold a concrete
            ' format before labels are drawn. The constructor sets it through NumberFormat.
            Case Else
                Return String.Empty
        End Select

    End Function

    ''' <summary>
    ''' Picks the numerical display on axis that has the fewest characters when displayed
    ''' </summary>
    ''' <param name="n"></param>
    ''' <param name="decimalPlaces"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function FindBestFitFormat(ByVal n As Double, ByVal logFlag As Boolean, ByVal decimalPlaces As Integer) As StripChartNumberFormat

        Dim best As Integer = 0, min As Integer = 1000

        ' Only Fixed, Engineering and Scientific are tried, which relies on their enum values
        ' being 1 to 3. For n = 100 with 2 decimals, "100.00" is 6 characters, "100" is 3 and
        ' "1.00E+002" is 9, so Engineering wins.
        For i As Integer = 1 To CInt(StripChartNumberFormat.Scientific)
            Dim minlen As Integer = FormatToString(n, CType(i, StripChartNumberFormat), decimalPlaces).Length
            ' The strict comparison keeps the earlier format on a tie. Because min starts at 1000,
            ' the first candidate always replaces Auto, so Auto is never returned.
            If (minlen < min) Then
                min = minlen
                best = i
            End If
        Next
        Return CType(best, StripChartNumberFormat)
    End Function

    Private Shared Function DecimalPoints(ByVal x As Double) As Integer
        ' Only significant decimals are written, up to ten, so 0.25 gives "0.25" and 2, 0.001
        ' gives 3 and 10 gives "10" and 0. NaN and infinity are written without a point and
        ' return 0.
        Dim s As String = x.ToString("0.##########", System.Globalization.CultureInfo.InvariantCulture)
        If s.IndexOf("."c) <> -1 Then
            Return s.Length - s.IndexOf("."c) - 1
        End If
        Return 0
    End Function

#End Region

#Region "Drawing"

    ''' <summary>
    ''' Returns the perpendicular orientation a quarter turn away. An undefined value falls through
    ''' and returns 0, which is Up.
    ''' </summary>
    Private Shared Function GetYOrientation(ByVal xOrientation As StripChartOrientation) As StripChartOrientation
        Select Case xOrientation
            Case StripChartOrientation.Up
                Return StripChartOrientation.Right
            Case StripChartOrientation.Down
                Return StripChartOrientation.Left
            Case StripChartOrientation.Left
                Return StripChartOrientation.Up
            Case StripChartOrientation.Right
                Return StripChartOrientation.Down
        End Select
    End Function

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' Any exception ends this paint pass silently, so everything later in the order, including
        ' the markers and the border, is left undrawn.
        Try
            'Fill the full rect with window background color
            Using br As New SolidBrush(Background)
                ' The full background is painted first, because AllPaintingInWmPaint suppresses
                ' the separate background erase.
                e.Graphics.FillRectangle(br, m_fullRect)
            End Using

            'Create numbering and tickmarks based on orientation
            Dim horzMajor, horzMinor, vertMajor, vertMinor As Generic.List(Of Integer)
            Dim horzLabel, vertLabel As Generic.List(Of String)
            'Graph values of the trace
            If m_horizontal Then
                ' In a horizontal chart X ticks become screen X positions and Y ticks screen Y
                ' positions; the vertical branch swaps them.
                horzMajor = New Generic.List(Of Integer)(m_XAxis.GetMajorTicks().Length)
                horzLabel = New Generic.List(Of String)(m_XAxis.GetMajorTicks().Length)
                horzMinor = New Generic.List(Of Integer)(m_XAxis.GetMinorTicks().Length)
                vertMajor = New Generic.List(Of Integer)(m_YAxis.GetMajorTicks().Length)
                vertLabel = New Generic.List(Of String)(m_YAxis.GetMajorTicks().Length)
                vertMinor = New Generic.List(Of Integer)(m_YAxis.GetMinorTicks().Length)

                Dim pt As Point
                ' Axis Major Ticks
                For Each tick As Double In m_XAxis.GetMajorTicks()
                    ' Only the X of the result is kept, so the Y of 1 is a placeholder.
                    pt = GraphPointToScreenPoint(New PointF(CType(tick, Single), 1.0F))
                    horzMajor.Add(pt.X)
                    horzLabel.Add(GetTickLabel(tick, m_XAxis.NumberFormat, False))
                Next
                ' Axis Minor Ticks
                For Each minor As Double In m_XAxis.GetMinorTicks()
                    pt = GraphPointToScreenPoint(New PointF(CType(minor, Single), 1.0F))
                    horzMinor.Add(pt.X)
                Next
                For Each tick As Double In m_YAxis.GetMajorTicks()
                    pt = GraphPointToScreenPoint(New PointF(1.0F, CType(tick, Single)))
                    vertMajor.Add(pt.Y)
                    vertLabel.Add(GetTickLabel(tick, m_YAxis.NumberFormat, False))
                Next
                For Each minor As Double In m_YAxis.GetMinorTicks()
                    pt = GraphPointToScreenPoint(New PointF(1.0F, CType(minor, Single)))
                    vertMinor.Add(pt.Y)
                Next

                'Draw axes labels
                Using p As New SolidBrush(Pen) 'True for big font
                    Using sf As New StringFormat(StringFormatFlags.NoWrap)
                        sf.Alignment = StringAlignment.Center
                        sf.LineAlignment = StringAlignment.Center
                        sf.Trimming = StringTrimming.EllipsisWord

                        If m_XAxis.AxisLabel.Length > 0 Then
                            e.Graphics.DrawString(m_XAxis.AxisLabel, Font, p, m_bottomLabelRect, sf)
                        End If
                        If m_YAxis.AxisLabel.Length > 0 Then
                            ' The vertical flag turns the Y label to run along the left side.
                            sf.FormatFlags = sf.FormatFlags Or StringFormatFlags.DirectionVertical
                            e.Graphics.DrawString(m_YAxis.AxisLabel, Font, p, m_leftLabelRect, sf)
                        End If
                    End Using
                End Using


            Else
                horzMajor = New Generic.List(Of Integer)(m_YAxis.GetMajorTicks().Length)
                horzLabel = New Generic.List(Of String)(m_YAxis.GetMajorTicks().Length)
                horzMinor = New Generic.List(Of Integer)(m_YAxis.GetMinorTicks().Length)
                vertMajor = New Generic.List(Of Integer)(m_XAxis.GetMajorTicks().Length)
                vertLabel = New Generic.List(Of String)(m_XAxis.GetMajorTicks().Length)
                vertMinor = New Generic.List(Of Integer)(m_XAxis.GetMinorTicks().Length)


                Dim pt As Point
                ' Axis Major Ticks
                For Each tick As Double In m_YAxis.GetMajorTicks()
                    pt = GraphPointToScreenPoint(New PointF(1.0F, CType(tick, Single)))
                    horzMajor.Add(pt.X)
                    horzLabel.Add(GetTickLabel(tick, m_YAxis.NumberFormat, False))
                Next
                ' Axis Minor Ticks
                For Each minor As Double In m_YAxis.GetMinorTicks()
                    pt = GraphPointToScreenPoint(New PointF(1.0F, CType(minor, Single)))
                    horzMinor.Add(pt.X)
                Next
                For Each tick As Double In m_XAxis.GetMajorTicks()
                    pt = GraphPointToScreenPoint(New PointF(CType(tick, Single), 1.0F))
                    vertMajor.Add(pt.Y)
                    vertLabel.Add(GetTickLabel(tick, m_XAxis.NumberFormat, False))
                Next
                For Each minor As Double In m_XAxis.GetMinorTicks()
                    pt = GraphPointToScreenPoint(New PointF(CType(minor, Single), 1.0F))
                    vertMinor.Add(pt.Y)
                Next

                'Draw axes labels
                Using p As New SolidBrush(Pen) 'True for big font
                    Using sf As New StringFormat(StringFormatFlags.NoWrap)
                        sf.Alignment = StringAlignment.Center
                        sf.LineAlignment = StringAlignment.Center
                        sf.Trimming = StringTrimming.EllipsisWord

                        If m_YAxis.AxisLabel.Length > 0 Then
                            e.Graphics.DrawString(m_YAxis.AxisLabel, m_LabelFont, p, m_bottomLabelRect, sf)
                        End If
                        If m_XAxis.AxisLabel.Length > 0 Then
                            sf.FormatFlags = sf.FormatFlags Or StringFormatFlags.DirectionVertical
                            e.Graphics.DrawString(m_XAxis.AxisLabel, m_LabelFont, p, m_leftLabelRect, sf)
                        End If
                    End Using
                End Using
            End If

            'Draw tickmarks 
            If e.ClipRectangle.IntersectsWith(m_leftTickBarRect) OrElse e.ClipRectangle.IntersectsWith(m_rightTickBarRect) OrElse e.ClipRectangle.IntersectsWith(m_topTickBarRect) OrElse e.ClipRectangle.IntersectsWith(m_bottomTickBarRect) Then
                ' Each area is drawn only when the invalidated rectangle touches it. The grid,
                ' traces and pointers are redrawn on every pass.
                DrawTicks(e.Graphics, horzMajor, horzMinor, vertMajor, vertMinor)
            End If

            'Draw left and bottom axes
            If e.ClipRectangle.IntersectsWith(m_leftAxisRect) OrElse e.ClipRectangle.IntersectsWith(m_bottomAxisRect) Then
                DrawAxis(e.Graphics, horzMajor, horzLabel, vertMajor, vertLabel)
            End If

            'Draw grids 
            DrawGrid(e.Graphics, horzMajor, horzMinor, vertMajor, vertMinor)

            'Draw trace info (labels)
            If e.ClipRectangle.IntersectsWith(m_traceLabelRect) Then
                DrawTraceLabels(e.Graphics)
            End If

            'Draw markers 
            If e.ClipRectangle.IntersectsWith(m_markerRect) Then
                DrawMarkers(e.Graphics)
            End If

            'Draw bottom or right scroll bar
            If (m_horizontal AndAlso e.ClipRectangle.IntersectsWith(m_bottomScrollRect)) OrElse (Not m_horizontal AndAlso e.ClipRectangle.IntersectsWith(m_rightScrollRect)) Then
                DrawScrollBar(e.Graphics)
            End If

            'Draw border
            CustomDrawing.RenderBorder(e.Graphics, m_fullRect, Color.Empty)

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Draw scroll bar
    ''' </summary>
    ''' <param name="g"></param>
    ''' <remarks></remarks>
    Private Sub DrawScrollBar(ByVal g As Graphics)
        ' The bar is drawn only when UserScroll is on. The arrow buttons are 20 by 20 at each end.
        If UserScroll Then
            Dim vr As VisualStyleRenderer
            If m_horizontal Then
                If VisualStyleRenderer.IsSupported Then
                    vr = New VisualStyleRenderer(VisualStyleElement.ScrollBar.LeftTrackHorizontal.Normal)
                    vr.DrawBackground(g, m_bottomScrollRect)
                    vr = New VisualStyleRenderer(VisualStyleElement.ScrollBar.ArrowButton.LeftNormal)
                    vr.DrawBackground(g, New Rectangle(m_bottomScrollRect.Left, m_bottomScrollRect.Top, 20, 20))
                    vr = New VisualStyleRenderer(VisualStyleElement.ScrollBar.ArrowButton.RightNormal)
                    vr.DrawBackground(g, New Rectangle(m_bottomScrollRect.Right - 20, m_bottomScrollRect.Top, 20, 20))
                Else
                    ' Without visual styles, a plain outline and classic scroll buttons are drawn.
                    g.DrawRectangle(Pens.Black, m_bottomScrollRect)
                    ControlPaint.DrawScrollButton(g, New Rectangle(m_bottomScrollRect.Left, m_bottomScrollRect.Top, 20, 20), ScrollButton.Left, ButtonState.Normal)
                    ControlPaint.DrawScrollButton(g, New Rectangle(m_bottomScrollRect.Right - 20, m_bottomScrollRect.Top, 20, 20), ScrollButton.Right, ButtonState.Normal)
                End If
            Else
                If VisualStyleRenderer.IsSupported Then
                    vr = New VisualStyleRenderer(VisualStyleElement.ScrollBar.UpperTrackVertical.Normal)
                    vr.DrawBackground(g, m_rightScrollRect)
                    vr = New VisualStyleRenderer(VisualStyleElement.ScrollBar.ArrowButton.UpNormal)
                    vr.DrawBackground(g, New Rectangle(m_rightScrollRect.Left, m_rightScrollRect.Top, 20, 20))
                    vr = New VisualStyleRenderer(VisualStyleElement.ScrollBar.ArrowButton.DownNormal)
                    vr.DrawBackground(g, New Rectangle(m_rightScrollRect.Left, m_rightScrollRect.Bottom - 20, 20, 20))
                Else
                    g.DrawRectangle(Pens.Black, m_rightScrollRect)
                    ControlPaint.DrawScrollButton(g, New Rectangle(m_rightScrollRect.Left, m_rightScrollRect.Top, 20, 20), ScrollButton.Up, ButtonState.Normal)
                    ControlPaint.DrawScrollButton(g, New Rectangle(m_rightScrollRect.Left, m_rightScrollRect.Bottom - 20, 20, 20), ScrollButton.Down, ButtonState.Normal)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Draw tick marks
    ''' </summary>
    ''' <param name="g"></param>
    ''' <param name="horzMajor"></param>
    ''' <param name="horzMinor"></param>
    ''' <param name="vertMajor"></param>
    ''' <param name="vertMinor"></param>
    ''' <remarks></remarks>
    Private Sub DrawTicks(ByVal g As Graphics, ByVal horzMajor As List(Of Integer), ByVal horzMinor As List(Of Integer), ByVal vertMajor As List(Of Integer), ByVal vertMinor As List(Of Integer))
        ' The clip is replaced below and restored at the end from its bounds.
        Dim oldClip As RectangleF = g.ClipBounds

        If m_horizontal Then
            If m_YAxis.ShowTicks Then
                'If we are drawing ticks, then both rectangles are set for clip
                g.SetClip(inflateRect(m_leftTickBarRect))
                ' Union keeps both bars drawable. The next SetClip without Union replaces this
                ' clip.
                g.SetClip(inflateRect(m_rightTickBarRect), CombineMode.Union)

                'Draw tickmarks outside left and right rects
                For Each majorVal As Integer In vertMajor
                    ' In a horizontal chart the Y ticks are horizontal lines across the left and
                    ' right bars, at each tick's screen Y.
                    g.DrawLine(m_truePen, m_leftTickBarRect.Left, majorVal, m_leftTickBarRect.Right, majorVal)
                    g.DrawLine(m_truePen, m_rightTickBarRect.Left, majorVal, m_rightTickBarRect.Right, majorVal)
                Next
                For Each minorVal As Integer In vertMinor
                    ' Minor ticks are inset 2 pixels at each end, so they come out shorter than
                    ' major ticks.
                    g.DrawLine(m_truePen, m_leftTickBarRect.Left + 2, minorVal, m_leftTickBarRect.Right - 2, minorVal)
                    g.DrawLine(m_truePen, m_rightTickBarRect.Left + 2, minorVal, m_rightTickBarRect.Right - 2, minorVal)
                Next

                g.DrawRectangle(Pens.Black, m_leftTickBarRect)
                g.DrawRectangle(Pens.Black, m_rightTickBarRect)
            End If
            If m_XAxis.ShowTicks Then
                'If we are drawing ticks, then both rectangles are set for clip
                g.SetClip(inflateRect(m_topTickBarRect))
                g.SetClip(inflateRect(m_bottomTickBarRect), CombineMode.Union)

                'Draw tickmarks inside top and bottom rects
                For Each majorVal As Integer In horzMajor
                    g.DrawLine(m_truePen, majorVal, m_topTickBarRect.Top, majorVal, m_topTickBarRect.Bottom)
                    g.DrawLine(m_truePen, majorVal, m_bottomTickBarRect.Top, majorVal, m_bottomTickBarRect.Bottom)
                Next
                For Each minorVal As Integer In horzMinor
                    g.DrawLine(m_truePen, minorVal, m_topTickBarRect.Top + 2, minorVal, m_topTickBarRect.Bottom - 2)
                    g.DrawLine(m_truePen, minorVal, m_bottomTickBarRect.Top + 2, minorVal, m_bottomTickBarRect.Bottom - 2)
                Next

                g.DrawRectangle(Pens.Black, m_topTickBarRect)
                g.DrawRectangle(Pens.Black, m_bottomTickBarRect)
            End If
        Else
            ' In a vertical chart the Y axis runs across the screen, so its ticks use the top and
            ' bottom bars and the X ticks use the side bars.
            If m_YAxis.ShowTicks Then
                'If we are drawing ticks, then both rectangles are set for clip
                g.SetClip(inflateRect(m_topTickBarRect))
                g.SetClip(inflateRect(m_bottomTickBarRect), CombineMode.Union)

                'Draw tickmarks inside top and bottom rects
                For Each majorVal As Integer In horzMajor
                    g.DrawLine(m_truePen, majorVal, m_topTickBarRect.Top, majorVal, m_topTickBarRect.Bottom)
                    g.DrawLine(m_truePen, majorVal, m_bottomTickBarRect.Top, majorVal, m_bottomTickBarRect.Bottom)
                Next
                For Each minorVal As Integer In horzMinor
                    g.DrawLine(m_truePen, minorVal, m_topTickBarRect.Top + 2, minorVal, m_topTickBarRect.Bottom - 2)
                    g.DrawLine(m_truePen, minorVal, m_bottomTickBarRect.Top + 2, minorVal, m_bottomTickBarRect.Bottom - 2)
                Next

                g.DrawRectangle(Pens.Black, m_topTickBarRect)
                g.DrawRectangle(Pens.Black, m_bottomTickBarRect)
            End If
            If m_XAxis.ShowTicks Then
                'If we are drawing ticks, then both rectangles are set for clip
                g.SetClip(inflateRect(m_leftTickBarRect))
                g.SetClip(inflateRect(m_rightTickBarRect), CombineMode.Union)

                'Draw tickmarks outside left and right rects
                For Each majorVal As Integer In vertMajor
                    g.DrawLine(m_truePen, m_leftTickBarRect.Left, majorVal, m_leftTickBarRect.Right, majorVal)
                    g.DrawLine(m_truePen, m_rightTickBarRect.Left, majorVal, m_rightTickBarRect.Right, majorVal)
                Next
                For Each minorVal As Integer In vertMinor
                    g.DrawLine(m_truePen, m_leftTickBarRect.Left + 2, minorVal, m_leftTickBarRect.Right - 2, minorVal)
                    g.DrawLine(m_truePen, m_rightTickBarRect.Left + 2, minorVal, m_rightTickBarRect.Right - 2, minorVal)
                Next

                g.DrawRectangle(Pens.Black, m_leftTickBarRect)
                g.DrawRectangle(Pens.Black, m_rightTickBarRect)
            End If
        End If

        g.SetClip(oldClip)
    End Sub

    ''' <summary>
    ''' Draw tick marks and text on axes
    ''' </summary>
    ''' <param name="g"></param>
    ''' <param name="horzMajor"></param>
    ''' <param name="horzText"></param>
    ''' <param name="vertMajor"></param>
    ''' <param name="vertText"></param>
    ''' <remarks></remarks>
    Private Sub DrawAxis(ByVal g As Graphics, ByVal horzMajor As List(Of Integer), ByVal horzText As List(Of String), ByVal vertMajor As List(Of Integer), ByVal vertText As List(Of String))
        Dim oldClip As RectangleF = g.ClipBounds
        'Set clip region to cover all numbering, tickmarks and labels so we can select the relevant ones for the redraw
        'Don't work on individual ticks whose rect doesn't lie within the updated rectangle
        g.SetClip(inflateRect(m_leftAxisRect))
        ' The clip covers both numbering areas, so a label spilling past its area is cut at the
        ' area edge.
        g.SetClip(inflateRect(m_bottomAxisRect), CombineMode.Union)

        ' This centres a text box one font height tall on the tick. For example, FontHeight 13
        ' gives 6.5, rounded half to even to 6, plus 1 = 7.
        Dim halfDigitHeight As Integer = CInt(FontHeight / 2) + 1
        Dim i, j, k As Integer
        If m_horizontal Then
            Using sf As New StringFormat(StringFormatFlags.NoWrap) 'Keep text to the same line

                'Draw text for y axis 
                sf.Alignment = StringAlignment.Center
                sf.LineAlignment = StringAlignment.Center

                If m_YAxis.ShowNumbering Then
                    ' vertText and vertMajor are filled in the same loop in OnPaint, so their
                    ' counts match.
                    For i = 0 To vertMajor.Count - 1
                        g.DrawString(vertText(i), Font, m_trueBrush, New Rectangle(m_leftAxisRect.Left, vertMajor(i) - halfDigitHeight, m_leftAxisRect.Width, FontHeight), sf)
                    Next
                    g.DrawRectangle(m_truePen, m_leftAxisRect)
                End If

                ' draw text for x axis (rotated)
                sf.FormatFlags = sf.FormatFlags Or StringFormatFlags.DirectionVertical
                ' The vertical flag set above stays on, so bottom-axis numbers are drawn rotated.
                If m_XAxis.ShowNumbering Then
                    For j = 0 To horzMajor.Count - 1
                        g.DrawString(horzText(j), Font, m_trueBrush, New Rectangle(horzMajor(j) - halfDigitHeight, m_bottomAxisRect.Top, FontHeight, m_bottomAxisRect.Height), sf)
                    Next
                    g.DrawRectangle(m_truePen, m_bottomAxisRect)
                End If
            End Using

        Else
            Using sf As New StringFormat(StringFormatFlags.NoWrap) 'Keep text to the same line

                'Draw text for x axis 
                sf.Alignment = StringAlignment.Center
                sf.LineAlignment = StringAlignment.Center

                If m_XAxis.ShowNumbering Then
                    For j = 0 To vertMajor.Count - 1
                        g.DrawString(vertText(j), Font, m_trueBrush, New Rectangle(m_leftAxisRect.Left, vertMajor(j) - halfDigitHeight, m_leftAxisRect.Width, FontHeight), sf)
                    Next
                    g.DrawRectangle(m_truePen, m_leftAxisRect)
                End If

                ' draw text for y axis (rotated)
                sf.FormatFlags = sf.FormatFlags Or StringFormatFlags.DirectionVertical
                If m_YAxis.ShowNumbering Then
                    For k = 0 To horzMajor.Count - 1
                        g.DrawString(horzText(k), Font, m_trueBrush, New Rectangle(horzMajor(k) - halfDigitHeight, m_bottomAxisRect.Top, FontHeight, m_bottomAxisRect.Height), sf)
                    Next
                    g.DrawRectangle(m_truePen, m_bottomAxisRect)
                End If
            End Using
        End If

        g.SetClip(oldClip)
    End Sub

    ''' <summary>
    ''' Draw grid
    ''' </summary>
    ''' <param name="g">graphics surface</param>
    ''' <param name="horzMajor">horizontal points coarse</param>
    ''' <param name="horzMinor">horizontal points fine</param>
    ''' <param name="vertMajor">vertical points coarse</param>
    ''' <param name="vertMinor">vertical points fine</param>
    ''' <remarks></remarks>
    Private Sub DrawGrid(ByVal g As Graphics, ByVal horzMajor As List(Of Integer), ByVal horzMinor As List(Of Integer), ByVal vertMajor As List(Of Integer), ByVal vertMinor As List(Of Integer))
        'Save graphics then set clip to grid area
        Dim oldClip As RectangleF = g.ClipBounds
        ' Traces and marker pointers are drawn in this method, so the grid clip trims them as
        ' well.
        g.SetClip(inflateRect(m_gridRect))

        'Draw grids over grid area 
        If m_appearance = Appearance.Standard Then
            'Draw the gradient rectangle
            Using lgb As New LinearGradientBrush(m_gridRect, ControlPaint.LightLight(m_TraceBackground), m_TraceBackground, System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
                ' Appearance.Standard fills a diagonal gradient from a very light tint to
                ' TraceBackground; other appearances fill flat.
                g.FillRectangle(lgb, m_gridRect)
            End Using
        Else
            'Draw solid rectangle
            Using br As New SolidBrush(m_TraceBackground)
                g.FillRectangle(br, m_gridRect)
            End Using
        End If

        'Draw grid
        If Not ShowGrid = StripChartShowGrid.None Then
            'Draw grid
            Using p As New Pen(GridPen, 1.0F)
                'Major grid lines
                For Each v As Integer In horzMajor
                    ' Major lines are drawn for both Major and Minor, and Minor adds lighter
                    ' dotted lines.
                    g.DrawLine(p, v, m_gridRect.Top, v, m_gridRect.Bottom)
                Next
                For Each v As Integer In vertMajor
                    g.DrawLine(p, m_gridRect.Left, v, m_gridRect.Right, v)
                Next
            End Using
        End If

        'Minor grid lines
        If ShowGrid = StripChartShowGrid.Minor Then
            Using p As New Pen(ControlPaint.Light(GridPen), 1.0F)
                p.DashStyle = Drawing2D.DashStyle.Dot
                'Draw grids over grid area 
                For Each v As Integer In horzMinor
                    g.DrawLine(p, v, m_gridRect.Top, v, m_gridRect.Bottom)
                Next
                For Each v As Integer In vertMinor
                    g.DrawLine(p, m_gridRect.Left, v, m_gridRect.Right, v)
                Next
            End Using
        End If

        'Draw the trace data (note traces are always displayed against the x axis)
        For Each trace As StripChartTrace In m_traces
            ' Traces go on top of the grid, and pointers go on top of the traces.
            If trace.TraceVisible Then DrawTrace(g, trace)
        Next

        'Draw the two  marker pointers
        DrawMarkerPointers(g)

        'Draw the border
        g.DrawRectangle(Pens.Black, m_gridRect)

        'Restore clip
        g.SetClip(oldClip)
    End Sub

    ''' <summary>
    ''' Draw trace data
    ''' </summary>
    ''' <param name="g">Drwaing surface</param>
    ''' <param name="t">Trace</param>
    ''' <remarks></remarks>
    Private Sub DrawTrace(ByVal g As Graphics, ByVal t As StripChartTrace)
        'Find minimum and maximum visible points
        Dim r As Size = t.GetStartEndPoint(m_XAxis.GetRange(), m_XAxis.Origin)
        ' A Width of -1 means no value lies strictly inside the visible X range.
        If r.Width = -1 Then
            Exit Sub
        End If

        'Unless the point symbol is negative, draw a line between each point
        If t.PointSymbol > -1 Then
            'Draw a line between each data value
            Dim prevpt As Point
            Dim curpt As Point
            ' The line starts at the point before the first visible one, so the trace runs in from
            ' the edge and the grid clip hides the part outside. When the first visible point is
            ' index 0, the first segment has zero length.
            If r.Width > 0 Then
                prevpt = Me.GraphPointToScreenPoint(t.Values.Item(r.Width - 1))
            Else
                prevpt = Me.GraphPointToScreenPoint(t.Values.Item(r.Width))
            End If
            ' Every index between first and last is drawn without rechecking X, so Values must be
            ' in ascending X order for this to match the visible range.
            For j As Integer = r.Width To r.Height
                curpt = Me.GraphPointToScreenPoint(t.Values.Item(j))
                g.DrawLine(t.TrueTracePen, prevpt, curpt)
                prevpt = curpt
            Next
        End If

        'Draw the symbol image at each point
        If Not t.PointImage Is Nothing Then

            Dim pt As Point
            ' The remap table recolours the black pixels of the symbol bitmap to the trace colour.
            Dim srcImageAttr As New Imaging.ImageAttributes()
            Dim cm As New Imaging.ColorMap()
            cm.OldColor = Color.Black
            cm.NewColor = t.TracePen
            srcImageAttr.SetRemapTable(New Imaging.ColorMap() {cm})

            For i As Integer = r.Width To r.Height
                pt = GraphPointToScreenPoint(t.Values.Item(i))
                ' The 6 by 6 box is offset by 2, not 3, so a point at (100, 50) covers x 98 to 103
                ' and y 48 to 53.
                g.DrawImage(t.PointImage, New Rectangle(pt.X - 2, pt.Y - 2, 6, 6), 0, 0, t.PointImage.Width, t.PointImage.Height, GraphicsUnit.Pixel, srcImageAttr)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Draw trace information
    ''' </summary>
    ''' <param name="g"></param>
    ''' <remarks></remarks>
    Private Sub DrawTraceLabels(ByVal g As Graphics)
        'Trace Labels
        If m_traceLines > 0 Then

            If m_appearance = Appearance.Standard Then
                'Draw the gradient rectangle
                Using lgb As New LinearGradientBrush(m_traceLabelRect, ControlPaint.LightLight(m_TraceBackground), m_TraceBackground, System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal)
                    g.FillRectangle(lgb, m_traceLabelRect)
                End Using
            Else
                'Draw solid rectangle
                Using br As New SolidBrush(m_TraceBackground)
                    g.FillRectangle(br, m_traceLabelRect)
                End Using
            End If

            'LabelRect is limited in size so it cannot be allowed to grow without bound. It is expected that most traces will have short
            'names so we use a maximum of 4 trace names per Line, so that the TraceLabelRect is tall enough to
            'display m_traceLines. 
            Dim noPerLine As Integer = CInt(m_traceLabels / m_traceLines)

            'Draw trace colors and labels on left of scope in new Color
            Dim traceLine, traceOffset As Integer
            ' noPerLine above is the label count over the line count, rounded half to even, so 6
            ' labels on 2 lines give 3 per row and 5 give 2. The m_traceLines > 0 test guards that
            ' division.
            traceLine = 0
            traceOffset = 0

            Using sf As New StringFormat(StringFormatFlags.NoWrap)
                sf.Alignment = StringAlignment.Center
                For Each p As StripChartTrace In m_traces
                    ' Traces with an empty label are skipped and take no slot.
                    If Not String.IsNullOrEmpty(p.TraceLabel) Then
                        ' Each slot is 1.5 font heights tall and 1/noPerLine of the width. Slots
                        ' fill left to right and wrap after noPerLine.
                        Dim labelrect As New Rectangle(m_traceLabelRect.Left + traceOffset * CInt(m_traceLabelRect.Width / noPerLine), m_traceLabelRect.Top + CInt(traceLine * FontHeight * 1.5), CInt(m_traceLabelRect.Width / noPerLine), CInt(FontHeight * 1.5))
                        g.DrawString(p.TraceLabel, m_LabelFont, p.TrueTraceBrush, labelrect, sf)
                        If traceOffset < noPerLine - 1 Then
                            traceOffset += 1
                        Else
                            traceOffset = 0
                            traceLine += 1
                        End If

                        'Draw line under
                        If p.PointSymbol > -1 Then
                            ' The line sample is drawn only for traces drawn with lines, matching
                            ' the sign rule in DrawTrace.
                            g.DrawLine(p.TrueTracePen, labelrect.Left + 5, labelrect.Bottom - 3, labelrect.Right - 5, labelrect.Bottom - 3)
                        End If

                        'Draw symbol under
                        If Not p.PointImage Is Nothing Then
                            Dim srcImageAttr As New Imaging.ImageAttributes()
                            Dim cm As New Imaging.ColorMap()
                            cm.OldColor = Color.Black
                            cm.NewColor = p.TracePen
                            srcImageAttr.SetRemapTable(New Imaging.ColorMap() {cm})

                            ' Symbols sit a quarter of the inner width apart, so a 90-pixel label
                            ' gives a step of 20 and five symbols at offsets 5, 25, 45, 65 and 85.
                            ' The step is at least 1, so a label of 10 to 12 pixels still ends.
                            For bx As Integer = labelrect.Left + 5 To labelrect.Right - 5 Step Math.Max(1, CInt((labelrect.Width - 10) / 4))
                                g.DrawImage(p.PointImage, New Rectangle(bx, labelrect.Bottom - 5, 6, 6), 0, 0, 6, 6, GraphicsUnit.Pixel, srcImageAttr)
                            Next
                        End If
                    End If
                Next
            End Using

            g.DrawRectangle(Pens.Black, m_traceLabelRect)
        End If
    End Sub

    ''' <summary>
    ''' Draw marker pointers for both
    ''' </summary>
    ''' <param name="g"></param>
    ''' <remarks></remarks>
    Private Sub DrawMarkerPointers(ByVal g As Graphics)
        If Marker = StripChartGraphMarker.None Then
            Exit Sub
        ElseIf Marker = StripChartGraphMarker.One Then
            ' Marker 1 points up and marker 2 points down, each in the colour of the trace it
            ' follows. Marker1Trace and Marker2Trace must lie within 1 to TraceCount here.
            DrawPointer(g, m_traces(m_Marker1Trace - 1).TrueTracePen, GraphPointToScreenPoint(New PointF(CType(m_Marker1X, Single), CType(m_Marker1Y, Single))), True)
        Else
            DrawPointer(g, m_traces(m_Marker1Trace - 1).TrueTracePen, GraphPointToScreenPoint(New PointF(CType(m_Marker1X, Single), CType(m_Marker1Y, Single))), True)
            DrawPointer(g, m_traces(m_Marker2Trace - 1).TrueTracePen, GraphPointToScreenPoint(New PointF(CType(m_Marker2X, Single), CType(m_Marker2Y, Single))), False)
        End If
    End Sub

    ''' <summary>
    ''' Draw marker and text inside
    ''' </summary>
    ''' <param name="g"></param>
    ''' <remarks></remarks>
    Private Sub DrawMarkers(ByVal g As Graphics)
        If Marker = StripChartGraphMarker.None Then
            Exit Sub
        Else
            Using tp As New Pen(Pen)
                ' One uses m_markerRect alone, and Two uses two rectangles. Delta and Ratio add
                ' m_marker3Rect for the readout.
                Select Case Marker
                    Case StripChartGraphMarker.One
                        DrawMarker(g, m_markerRect, 1)
                    Case StripChartGraphMarker.Two
                        DrawMarker(g, m_marker1Rect, 1)
                        DrawMarker(g, m_marker2Rect, 2)
                    Case StripChartGraphMarker.Delta, StripChartGraphMarker.Ratio
                        DrawMarker(g, m_marker1Rect, 1)
                        DrawMarker(g, m_marker2Rect, 2)
                        DrawMarker(g, m_marker3Rect, 3)
                End Select
            End Using
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Inflate rectangle to compensate location var draw functions
    ''' </summary>
    ''' <param name="rect"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function inflateRect(ByVal rect As Rectangle) As Rectangle
        ' A GDI+ DrawRectangle outline reaches one pixel past Width and Height. A clip of the
        ' plain rectangle would cut off its right and bottom edges.
        Return New Rectangle(rect.X, rect.Y, rect.Width + 1, rect.Height + 1)
    End Function

    ''' <summary>
    ''' Draw marker 
    ''' </summary>
    ''' <param name="g">drawing surface</param>
    ''' <param name="rect">area</param>
    ''' <param name="position">marker no</param>
    ''' <remarks></remarks>
    Private Sub DrawMarker(ByVal g As Graphics, ByVal rect As Rectangle, ByVal position As Integer)
        'Marker1Rect, Right outline of button is ignored
        Dim pointerRect As New Rectangle(rect.X + 2, rect.Y + 2, m_fontWidth * 6, rect.Height - 4)
        ' Each marker area holds a pointer button 6 font widths wide (triangle and trace number),
        ' then two value boxes sharing the rest. With rect at (0,0), width 300, height 24 and a
        ' font width of 7, the button spans 2 to 44, the first box 46 to 171 and the second 173 to
        ' 298.
        Dim bitmapRect As New Rectangle(pointerRect.X + 4, pointerRect.Y + 4, m_fontWidth, pointerRect.Height - 8)
        Dim labelRect As New Rectangle(bitmapRect.Right, pointerRect.Top, pointerRect.Width - (bitmapRect.Width + 2), pointerRect.Height)

        Dim firstRect As New Rectangle(pointerRect.Right + 2, rect.Y + 2, CInt((rect.Width - pointerRect.Right - 6) / 2), rect.Height - 4)
        Dim secondRect As New Rectangle(firstRect.Right + 2, rect.Y + 2, rect.Right - 2 - firstRect.Right - 2, rect.Height - 4)

        Using br As New SolidBrush(m_TraceBackground)
            ' The selected marker's button is drawn pushed. m_selectedMarker starts at 2.
            If m_selectedMarker = position Then
                CustomDrawing.RenderButton(g, pointerRect, m_TraceBackground, ButtonState.Pushed, True)
            Else
                CustomDrawing.RenderButton(g, pointerRect, m_TraceBackground, ButtonState.Normal, True)
            End If
        End Using

        'Draw value rectangles
        g.DrawRectangles(m_truePen, New Rectangle() {firstRect, secondRect})

        Using sf As New StringFormat(StringFormatFlags.NoWrap)
            sf.LineAlignment = StringAlignment.Center
            'Draw pointers with label
            If position = 1 Then
                sf.Alignment = StringAlignment.Center
                DrawPointer(g, m_traces(m_Marker1Trace - 1).TrueTracePen, bitmapRect, True)
                Using tb As New SolidBrush(m_traces(m_Marker1Trace - 1).TracePen)
                    g.DrawString(" " & m_Marker1Trace.ToString(), Font, tb, labelRect, sf)
                End Using
                sf.Alignment = StringAlignment.Near
                g.DrawString("X1 : " + m_Marker1X.ToString(), Font, m_trueBrush, firstRect, sf)
                g.DrawString("Y1 : " + (m_Marker1Y.ToString()), Font, m_trueBrush, secondRect, sf)
            ElseIf position = 2 Then
                sf.Alignment = StringAlignment.Center
                DrawPointer(g, m_traces(m_Marker2Trace - 1).TrueTracePen, bitmapRect, False)
                Using tb As New SolidBrush(m_traces(m_Marker2Trace - 1).TracePen)
                    g.DrawString(" " & m_Marker2Trace.ToString(), Font, tb, labelRect, sf)
                End Using
                sf.Alignment = StringAlignment.Near
                g.DrawString("X2 : " + m_Marker2X.ToString(), Font, m_trueBrush, firstRect, sf)
                g.DrawString("Y2 : " + m_Marker2Y.ToString(), Font, m_trueBrush, secondRect, sf)
            ElseIf position = 3 Then

                Dim secondPointerRect As New Rectangle(bitmapRect.Right + 4, pointerRect.Top, m_fontWidth, pointerRect.Height)
                Dim secondBitmapRect As New Rectangle(secondPointerRect.Right + 4, pointerRect.Y + 4, m_fontWidth, pointerRect.Height - 8)

                Using tb As New SolidBrush(m_traces(m_Marker1Trace - 1).TracePen)

                    sf.Alignment = StringAlignment.Center
                    sf.LineAlignment = StringAlignment.Center

                    'Draw second pointer
                    DrawPointer(g, m_traces(m_Marker1Trace - 1).TrueTracePen, bitmapRect, True)
                    DrawPointer(g, m_traces(m_Marker2Trace - 1).TrueTracePen, secondBitmapRect, False)

                    If Marker = StripChartGraphMarker.Delta Then
                        ' The symbol between the two pointers tells the readouts apart: "-" for
                        ' difference and "\" for ratio.
                        g.DrawString("-", Font, tb, secondPointerRect, sf)
                        sf.Alignment = StringAlignment.Near
                        g.DrawString("DX : " + (m_Marker1X - m_Marker2X).ToString(), Font, m_trueBrush, firstRect, sf)
                        g.DrawString("D2 : " + (m_Marker1Y - m_Marker2Y).ToString(), Font, m_trueBrush, secondRect, sf)
                    Else
                        g.DrawString("\", Font, tb, secondPointerRect, sf)
                        sf.Alignment = StringAlignment.Near
                        ' A zero denominator shows asterisks instead of dividing, which would give
                        ' infinity or NaN.
                        If m_Marker2X <> 0 Then
                            g.DrawString("RX : " + (m_Marker1X / m_Marker2X).ToString(), Font, m_trueBrush, firstRect, sf)
                        Else
                            g.DrawString("RX : " + ("********"), Font, m_trueBrush, firstRect, sf)
                        End If
                        If m_Marker2Y <> 0 Then
                            g.DrawString("RY : " + (m_Marker1Y / m_Marker2Y).ToString(), Font, m_trueBrush, secondRect, sf)
                        Else
                            g.DrawString("RY : " + ("********"), Font, m_trueBrush, secondRect, sf)
                        End If
                    End If
                End Using
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Draw pointer for a given graph marker
    ''' </summary>
    ''' <param name="g">rawing surface</param>
    ''' <param name="p">marker pen</param>
    ''' <param name="pnt">center of marker</param>
    ''' <param name="up">Direction marker points</param>
    ''' <remarks></remarks>
    Private Sub DrawPointer(ByVal g As Graphics, ByVal p As Pen, ByVal pnt As Point, ByVal up As Boolean)
        Dim r As Rectangle
        'Find correct sizing for point
        If up = False Then
            ' The triangle's apex sits on the point. A downward pointer is drawn above the point
            ' and an upward one below it.
            r = New Rectangle(pnt.X - CInt(m_fontWidth / 2), pnt.Y - FontHeight, m_fontWidth, FontHeight)
        Else
            r = New Rectangle(pnt.X - CInt(m_fontWidth / 2), pnt.Y, m_fontWidth, FontHeight)
        End If
        DrawPointer(g, p, r, up)
    End Sub

    ''' <summary>
    ''' Draw pointer for a given graph marker
    ''' </summary>
    ''' <param name="g">Drawing surface</param>
    ''' <param name="p">marker pen</param>
    ''' <param name="rect">area</param>
    ''' <param name="up">Direction marker points</param>
    ''' <remarks></remarks>
    Private Shared Sub DrawPointer(ByVal g As Graphics, ByVal p As Pen, ByVal rect As Rectangle, ByVal up As Boolean)
        ' The division rounds half to even, so a width of 7 puts the apex at rect.X + 4.
        Dim middle As Integer = rect.X + CInt(rect.Width / 2)
        If up Then
            g.DrawLines(p, {New Point(middle, rect.Top), _
                            New Point(rect.Right, rect.Bottom), _
                            New Point(rect.Left, rect.Bottom), _
                            New Point(middle, rect.Top)})
        Else
            g.DrawLines(p, {New Point(middle, rect.Bottom), _
                            New Point(rect.Right, rect.Top), _
                            New Point(rect.Left, rect.Top), _
                            New Point(middle, rect.Bottom)})
        End If
    End Sub

    ''' <summary>
    ''' Find nearest marker given point
    ''' </summary>
    ''' <param name="point"></param>
    ''' <param name="Closest"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ChooseMarker(ByVal point As Point, Optional ByVal Closest As Boolean = True) As Integer
        ' With a single marker there is nothing to choose. Otherwise Closest True returns the
        ' nearer marker and False the farther one; equal distances count marker 1 as nearer.
        If m_Marker = StripChartGraphMarker.One Then Return 1

        Dim p1 As Point = GraphPointToScreenPoint(New PointF(CType(m_Marker1X, Single), CType(m_Marker1Y, Single)))
        Dim p2 As Point = GraphPointToScreenPoint(New PointF(CType(m_Marker2X, Single), CType(m_Marker2Y, Single)))

        If SquaredDistance(point, p1) > SquaredDistance(point, p2) Then
            If Closest Then Return 2
            Return 1
        Else
            If Closest Then Return 1
            Return 2
        End If
    End Function

    ''' <summary>
    ''' Find nearerst point within trace given a point
    ''' </summary>
    ''' <param name="point">point in screen coords</param>
    ''' <param name="marker">marker no</param>
    ''' <returns>point on graph used</returns>
    ''' <remarks></remarks>
    Private Function ClosestTracePoint(ByVal point As Point, ByVal marker As Integer) As PointF
        Dim t As StripChartTrace = Nothing

        If marker = 1 Then
            t = m_traces(m_Marker1Trace - 1)
        Else
            t = m_traces(m_Marker2Trace - 1)
        End If
        ' As with the Home key, a trace with no points sends the marker to the origin.
        If t.ValidPoints = 0 Then Return New PointF(CType(m_XAxis.Origin, Single), CType(m_YAxis.Origin, Single))

        'Find closest point
        Dim closestIndex As Integer = 0
        ' Distance is measured in screen pixels. Index 0 is the starting candidate even when it is
        ' off screen.
        For Each i As Integer In t.GetVisiblePoints(m_XAxis.GetRange(), m_XAxis.Origin)
            If SquaredDistance(point, GraphPointToScreenPoint(t.Values(i))) < SquaredDistance(point, GraphPointToScreenPoint(t.Values(closestIndex))) Then
                closestIndex = i
            End If
        Next
        Return t.Values(closestIndex)
    End Function

    ''' <summary>
    ''' Find index of clost point for the given marker
    ''' </summary>
    ''' <param name="marker">marker</param>
    ''' <returns>Starting index of point which is closest to given marker</returns>
    ''' <remarks></remarks>
    Private Function ClosestTraceIndex(ByVal marker As Integer) As Integer
        Dim t As StripChartTrace = Nothing
        Dim p As PointF

        If marker = 1 Then
            t = m_traces(m_Marker1Trace - 1)
            p = New PointF(CType(m_Marker1X, Single), CType(m_Marker1Y, Single))
        Else
            t = m_traces(m_Marker2Trace - 1)
            p = New PointF(CType(m_Marker2X, Single), CType(m_Marker2Y, Single))
        End If

        'Find closest point
        Dim closestIndex As Integer = 0
        ' This compares in graph units, unlike ClosestTracePoint, so an axis with a large numeric
        ' span dominates the distance. It returns 0 when no point is visible.
        For Each i As Integer In t.GetVisiblePoints(m_XAxis.GetRange(), m_XAxis.Origin)
            If SquaredDistance(p, t.Values(i)) < SquaredDistance(p, t.Values(closestIndex)) Then
                closestIndex = i
            End If
        Next
        Return closestIndex
    End Function

    Private Shared Function SquaredDistance(ByVal point1 As Point, ByVal point2 As Point) As Double
        ' The square root is left out because the result is only compared. For example, (0,0) to
        ' (3,4) gives 25.
        Return Math.Abs(Math.Pow(CType(point2.X - point1.X, Double), 2) + Math.Pow(CType(point2.Y - point1.Y, Double), 2))
    End Function

    Private Shared Function SquaredDistance(ByVal point1 As PointF, ByVal point2 As PointF) As Double
        Return Math.Abs(Math.Pow(CType(point2.X - point1.X, Double), 2) + Math.Pow(CType(point2.Y - point1.Y, Double), 2))
    End Function

    ''' <summary>
    ''' Convert from graph scale to screen pixels
    ''' </summary>
    ''' <param name="graphPoint"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GraphPointToScreenPoint(ByVal graphPoint As PointF) As Point

        'Make sure we use the translated origin for linear or logarithmic scale
        Dim logcorrectedXOrigin As Double, logcorrectedXValue As Double
        ' On a log axis both the value and the origin are taken as log10, so the origin must be
        ' above zero there.
        If m_XAxis.Logarithmic Then
            logcorrectedXOrigin = Math.Log10(m_XAxis.Origin)
            ' Values of zero or below are drawn as if they were 1, because log10 has no finite
            ' result for them.
            If graphPoint.X <= 0 Then
                logcorrectedXValue = 0
            Else
                logcorrectedXValue = Math.Log10(graphPoint.X)
            End If
        Else
            logcorrectedXOrigin = m_XAxis.Origin
            logcorrectedXValue = graphPoint.X
        End If
        Dim logcorrectedYOrigin As Double, logcorrectedYValue As Double
        If m_YAxis.Logarithmic Then
            logcorrectedYOrigin = Math.Log10(m_YAxis.Origin)
            If graphPoint.Y <= 0 Then
                logcorrectedYValue = 0
            Else
                logcorrectedYValue = Math.Log10(graphPoint.Y)
            End If
        Else
            logcorrectedYOrigin = m_YAxis.Origin
            logcorrectedYValue = graphPoint.Y
        End If

        ' The four orientations differ only in which screen axis each data axis uses and in its
        ' direction. For Up with both origins 0, both Ratio() 2, grid Left 10 and Bottom 200, the
        ' point (5, 3) maps to (20, 194).
        If Orientation = StripChartOrientation.Up Then
            ' Up: positive x increases to the right and positive y increases up
            Return New Point(CInt((logcorrectedXValue - logcorrectedXOrigin) * m_XAxis.Ratio() + m_gridRect.Left), CInt(m_gridRect.Bottom - (logcorrectedYValue - logcorrectedYOrigin) * m_YAxis.Ratio()))
        ElseIf Orientation = StripChartOrientation.Down Then
            ' Down: positive x increases to the left and positive y increases down
            Return New Point(CInt(m_gridRect.Right - (logcorrectedXValue - logcorrectedXOrigin) * m_XAxis.Ratio()), CInt(m_gridRect.Top + (logcorrectedYValue - logcorrectedYOrigin) * m_YAxis.Ratio()))
        ElseIf Orientation = StripChartOrientation.Left Then
            ' Left: positive x increases up and positive y increases to the left
            Return New Point(CInt(m_gridRect.Right - (logcorrectedYValue - logcorrectedYOrigin) * m_YAxis.Ratio()), CInt(m_gridRect.Bottom - (logcorrectedXValue - logcorrectedXOrigin) * m_XAxis.Ratio()))
        Else
            ' Right: positive x increases down and positive y increases to the right
            Return New Point(CInt((logcorrectedYValue - logcorrectedYOrigin) * m_YAxis.Ratio() + m_gridRect.Left), CInt(m_gridRect.Top + (logcorrectedXValue - logcorrectedXOrigin) * m_XAxis.Ratio()))
        End If
    End Function

    ''' <summary>
    ''' Convert from absolute screen pixels to graph point
    ''' </summary>
    ''' <param name="screenPoint">screen point</param>
    ''' <returns>Corresponding graph point</returns>
    ''' <remarks></remarks>
    Private Function ScreenPointToGraphPoint(ByVal screenPoint As Point) As PointF

        ' This is the inverse of GraphPointToScreenPoint: screen offsets are divided by Ratio()
        ' and the log-corrected origin is added back.
        Dim logcorrectedXOrigin As Double
        If m_XAxis.Logarithmic Then
            logcorrectedXOrigin = Math.Log10(m_XAxis.Origin)
        Else
            logcorrectedXOrigin = m_XAxis.Origin
        End If

        Dim logcorrectedYOrigin As Double
        If m_YAxis.Logarithmic Then
            logcorrectedYOrigin = Math.Log10(m_YAxis.Origin)
        Else
            logcorrectedYOrigin = m_YAxis.Origin
        End If

        Dim retval As PointF
        If Orientation = StripChartOrientation.Up Then
            ' Y increasing toward the top of the screen and X increasing to the right
            retval = New PointF(CType((screenPoint.X - m_gridRect.Left) / m_XAxis.Ratio() + logcorrectedXOrigin, Single), CType((m_gridRect.Bottom - screenPoint.Y) / m_YAxis.Ratio() + logcorrectedYOrigin, Single))
        ElseIf Orientation = StripChartOrientation.Down Then
            ' Y increasing toward the bottom of the screen and X increasing to the left
            retval = New PointF(CType((m_gridRect.Right - screenPoint.X) / m_XAxis.Ratio() + logcorrectedXOrigin, Single), CType((screenPoint.Y - m_gridRect.Top) / m_YAxis.Ratio() + logcorrectedYOrigin, Single))
        ElseIf Orientation = StripChartOrientation.Left Then
            ' Y increasing toward the left of the screen and X increasing up
            retval = New PointF(CType((m_gridRect.Bottom - screenPoint.Y) / m_XAxis.Ratio() + logcorrectedXOrigin, Single), CType((m_gridRect.Right - screenPoint.X) / m_YAxis.Ratio() + logcorrectedYOrigin, Single))
        Else
            ' Y increasing toward the right of the screen and X increasing down
            retval = New PointF(CType((screenPoint.Y - m_gridRect.Top) / m_XAxis.Ratio() + logcorrectedXOrigin, Single), CType((screenPoint.X - m_gridRect.Left) / m_YAxis.Ratio() + logcorrectedYOrigin, Single))
        End If

        ' A log X axis turns the result back from log10 with 10 ^ value.
        If m_XAxis.Logarithmic Then retval = New PointF(CType(Math.Pow(10, retval.X), Single), retval.Y)
        If m_YAxis.Logarithmic Then retval = New PointF(retval.X, CType(Math.Pow(10, retval.Y), Single))

        Return retval
    End Function

#End Region

#Region "Events"

    Private Sub WStripChart_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        ' Keys.Return and Keys.Enter are the same value.
        If e.KeyCode = Keys.Return OrElse e.KeyCode = Keys.Space OrElse e.KeyCode = Keys.Enter Then
            ' A value of 1 or 2 refers to a marker, 3 to the delta or ratio readout, and 0 does
            ' nothing.
            Select Case m_selectedMarker
                Case 0
                    'Ignore
                Case 1
                    'Increment Marker1Trace
                    If m_Marker1Trace < m_traces.Count Then
                        m_Marker1Trace += 1
                    Else
                        m_Marker1Trace = 1
                    End If
                    ' On a trace with no points the marker stays where it is. The Y setter logs the
                    ' moved event, once per move.
                    If m_traces(m_Marker1Trace - 1).ValidPoints > 0 Then
                        InternalMarker1X = m_traces(m_Marker1Trace - 1).Values(0).X
                        InternalMarker1Y = m_traces(m_Marker1Trace - 1).Values(0).Y
                    End If
                    Invalidate()
                Case 2
                    'Increment Marker2Trace
                    If m_Marker2Trace < m_traces.Count Then
                        m_Marker2Trace += 1
                    Else
                        m_Marker2Trace = 1
                    End If
                    If m_traces(m_Marker2Trace - 1).ValidPoints > 0 Then
                        InternalMarker2X = m_traces(m_Marker2Trace - 1).Values(0).X
                        InternalMarker2Y = m_traces(m_Marker2Trace - 1).Values(0).Y
                    End If
                    Invalidate()
                Case 3
                    ' Toggle between the two types of label display for delta or ratio marker
                    If m_Marker = StripChartGraphMarker.Delta Then
                        m_Marker = StripChartGraphMarker.Ratio
                        Invalidate()
                    Else
                        m_Marker = StripChartGraphMarker.Delta
                        Invalidate()
                    End If
            End Select

        ElseIf e.KeyCode = Keys.Home Then
            ' set the trace to its first point 
            Select Case m_selectedMarker
                Case 0
                    'Ignore
                Case 1
                    ' set the trace to its first point 
                    If m_traces(m_Marker1Trace - 1).ValidPoints > 0 Then
                        InternalMarker1X = m_traces(m_Marker1Trace - 1).Values(0).X
                        InternalMarker1Y = m_traces(m_Marker1Trace - 1).Values(0).Y
                    Else
                        ' if there are no points, then move to the origin
                        InternalMarker1X = m_XAxis.Origin
                        InternalMarker1Y = m_YAxis.Origin
                    End If
                Case 2
                    ' set the trace to its first point 
                    If m_traces(m_Marker2Trace - 1).ValidPoints > 0 Then
                        InternalMarker2X = m_traces(m_Marker2Trace - 1).Values(0).X
                        InternalMarker2Y = m_traces(m_Marker2Trace - 1).Values(0).Y
                    Else
                        ' if there are no points, then move to the origin
                        InternalMarker2X = m_XAxis.Origin
                        InternalMarker2Y = m_YAxis.Origin
                    End If
            End Select
            Invalidate(Rectangle.Union(m_gridRect, m_markerRect))

        ElseIf e.KeyCode = Keys.Left OrElse e.KeyCode = Keys.Down Then
            Select Case m_selectedMarker
                Case 0
                    'Ignore
                Case 1
                    ' Move to the next lower point
                    Dim closestIndex As Integer = ClosestTraceIndex(1)

                    ' This steps to the previous index in Values order, which may lie off screen.
                    ' At index 0 the marker stays where it is.
                    If closestIndex > 0 Then
                        InternalMarker1X = m_traces(m_Marker1Trace - 1).Values(closestIndex - 1).X
                        InternalMarker1Y = m_traces(m_Marker1Trace - 1).Values(closestIndex - 1).Y
                        Invalidate(Rectangle.Union(m_gridRect, m_markerRect))
                    End If
                Case 2
                    ' Move to the next lower point
                    Dim closestIndex As Integer = ClosestTraceIndex(2)

                    If closestIndex > 0 Then
                        InternalMarker2X = m_traces(m_Marker2Trace - 1).Values(closestIndex - 1).X
                        InternalMarker2Y = m_traces(m_Marker2Trace - 1).Values(closestIndex - 1).Y
                        Invalidate(Rectangle.Union(m_gridRect, m_markerRect))
                    End If
            End Select

        ElseIf e.KeyCode = Keys.Right OrElse e.KeyCode = Keys.Up Then
            Select Case m_selectedMarker
                Case 0
                    'Ignore
                Case 1
                    ' Move to the next higher point
                    ' updated the marker position with points comming from the proper trace
                    Dim closestIndex As Integer = ClosestTraceIndex(1)
                    ' On an empty trace ValidPoints is 0 and this test fails, so no point is read.
                    If closestIndex < m_traces(m_Marker1Trace - 1).ValidPoints - 1 Then
                        InternalMarker1X = m_traces(m_Marker1Trace - 1).Values(closestIndex + 1).X
                        InternalMarker1Y = m_traces(m_Marker1Trace - 1).Values(closestIndex + 1).Y
                        Invalidate(Rectangle.Union(m_gridRect, m_markerRect))
                    End If
                Case 2
                    ' Move to the next higher point
                    ' updated the marker 2 position with points comming from the proper trace
                    Dim closestIndex As Integer = ClosestTraceIndex(2)

                    If closestIndex < m_traces(m_Marker2Trace - 1).ValidPoints - 1 Then
                        InternalMarker2X = m_traces(m_Marker2Trace - 1).Values(closestIndex + 1).X
                        InternalMarker2Y = m_traces(m_Marker2Trace - 1).Values(closestIndex + 1).Y
                        Invalidate(Rectangle.Union(m_gridRect, m_markerRect))
                    End If
            End Select
        End If
    End Sub


    ''' <summary>
    ''' Arrow keys and Home are otherwise taken by the form for focus movement. Returning True
    ''' delivers them to the KeyDown handler.
    ''' </summary>
    Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
        Select Case keyData
            Case Keys.Down, Keys.Up, Keys.Left, Keys.Right, Keys.Home
                Return True
            Case Else
                Return MyBase.IsInputKey(keyData)
        End Select
    End Function

    ''' <summary>
    ''' Clicks in the grid move a marker. Clicks on a marker's pointer button select it, step it to
    ''' another trace and move it to that trace's first point, if it has one.
    ''' </summary>
    Private Sub WStripChart_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick

        If m_gridRect.Contains(e.Location) Then
            'Mouse event occurred in the grid rectangle, so check for movement of the pointer
            If e.Button = Windows.Forms.MouseButtons.Left OrElse e.Button = Windows.Forms.MouseButtons.Right Then
                ' A left click moves the nearer marker and a right click the farther one, each to
                ' the closest point of its own trace.
                Dim marker As Integer = ChooseMarker(e.Location, e.Button = Windows.Forms.MouseButtons.Left)
                Dim p As PointF = ClosestTracePoint(e.Location, marker)
                If marker = 1 Then
                    ' As with keyboard moves, the Y setter logs MARKER1_MOVED or MARKER2_MOVED.
                    InternalMarker1X = p.X
                    InternalMarker1Y = p.Y
                Else
                    InternalMarker2X = p.X
                    InternalMarker2Y = p.Y
                End If
                Invalidate()
            End If
        ElseIf m_markerRect.Contains(e.Location) Then

            'Determine if we clicked in the marker label, and toggle between marker displays 
            Dim p As Point = e.Location

            'Get those portions where user has to actully press for pointers
            If p.X > m_markerRect.X + 2 Then
                ' The hit area is the pointer button column, 6 font widths starting 2 pixels in,
                ' matching pointerRect in DrawMarker. Change both together.
                If e.Location.X < m_markerRect.X + 2 + (m_fontWidth * 6) Then
                    If Marker = StripChartGraphMarker.One Then
                        If m_marker1Rect.Contains(e.Location) Then
                            m_selectedMarker = 1
                            If m_Marker1Trace < m_traces.Count Then
                                m_Marker1Trace += 1
                            Else
                                m_Marker1Trace = 1
                            End If
                            If m_traces(m_Marker1Trace - 1).ValidPoints > 0 Then
                                m_Marker1X = m_traces(m_Marker1Trace - 1).Values(0).X
                                m_Marker1Y = m_traces(m_Marker1Trace - 1).Values(0).Y
                            End If
                            Invalidate()
                        End If
                    ElseIf Marker = StripChartGraphMarker.Two Then
                        If m_marker1Rect.Contains(e.Location) Then
                            m_selectedMarker = 1
                            If m_Marker1Trace < m_traces.Count Then
                                m_Marker1Trace += 1
                            Else
                                m_Marker1Trace = 1
                            End If
                            If m_traces(m_Marker1Trace - 1).ValidPoints > 0 Then
                                m_Marker1X = m_traces(m_Marker1Trace - 1).Values(0).X
                                m_Marker1Y = m_traces(m_Marker1Trace - 1).Values(0).Y
                            End If
                            Invalidate()
                        ElseIf m_marker2Rect.Contains(e.Location) Then
                            m_selectedMarker = 2
                            If m_Marker2Trace < m_traces.Count Then
                                m_Marker2Trace += 1
                            Else
                                m_Marker2Trace = 1
                            End If
                            If m_traces(m_Marker2Trace - 1).ValidPoints > 0 Then
                                m_Marker2X = m_traces(m_Marker2Trace - 1).Values(0).X
                                m_Marker2Y = m_traces(m_Marker2Trace - 1).Values(0).Y
                            End If
                            Invalidate()
                        End If
                    ElseIf Marker = StripChartGraphMarker.Delta Then
                        If m_marker1Rect.Contains(e.Location) Then
                            m_selectedMarker = 1
                            If m_Marker1Trace < m_traces.Count Then
                                m_Marker1Trace += 1
                            Else
                                m_Marker1Trace = 1
                            End If
                            If m_traces(m_Marker1Trace - 1).ValidPoints > 0 Then
                                m_Marker1X = m_traces(m_Marker1Trace - 1).Values(0).X
                                m_Marker1Y = m_traces(m_Marker1Trace - 1).Values(0).Y
                            End If
                            Invalidate()
                        ElseIf m_marker2Rect.Contains(e.Location) Then
                            m_selectedMarker = 2
                            If m_Marker2Trace < m_traces.Count Then
                                m_Marker2Trace += 1
                            Else
                                m_Marker2Trace = 1
                            End If
                            If m_traces(m_Marker2Trace - 1).ValidPoints > 0 Then
                                m_Marker2X = m_traces(m_Marker2Trace - 1).Values(0).X
                                m_Marker2Y = m_traces(m_Marker2Trace - 1).Values(0).Y
                            End If
                            Invalidate()
                        ElseIf m_marker3Rect.Contains(e.Location) Then
                            ' Clicking the readout switches Delta to Ratio, and the Ratio branch
                            ' below switches it back.
                            m_selectedMarker = 3
                            m_Marker = StripChartGraphMarker.Ratio
                            Invalidate()
                        End If
                    ElseIf Marker = StripChartGraphMarker.Ratio Then
                        If m_marker1Rect.Contains(e.Location) Then
                            m_selectedMarker = 1
                            If m_Marker1Trace < m_traces.Count Then
                                m_Marker1Trace += 1
                            Else
                                m_Marker1Trace = 1
                            End If
                            Invalidate()
                            If m_traces(m_Marker1Trace - 1).ValidPoints > 0 Then
                                m_Marker1X = m_traces(m_Marker1Trace - 1).Values(0).X
                                m_Marker1Y = m_traces(m_Marker1Trace - 1).Values(0).Y
                            End If
                        ElseIf m_marker2Rect.Contains(e.Location) Then
                            m_selectedMarker = 2
                            If m_Marker2Trace < m_traces.Count Then
                                m_Marker2Trace += 1
                            Else
                                m_Marker2Trace = 1
                            End If
                            If m_traces(m_Marker2Trace - 1).ValidPoints > 0 Then
                                m_Marker2X = m_traces(m_Marker2Trace - 1).Values(0).X
                                m_Marker2Y = m_traces(m_Marker2Trace - 1).Values(0).Y
                            End If
                            Invalidate()
                        ElseIf m_marker3Rect.Contains(e.Location) Then
                            m_selectedMarker = 3
                            m_Marker = StripChartGraphMarker.Delta
                            Invalidate()
                        End If
                    End If
                End If
            End If
        End If

    End Sub

    Private Sub WStripChart_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' The layout rectangles are rebuilt on every resize, and ResizeRedraw then repaints the
        ' whole control.
        CreateRectangles()
    End Sub

#End Region

    ''' <summary>
    ''' Each Internal setter stores the value. X is always written before Y, so only the Y setter
    ''' logs the marker's moved event, once per move.
    ''' </summary>
    Private WriteOnly Property InternalMarker1X() As Double
        Set(ByVal Value As Double)
            'Store value
            m_Marker1X = Value
        End Set
    End Property

    Private WriteOnly Property InternalMarker1Y() As Double
        Set(ByVal Value As Double)
            'Store value
            m_Marker1Y = Value
            'Fire event
            RaiseHTBEvent(Marker1MovedEvent, "MARKER1_MOVED")
        End Set
    End Property

    Private WriteOnly Property InternalMarker2X() As Double
        Set(ByVal Value As Double)
            'Store value
            m_Marker2X = Value
        End Set
    End Property

    Private WriteOnly Property InternalMarker2Y() As Double
        Set(ByVal Value As Double)
            'Store value
            m_Marker2Y = Value
            'Fire event
            RaiseHTBEvent(Marker2MovedEvent, "MARKER2_MOVED")
        End Set
    End Property

    Private Sub RaiseHTBEvent(ByVal eventNum As Short, ByVal eventName As String)
        WidgetManagement.BPW_log_event(Me, eventNum, eventName)
    End Sub

#End Region

#Region "IGenericAttributes"
    ''' <summary>
    ''' name of the controls "text" property
    ''' </summary>
    ''' <value>The name of the controls "text" property</value>
    ''' <remarks></remarks>
    <Browsable(False)> _
    Public Overloads Property Name() As String
        Get
            ' A site name takes precedence and is copied into the base Name when read.
            If (Not Me.Site Is Nothing) AndAlso (Not String.IsNullOrEmpty(MyBase.Site.Name)) Then
                MyBase.Name = Me.Site.Name()
            End If
            Return MyBase.Name()
        End Get
        Set(ByVal value As String)
            ' The site, when present, is renamed too, so the designer and the control agree.
            MyBase.Name = value
            If Not (Me.Site Is Nothing) Then
                Me.Site.Name() = value
            End If
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Marker types
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum StripChartGraphMarker
        ''' <summary>
        ''' Two, Delta and Ratio all show both markers. Delta and Ratio add a difference or ratio
        ''' readout.
        ''' </summary>
        None
        One
        Two
        Delta
        Ratio
    End Enum

    ''' <summary>
    ''' Data display types
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum StripChartNumberFormat
        ''' <summary>
        ''' Order matters here. FindBestFitFormat loops by number from Fixed to Scientific, and
        ''' FormatToString turns Auto into an empty string.
        ''' </summary>
        Auto
        Fixed
        Engineering
        Scientific
        Minutes
        Hours
        Days
        Clock12
        Clock24
    End Enum

    ''' <summary>
    ''' Show grid types
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum StripChartShowGrid
        None
        Major
        ''' <summary>
        ''' Minor also draws the major lines.
        ''' </summary>
        Minor
    End Enum

    ''' <summary>
    ''' direction in which the stripchart scrolls 
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum StripChartOrientation
        ''' <summary>
        ''' Up and Down lay the X axis horizontally, and Left and Right lay it vertically.
        ''' </summary>
        Up
        Down
        Left
        Right
    End Enum

    ''' <summary>
    ''' Axis type
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum StripChartAxisType
        X
        Y
    End Enum
End Class
