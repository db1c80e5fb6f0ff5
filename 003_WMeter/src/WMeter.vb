' Draws a dial meter as a Windows Forms user control and exposes its settings as widget
' attributes. OnPaint lays out optional limit boxes along the top and an optional value box along
' the bottom, then passes the rectangle left between them to DrawMeter. DrawMeter paints the arc
' in low, middle and high colour bands, adds tick marks and draws a needle for the current value.
' Most drawing settings are stored in m_ fields whose setters call Invalidate, so each repaint
' reads the latest values. Generic and dialog attributes (size, position, title, system menu,
' visibility) are forwarded to WidgetSharedLibrary with this control as the key. Setting the value
' through RVALUE or SVALUE checks the alarm ranges before the repaint is requested.
Imports System.ComponentModel

''' <summary>
''' The ICustomTypeDescriptor members let property grids and designers see only the names in
''' VisibleProperties. The three widget interfaces are met by members that mostly forward to
''' WidgetSharedLibrary or to plain backing fields.
''' </summary>
<ToolboxBitmap(GetType(WMeter), "Meter.ico")> Public Class WMeter
	Inherits UserControl
	Implements ICustomTypeDescriptor, WidgetControl.IWidget, WidgetControl.IGenericAttributes, WidgetControl.IDialogAttributes

	Private m_ID As Short
	Public Property ID() As Short Implements WidgetControl.IWidget.ID
		Get
			Return Me.m_ID
		End Get
		Set(ByVal Value As Short)
			Me.m_ID = Value
		End Set
	End Property

	Private m_SysID As Short
	Public Property SysID() As Short Implements WidgetControl.IWidget.SysID
		Get
			Return m_SysID
		End Get
		Set(ByVal value As Short)
			m_SysID = value
		End Set
	End Property

	''' <summary>
	''' Reading and writing attributes by name is handled entirely by WidgetSharedLibrary, which is
	''' given this control. AttributeType and HasAttribute below follow the same pattern.
	''' </summary>
	Public Property Attribute(ByVal name As String) As Object Implements WidgetControl.IWidget.Attribute
		Get
			Return WidgetControl.WidgetSharedLibrary.Attribute(Me, name)
		End Get
		Set(ByVal value As Object)
			WidgetControl.WidgetSharedLibrary.Attribute(Me, name) = value
		End Set
	End Property

	Public ReadOnly Property AttributeType(ByVal name As String) As System.Type Implements WidgetControl.IWidget.AttributeType
		Get
			Return WidgetControl.WidgetSharedLibrary.AttributeType(Me, name)
		End Get
	End Property

	Public ReadOnly Property HasAttribute(ByVal name As String) As Boolean Implements WidgetControl.IWidget.HasAttribute
		Get
			Return WidgetControl.WidgetSharedLibrary.HasAttribute(Me, name)
		End Get
	End Property

	Public Shared ReadOnly Property CreatesWindow() As Boolean
		Get
			Return True
		End Get
	End Property

	''' <summary>
	''' The meter never attaches itself; this answer asks the caller to embed it as a plain control.
	''' </summary>
	Public Function AddToParent(ByVal parent As Object) As WidgetControl.Errors Implements WidgetControl.IWidget.AddToParent
		Return WidgetControl.Errors.ParentWidgetDoesNotSupportChild
	End Function

	''' <summary>
	''' This name is passed to ShowContextHelp by the F1 and right-click handlers at the end of the
	''' class.
	''' </summary>
	Public Shared ReadOnly Property WidgetName() As String
		Get
			Return "Meter"
		End Get
	End Property

	''' <summary>
	''' Allow-list for the property descriptors. FilterProperties keeps a descriptor only when its
	''' name matches an entry here exactly, so RMAXIMUM, SMAXIMUM, RMINIMUM, SMINIMUM, RVALUE and
	''' SVALUE are hidden from the property grid. PropertyNames returns this same array rather than
	''' a copy, so the list it reports and the filter that is applied always agree.
	''' </summary>
	Private VisibleProperties() As String = New String() {"Appearance", "AlarmRanges", "AlarmType", "ArcWidth", "AutoScale", "Background", _
		"Border", "Center", "Closeable", "FONTS", "HelpFile", "HelpTopic", "HighLimit", "HighPen", "InsideHeight", "InsideWidth", _
		"LimitsBackground", "LimitsPen", "Logarithmic", "LowLimit", "LowPen", "Maximizable", "Maximum", "MeterBackground", _
		"MiddlePen", "Minimizable", "Minimum", "Movable", "NeedlePen", "NeedleWidth", "Orientation", "Resizable", "RestoreScreen", _
		"ShowLimits", "ShowValue", "StackingOrder", "SweepAngle", "SystemMenu", "SystemMenuCount", "SystemMenuEvent", "TickLength", _
		"TickLocation", "TickPen", "Title", "UserData", "Value", "ValueBackground", "ValuePen", "Version", "Visible", "Width", _
		"X", "Y", "Location", "Size"}
	Public ReadOnly Property PropertyNames() As String() Implements WidgetControl.IWidget.PropertyNames
		Get
			Return VisibleProperties
		End Get
	End Property

	''' <summary>
	''' Copies the allowed names into a list, then builds a new collection holding each descriptor
	''' from pdc whose name is in that list. The result keeps the order of pdc, not the order of
	''' VisibleProperties. Allowed names that have no matching descriptor are simply left out.
	''' </summary>
	Private Shadows Function FilterProperties(ByVal pdc As PropertyDescriptorCollection) As PropertyDescriptorCollection
		Dim names As New List(Of String)
		For Each member As String In VisibleProperties
			names.Add(member)
		Next
		Dim myPDC As New PropertyDescriptorCollection(New PropertyDescriptor() {})
		For Each myPD As PropertyDescriptor In pdc
			If names.Contains(myPD.Name) Then
				myPDC.Add(myPD)
			End If
		Next
		Return myPDC
	End Function

#Region "ICustomTypeDescriptor methods"
	''' <summary>
	''' Each descriptor method passes True as the last argument so that TypeDescriptor uses plain
	''' reflection instead of calling back into this ICustomTypeDescriptor. Without it, a call such
	''' as GetProperties would end up calling itself.
	''' </summary>
	Public Shadows Function GetAttributes() As System.ComponentModel.AttributeCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetAttributes
		Return TypeDescriptor.GetAttributes(Me, True)
	End Function
	Public Shadows Function GetClassName() As String Implements System.ComponentModel.ICustomTypeDescriptor.GetClassName
		Return TypeDescriptor.GetClassName(Me, True)
	End Function
	Public Shadows Function GetComponentName() As String Implements System.ComponentModel.ICustomTypeDescriptor.GetComponentName
		Return TypeDescriptor.GetComponentName(Me, True)
	End Function
	Public Shadows Function GetConverter() As System.ComponentModel.TypeConverter Implements System.ComponentModel.ICustomTypeDescriptor.GetConverter
		Return TypeDescriptor.GetConverter(Me, True)
	End Function
	Public Shadows Function GetDefaultEvent() As System.ComponentModel.EventDescriptor Implements System.ComponentModel.ICustomTypeDescriptor.GetDefaultEvent
		Return TypeDescriptor.GetDefaultEvent(Me, True)
	End Function
	Public Shadows Function GetDefaultProperty() As System.ComponentModel.PropertyDescriptor Implements System.ComponentModel.ICustomTypeDescriptor.GetDefaultProperty
		Return TypeDescriptor.GetDefaultProperty(Me, True)
	End Function
	Public Shadows Function GetEditor(ByVal editorBaseType As System.Type) As Object Implements System.ComponentModel.ICustomTypeDescriptor.GetEditor
		Return TypeDescriptor.GetEditor(Me, editorBaseType, True)
	End Function
	Public Overloads Function GetEvents(ByVal attributes() As System.Attribute) As System.ComponentModel.EventDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetEvents
		Return TypeDescriptor.GetEvents(Me, attributes, True)
	End Function
	Public Overloads Function GetEvents() As System.ComponentModel.EventDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetEvents
		Return TypeDescriptor.GetEvents(Me, True)
	End Function
	Public Overloads Function GetProperties(ByVal attributes() As System.Attribute) As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties
		' Only the property lists are filtered. Attributes, events, converters and editors come
		' back unchanged from the default description.
		Return FilterProperties(TypeDescriptor.GetProperties(Me, attributes, True))
	End Function
	Public Overloads Function GetProperties() As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties
		Return FilterProperties(TypeDescriptor.GetProperties(Me, True))
	End Function
	''' <summary>
	''' Every descriptor is applied to this instance, including those inherited from UserControl.
	''' </summary>
	Public Function GetPropertyOwner(ByVal pd As System.ComponentModel.PropertyDescriptor) As Object Implements System.ComponentModel.ICustomTypeDescriptor.GetPropertyOwner
		Return Me
	End Function
#End Region

	''' <summary>
	''' Maps to BackColor, which OnPaint uses to fill the whole client area before anything else is
	''' drawn.
	''' </summary>
	Public Shadows Property Background() As System.Drawing.Color Implements WidgetControl.IGenericAttributes.Background
		Get
			Return Me.BackColor
		End Get
		Set(ByVal Value As System.Drawing.Color)
			Me.BackColor = Value
		End Set
	End Property

	''' <summary>
	''' Read by OnPaint to outline the inner rectangle, and by DrawMeter to outline the display
	''' rectangle.
	''' </summary>
	Private m_border As Boolean
	Public Property Border() As Boolean Implements WidgetControl.IGenericAttributes.Border
		Get
			Return Me.m_border
		End Get
		Set(ByVal Value As Boolean)
			Me.m_border = Value
		End Set
	End Property
	''' <summary>
	''' The getter reports whether the control itself has focus. The setter acts on the containing
	''' form instead. A ContainedForm receives the value, True or False, through ApplicationFocus.
	''' Any other form is focused only when the value is True. False on a plain form, or any value
	''' with no form at all, does nothing.
	''' </summary>
	Public Shadows Property Focus() As Boolean Implements WidgetControl.IGenericAttributes.Focus
		Get
			Return Me.Focused
		End Get
		Set(ByVal Value As Boolean)
			Dim myContainedForm As WidgetControl.ContainedForm = TryCast(Me.ImmediateParentForm, WidgetControl.ContainedForm)

			If myContainedForm IsNot Nothing Then
				myContainedForm.ApplicationFocus = Value
			ElseIf Value = True AndAlso Me.ImmediateParentForm IsNot Nothing Then
				Me.ImmediateParentForm.Focus()
			Else
				'nop
			End If
		End Set
	End Property

	''' <summary>
	''' FindForm returns Nothing while the control is not placed on a form, so callers must check
	''' before using the result.
	''' </summary>
	Private ReadOnly Property ImmediateParentForm() As Form
		Get
			Return Me.FindForm()
		End Get
	End Property

	''' <summary>
	''' Shadows Control.Height, so reads and writes go through the library's dialog geometry instead
	''' of the control's own size.
	''' </summary>
	Public Shadows Property Height() As Integer Implements WidgetControl.IGenericAttributes.Height
		Get
			Return WidgetControl.WidgetSharedLibrary.DialogHeight(Me)
		End Get
		Set(ByVal Value As Integer)
			WidgetControl.WidgetSharedLibrary.DialogHeight(Me) = Value
		End Set
	End Property

	Private m_helpFile As String
	Public Property HelpFile() As String Implements WidgetControl.IGenericAttributes.HelpFile
		Get
			Return Me.m_helpFile
		End Get
		Set(ByVal Value As String)
			Me.m_helpFile = Value
		End Set
	End Property
	Private m_helpTopic As String
	Public Property HelpTopic() As String Implements WidgetControl.IGenericAttributes.HelpTopic
		Get
			Return Me.m_helpTopic
		End Get
		Set(ByVal Value As String)
			Me.m_helpTopic = Value
		End Set
	End Property
	''' <summary>
	''' Normally the control's client height. When the library reports a level-0 widget, the
	''' containing form's client height is used instead, which requires the control to be on a form.
	''' InsideWidth below applies the same rule to widths.
	''' </summary>
	Public ReadOnly Property InsideHeight() As Integer Implements WidgetControl.IGenericAttributes.InsideHeight
		Get
			Dim height As Integer = Me.ClientSize.Height
			If WidgetControl.WidgetSharedLibrary.IsLevel0Widget(Me) Then height = Me.ImmediateParentForm.ClientSize.Height
			Return height
		End Get
	End Property
	Public ReadOnly Property InsideWidth() As Integer Implements WidgetControl.IGenericAttributes.InsideWidth
		Get
			Dim width As Integer = Me.ClientSize.Width
			If WidgetControl.WidgetSharedLibrary.IsLevel0Widget(Me) Then width = Me.ImmediateParentForm.ClientSize.Width
			Return width
		End Get
	End Property
	''' <summary>
	''' Always reports False, and any value that is set is discarded.
	''' </summary>
	Public Property RestoreScreen() As Boolean Implements WidgetControl.IGenericAttributes.RestoreScreen
		Get
			Return False
		End Get
		Set(ByVal Value As Boolean)
		End Set
	End Property
	''' <summary>
	''' The position in the parent's Controls collection. In Windows Forms, index 0 is frontmost in
	''' the z-order, so setting 0 brings the meter in front of its siblings. With no parent the
	''' getter reaches End Get and returns 0, and the setter does nothing.
	''' </summary>
	Public Shadows Property StackingOrder() As Integer Implements WidgetControl.IGenericAttributes.StackingOrder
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

	Private m_userData As String
	Public Property UserData() As String Implements WidgetControl.IGenericAttributes.UserData
		Get
			Return Me.m_userData
		End Get
		Set(ByVal Value As String)
			Me.m_userData = Value
		End Set
	End Property

	Private Const m_Version As String = "10.0"
	Public ReadOnly Property Version() As String Implements WidgetControl.IGenericAttributes.Version
		Get
			Return m_Version
		End Get
	End Property

	''' <summary>
	''' Reads come straight from the base control, while writes go through
	''' WidgetSharedLibrary.Visible with this control instead of setting the base property directly.
	''' </summary>
	Public Shadows Property Visible() As Boolean Implements WidgetControl.IGenericAttributes.Visible
		Get
			Return MyBase.Visible
		End Get
		Set(ByVal Value As Boolean)
			WidgetControl.WidgetSharedLibrary.Visible(Me) = Value
		End Set
	End Property
	''' <summary>
	''' Width, X and Y, like Height above, shadow Control's own members and read and write through
	''' the library's dialog geometry accessors.
	''' </summary>
	Public Shadows Property Width() As Integer Implements WidgetControl.IGenericAttributes.Width
		Get
			Return WidgetControl.WidgetSharedLibrary.DialogWidth(Me)
		End Get
		Set(ByVal Value As Integer)
			WidgetControl.WidgetSharedLibrary.DialogWidth(Me) = Value
		End Set
	End Property
	Public Shadows Property X() As Integer Implements WidgetControl.IGenericAttributes.X
		Get
			Return WidgetControl.WidgetSharedLibrary.DialogX(Me)
		End Get
		Set(ByVal Value As Integer)
			WidgetControl.WidgetSharedLibrary.DialogX(Me) = Value
		End Set
	End Property
	Public Shadows Property Y() As Integer Implements WidgetControl.IGenericAttributes.Y
		Get
			Return WidgetControl.WidgetSharedLibrary.DialogY(Me)
		End Get
		Set(ByVal Value As Integer)
			WidgetControl.WidgetSharedLibrary.DialogY(Me) = Value
		End Set
	End Property
	''' <summary>
	''' The window-style flags Maximizable, Minimizable, Movable and Resizable are stored and read
	''' only through WidgetSharedLibrary, keyed by this control.
	''' </summary>
	Public Property Maximizable() As Boolean Implements WidgetControl.IDialogAttributes.Maximizable
		Get
			Return WidgetControl.WidgetSharedLibrary.Maximizable(Me)
		End Get
		Set(ByVal Value As Boolean)
			WidgetControl.WidgetSharedLibrary.Maximizable(Me) = Value
		End Set
	End Property
	Public Property Minimizable() As Boolean Implements WidgetControl.IDialogAttributes.Minimizable
		Get
			Return WidgetControl.WidgetSharedLibrary.Minimizable(Me)
		End Get
		Set(ByVal Value As Boolean)
			WidgetControl.WidgetSharedLibrary.Minimizable(Me) = Value
		End Set
	End Property
	Public Property Movable() As Boolean Implements WidgetControl.IDialogAttributes.Movable
		Get
			Return WidgetControl.WidgetSharedLibrary.Movable(Me)
		End Get
		Set(ByVal Value As Boolean)
			WidgetControl.WidgetSharedLibrary.Movable(Me) = Value
		End Set
	End Property
	Public Property Resizable() As Boolean Implements WidgetControl.IDialogAttributes.Resizable
		Get
			Return WidgetControl.WidgetSharedLibrary.Resizable(Me)
		End Get
		Set(ByVal Value As Boolean)
			WidgetControl.WidgetSharedLibrary.Resizable(Me) = Value
		End Set
	End Property
	''' <summary>
	''' The full system-menu list lives in the library. S_SYS_MENU and A_SYS_MENU below are two
	''' views of this same list.
	''' </summary>
	Public Property SystemMenu() As String() Implements WidgetControl.IDialogAttributes.SystemMenu
		Get
			Return WidgetControl.WidgetSharedLibrary.SystemMenu(Me)
		End Get
		Set(ByVal Value As String())
			WidgetControl.WidgetSharedLibrary.SystemMenu(Me) = Value
		End Set
	End Property

	''' <summary>
	''' The getter returns the first menu entry, or an empty string when the list is empty. The
	''' setter replaces the whole list with a single entry, so setting "c" on a menu of {"a","b"}
	''' leaves {"c"}.
	''' </summary>
	Public Property S_SYS_MENU() As String Implements WidgetControl.IDialogAttributes.S_SYS_MENU
		Get
			If SystemMenu.Length = 0 Then Return String.Empty
			Return SystemMenu(0)
		End Get
		Set(ByVal Value As String)
			Dim myList As New List(Of String)
			myList.Add(Value)
			SystemMenu = myList.ToArray()
		End Set
	End Property

	''' <summary>
	''' A plain alias for SystemMenu in both directions.
	''' </summary>
	Public Property A_SYS_MENU() As String() Implements WidgetControl.IDialogAttributes.A_SYS_MENU
		Get
			Return SystemMenu
		End Get
		Set(ByVal Value As String())
			SystemMenu = Value
		End Set
	End Property

	Public ReadOnly Property SystemMenuCount() As Integer Implements WidgetControl.IDialogAttributes.SystemMenuCount
		Get
			Return WidgetControl.WidgetSharedLibrary.SystemMenuCount(Me)
		End Get
	End Property
	Public ReadOnly Property SystemMenuEvent() As Integer Implements WidgetControl.IDialogAttributes.SystemMenuEvent
		Get
			Return WidgetControl.WidgetSharedLibrary.SystemMenuEvent(Me)
		End Get
	End Property
	''' <summary>
	''' Shadows the control's Text-style title with the library's dialog title for this widget.
	''' </summary>
	Public Shadows Property Title() As String Implements WidgetControl.IDialogAttributes.Title
		Get
			Return WidgetControl.WidgetSharedLibrary.DialogTitle(Me)
		End Get
		Set(ByVal Value As String)
			WidgetControl.WidgetSharedLibrary.DialogTitle(Me) = Value
		End Set
	End Property
	''' <summary>
	''' DrawMeter treats Up and Vertical the same way, and Right and Horizontal the same way. Down
	''' and Left each have their own branch. Up is the first member, so it is the default
	''' orientation for a new meter.
	''' </summary>
	Public Enum MeterOrientation
		Up
		Vertical
		Down
		Left
		Horizontal
		Right
	End Enum
	''' <summary>
	''' Sets where a tick sits relative to the arc radius r for tick length L. Inside spans r−L to
	''' r, Outside spans r to r+L, and Center spans r−L/2 to r+L/2. Inside is the default.
	''' </summary>
	Public Enum MeterTickLocation
		Inside
		Outside
		Center
	End Enum
	''' <summary>
	''' Chooses what RaiseAlarm does: Beep sounds the system beep and Event logs an ALARM event.
	''' Beep is the default.
	''' </summary>
	Public Enum MeterAlarmType
		Beep
		[Event]
	End Enum

	''' <summary>
	''' Sets the default title, then the size, through the library-backed Width and Height, giving a
	''' 220 by 180 meter.
	''' </summary>
	Public Sub Initialize() Implements WidgetControl.IWidget.Initialize
		Me.Title = "Meter"
		Me.Width = 220
		Me.Height = 180
	End Sub

	''' <summary>
	''' MeterPadding is the pixel gap between the boxes, the meter and the edges. Each text box is
	''' BoxHeightMultiplier times the font's text height, so a 16-pixel font gives boxes 24 pixels
	''' tall.
	''' </summary>
	Private Const MeterPadding As Integer = 4
	Const BoxHeightMultiplier As Double = 1.5
	''' <summary>
	''' The order is: background fill, limit boxes, value box, meter, meter outline, then the
	''' optional outer border. Later steps paint over earlier ones.
	''' </summary>
	Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
		Dim clientRect As Rectangle = Me.ClientRectangle
		' One pixel narrower and shorter than the client area. All box positions are measured from
		' it, and the optional outer border is drawn on it.
		Dim innerRect As Rectangle = New Rectangle(clientRect.X, clientRect.Y, Me.ClientRectangle.Width - 1, Me.ClientRectangle.Height - 1)
		Using backgroundBrush As New SolidBrush(Me.Background)
			e.Graphics.FillRectangle(backgroundBrush, Me.ClientRectangle)
		End Using
		' The font's text metrics supply tmHeight, which sets the box heights and the value box
		' offset below.
		Dim tm As WidgetControl.CustomDrawing.TEXTMETRIC = WidgetControl.CustomDrawing.GetFontTextMetrics(e.Graphics, Me.Font)
		' Box labels are drawn on one line, centred both ways, and cut at a word with an ellipsis
		' when they do not fit.
		Using format As StringFormat = New StringFormat(StringFormatFlags.NoWrap)
			format.LineAlignment = StringAlignment.Center
			format.Alignment = StringAlignment.Center
			format.Trimming = StringTrimming.EllipsisWord
			'Add in text boxes 
			Dim minLimitBox As Rectangle = Nothing
			' When ShowLimits is off, both limit boxes remain empty all-zero rectangles, so the
			' meter layout below adds nothing for them.
			Dim maxLimitBox As Rectangle = Nothing
			If ShowLimits Then
				' The minimum box fills the left half and the maximum box the rest. For a
				' 220-pixel inner width with tmHeight 16, the minimum box is at X 4 with width
				' 102, and the maximum box is at X 110 with width 216 − 110 = 106. Both are 24
				' pixels tall.
				minLimitBox = New Rectangle(innerRect.X + MeterPadding, innerRect.Y + MeterPadding, CInt(innerRect.Width / 2 - (MeterPadding * 2)), CInt(tm.tmHeight * BoxHeightMultiplier))
				maxLimitBox = New Rectangle(minLimitBox.Right + MeterPadding, innerRect.Y + MeterPadding, (innerRect.Width - MeterPadding) - (minLimitBox.Right + MeterPadding), CInt(tm.tmHeight * BoxHeightMultiplier))
				WidgetControl.CustomDrawing.RenderButton(e.Graphics, minLimitBox, LimitsBackground, ButtonState.Normal, True)
				WidgetControl.CustomDrawing.RenderButton(e.Graphics, maxLimitBox, LimitsBackground, ButtonState.Normal, True)
				Using br As SolidBrush = New SolidBrush(LimitsPen)
					' The labels show the string form of each NumberOrString, not a reformatted
					' number.
					e.Graphics.DrawString(Minimum.s, Me.Font, br, CType(minLimitBox, RectangleF), format)
					e.Graphics.DrawString(Maximum.s, Me.Font, br, CType(maxLimitBox, RectangleF), format)
				End Using
			End If

			Dim valueBox As Rectangle = Nothing
			If ShowValue Then
				' The value box sits near the bottom. For an inner height of 180 and tmHeight 16
				' its top is 180 − 4 − 20 − 3 = 153, and it is 24 tall and 212 wide.
				valueBox = New Rectangle(innerRect.X + MeterPadding, innerRect.Height - MeterPadding - (tm.tmHeight + MeterPadding) - 3, innerRect.Width - (MeterPadding * 2), CInt(tm.tmHeight * BoxHeightMultiplier))
				WidgetControl.CustomDrawing.RenderButton(e.Graphics, valueBox, ValueBackground, ButtonState.Normal, True)
				Using br As SolidBrush = New SolidBrush(ValuePen)
					e.Graphics.DrawString(Value.s, Me.Font, br, CType(valueBox, RectangleF), format)
				End Using
			End If

			Dim rMeter As Rectangle
			If ShowValue Then
				' The meter's top is below the limit boxes: 0 + 4 + 24 + 4 = 32 with limits shown,
				' or just 4 without them. With the value box shown, the height is 180 − 32 − 24 −
				' 8 = 116, so the meter ends at 148, above the value box at 153. Without the value
				' box, only one padding is taken off the bottom.
				rMeter = New Rectangle(innerRect.X + MeterPadding, innerRect.Y + minLimitBox.Y + minLimitBox.Height + MeterPadding, innerRect.Width - (MeterPadding * 2), innerRect.Height - (innerRect.Y + minLimitBox.Y + minLimitBox.Height + MeterPadding) - valueBox.Height - (MeterPadding * 2))
			Else
				rMeter = New Rectangle(innerRect.X + MeterPadding, innerRect.Y + minLimitBox.Y + minLimitBox.Height + MeterPadding, innerRect.Width - (MeterPadding * 2), innerRect.Height - (innerRect.Y + minLimitBox.Y + minLimitBox.Height + MeterPadding) - valueBox.Height - MeterPadding)
			End If

			' The outline is drawn after the meter so the meter's fill does not cover it.
			' DrawMeter restores the clip it sets, so this outline and the outer border are not
			' limited to the meter rectangle.
			DrawMeter(e.Graphics, rMeter)
			WidgetControl.CustomDrawing.RenderBorder(e.Graphics, rMeter, Color.Empty)

			If Me.m_border Then
				WidgetControl.CustomDrawing.RenderBorder(e.Graphics, innerRect, Color.Empty)
			End If
		End Using
	End Sub

	''' <summary>
	''' Maps the scale onto an arc fitted inside rect. It works out the arc's unit size from the
	''' sweep angle, scales it to pixels, places the centre for the orientation, and then draws the
	''' colour bands, end and limit ticks, and the needle. Angles follow GDI+ conventions: degrees
	''' measured clockwise from the positive X axis with Y pointing down, so 270 points straight up.
	''' </summary>
	Private Sub DrawMeter(ByVal g As Graphics, ByVal rect As Rectangle)
		Dim meterBounds As RectangleF
		Dim minLimit As Double
		Dim maxLimit As Double
		Dim lowBound As Double
		Dim highBound As Double
		Dim meterValue As Double

		' On a logarithmic scale all five values must be positive, and they are converted with
		' Log10. For example, a minimum of 1, a maximum of 1000 and a value of 10 become 0, 3 and
		' 1, so the needle sits a third of the way along. If any value is not positive, the error
		' is reported and all five stay 0. Then rateOfChange is 0, every position is 0, the whole
		' arc takes the high colour and the needle rests at the start.
		If m_logarithmic Then
			If m_minimum.n > 0 AndAlso m_maximum.n > 0 AndAlso m_lowLimit > 0 AndAlso m_highLimit > 0 AndAlso m_value.n > 0 Then
				minLimit = Math.Log10(m_minimum.n)
				maxLimit = Math.Log10(m_maximum.n)
				lowBound = Math.Log10(m_lowLimit)
				highBound = Math.Log10(m_highLimit)
				meterValue = Math.Log10(m_value.n)
			Else
				WidgetControl.WidgetManagement.Report_Error(WidgetControl.Errors.LogOfNonPositiveNumber)
			End If
		Else
			minLimit = m_minimum.n
			maxLimit = m_maximum.n
			lowBound = m_lowLimit
			highBound = m_highLimit
			meterValue = m_value.n
		End If

		' Pen widths come from ArcWidth and NeedleWidth, and ticks are always one pixel wide.
		' These pens and the brush are disposed after the Try block.
		Dim highArcPen As Pen = New Pen(Me.HighPen, ArcWidth)
		Dim middleArcPen As Pen = New Pen(Me.MiddlePen, ArcWidth)
		Dim lowArcPen As Pen = New Pen(Me.LowPen, ArcWidth)
		Dim tickLinePen As Pen = New Pen(Me.TickPen, 1)
		Dim needleLinePen As Pen = New Pen(Me.NeedlePen, NeedleWidth)
		Dim brush As Brush
		' Standard appearance fills the meter with a diagonal gradient running from 5% lighter to
		' 5% darker than MeterBackground. Any other appearance uses a solid fill.
		If Appearance = WidgetControl.Appearance.Standard Then
			brush = New Drawing2D.LinearGradientBrush(New Point(rect.X, rect.Y), New Point(rect.Right, rect.Bottom), ControlPaint.Light(MeterBackground, 0.05F), ControlPaint.Dark(MeterBackground, 0.05F))
			CType(brush, Drawing2D.LinearGradientBrush).GammaCorrection = True
		Else
			brush = New SolidBrush(MeterBackground)
		End If
		g.FillRectangle(brush, rect)

		' Drawn on the display rectangle before the clip is narrowed to rect, so this border is
		' not cut off by the meter area.
		If m_border Then
			WidgetControl.CustomDrawing.RenderBorder(g, New Rectangle(Me.DisplayRectangle.X, Me.DisplayRectangle.Y, Me.DisplayRectangle.Width - 1, Me.DisplayRectangle.Height - 1), Color.Empty)
		End If

		Dim meterScale As Integer = 0
		' The caller's clip is saved here and put back in Finally, so the narrowing to rect does
		' not affect the outlines OnPaint draws afterwards.
		Dim Clip As Region = g.Clip
		Try
			g.SetClip(rect)

			' A separate inner area inset 5 pixels at the left and top and 6 at the right and
			' bottom, used only for fitting the arc.
			Dim innerRect As Rectangle = New Rectangle(rect.X + 5, rect.Y + 5, rect.Width - 11, rect.Height - 11)

			'Determine the ideal size based upon the sweep angle.
			If Me.SweepAngle < 180 Then
				' Size of the visible part of a unit-radius circle, before any swap for the
				' sideways orientations. Below 180 degrees the width is the chord 2·sin(s/2) and
				' the height is (1 − cos(s/2))·1.1. A 90-degree sweep gives 1.414 by 0.322. Above
				' 180 the width is the full diameter 2 and the height is 1 + |cos(s/2)|, so 270
				' gives 1.707 and 360 gives 2.
				meterBounds.Width = CSng((Math.Cos(rad(90 - (Me.SweepAngle / 2))) * 2))
				meterBounds.Height = CSng(((1 - Math.Abs(Math.Sin(rad(90 - (Me.SweepAngle / 2))))) * 1.1))
			ElseIf Me.SweepAngle = 180 Then
				meterBounds.Width = 2
				meterBounds.Height = 1
			Else
				meterBounds.Width = 2
				meterBounds.Height = CSng(1 + Math.Abs(Math.Sin(rad(90 - (Me.SweepAngle / 2)))))
			End If

			'The meter is traditionally drawn in the normally orgination for 0 radians (left - right), so to accomodate the vertical orientations
			'we need to invert the width and height if the orentation is either up or down.
			If Me.Orientation = MeterOrientation.Right OrElse Me.Orientation = MeterOrientation.Horizontal OrElse Me.Orientation = MeterOrientation.Left Then
				' For Right, Horizontal and Left the arc opens sideways, so the unit width and height trade
				' places before scaling.
				Dim temp As Single = meterBounds.Width
				meterBounds.Width = meterBounds.Height
				meterBounds.Height = temp
			End If

			'Scale the metric to fit our region.
			Dim pixelsPerUnit As Double
			' The unit bounds are scaled by whichever side of innerRect limits first, so pixelsPerUnit
			' ends up as pixels per unit radius. Bounds of 2x1 in a 200x80 area give 2 < 2.5, so
			' the height limits it and pixelsPerUnit is 80.
			If meterBounds.Width / meterBounds.Height < innerRect.Width / innerRect.Height Then
				pixelsPerUnit = CSng(innerRect.Height / meterBounds.Height)
			Else
				pixelsPerUnit = CSng(innerRect.Width / meterBounds.Width)
			End If

			' meterBounds now holds pixels: 2 by 1 at 80 pixels per unit becomes 160 by 80. Its X
			' and Y are set next.
			meterBounds.Width *= CSng(pixelsPerUnit)
			meterBounds.Height *= CSng(pixelsPerUnit)

			'Set the meter (x,y) starting location.
			If Me.Orientation = MeterOrientation.Right OrElse Me.Orientation = MeterOrientation.Horizontal Then
				meterBounds.Y = CSng(innerRect.Y + innerRect.Height / 2 - (meterBounds.Height / 2))
				If Center Then
					meterBounds.X = CSng(innerRect.X + innerRect.Width / 2 - (meterBounds.Width / 2))
				Else
					meterBounds.X = CSng(innerRect.Right - meterBounds.Width - 5)
				End If
			ElseIf Me.Orientation = MeterOrientation.Left Then
				meterBounds.Y = CSng(innerRect.Y + innerRect.Height / 2 - (meterBounds.Height / 2))
				If Center Then
					meterBounds.X = CSng(innerRect.X + innerRect.Width / 2 - (meterBounds.Width / 2))
				Else
					meterBounds.X = innerRect.Left + 5
				End If
			ElseIf Me.Orientation = MeterOrientation.Down Then
				If Center Then
					meterBounds.Y = CSng(innerRect.Y + innerRect.Height / 2 - meterBounds.Height / 2)
				Else
					meterBounds.Y = CSng(innerRect.Bottom - meterBounds.Height - 5)
				End If
				meterBounds.X = CSng(innerRect.X + innerRect.Width / 2 - (meterBounds.Width / 2))
			Else
				If Center Then
					meterBounds.Y = CSng(innerRect.Y + innerRect.Height / 2 - meterBounds.Height / 2)
				Else
					meterBounds.Y = innerRect.Top + 5
				End If
				meterBounds.X = CSng(innerRect.X + innerRect.Width / 2 - (meterBounds.Width / 2))
			End If

			' The radius in whole pixels, used for the circle, the ticks and the needle.
			meterScale = CInt(pixelsPerUnit)

			Dim centerPoint As Point

			'Determine the radius of the meter and centerpoint sub vectors.
			'
			'the property page radius means, the diameter of the circle. or that is the length 
			'of the line from the 90 degree point to the 180 degree point.  
			'To rotate this line, you end up dealing with YValue and XValue.  To translate the 
			'line to the correct location on the screen you must add CLeft to XValue and bottom - CTop - Yvalue
			'you have to handle standing and left needles differently here
			Select Case Me.Orientation
				' For Up and Vertical the centre sits one radius below the top of the bounds. When
				' not centred, a centre above rect's bottom is moved down onto that bottom edge.
				' For example, a centre at Y 100 with a bottom at 148 moves by 48. The other
				' orientations apply the same shift toward rect's top, right or left edge.
				Case MeterOrientation.Up, MeterOrientation.Vertical
					centerPoint = New Point(CInt(meterBounds.X + (meterBounds.Width / 2)), CInt(meterBounds.Top + meterScale))
					'If top is selected, then move it up if it is needed.
					If Not Center Then
						If centerPoint.Y < rect.Bottom Then
							Dim delta As Integer = rect.Bottom - centerPoint.Y
							centerPoint.Y += delta
							meterBounds.Y += delta

						End If
					End If

				Case MeterOrientation.Down
					centerPoint = New Point(CInt(meterBounds.X + meterBounds.Width / 2), CInt(meterBounds.Bottom - meterScale))

					'If bottmo, then raise it up if needed.
					If Not Center Then
						If centerPoint.Y > rect.Top Then
							Dim delta As Integer = centerPoint.Y - rect.Top
							centerPoint.Y -= delta
							meterBounds.Y -= delta
						End If
					End If

				Case MeterOrientation.Left
					centerPoint = New Point(CInt(meterBounds.Left + meterScale), CInt(meterBounds.Y + meterBounds.Height / 2))

					'If left then move it left if needed.
					If Not Center Then
						If centerPoint.X < rect.Right Then
							Dim delta As Integer = rect.Right - centerPoint.X
							centerPoint.X += delta
							meterBounds.X += delta
						End If
					End If

				Case MeterOrientation.Right, MeterOrientation.Horizontal
					centerPoint = New Point(CInt(meterBounds.Right - meterScale), CInt(meterBounds.Y + meterBounds.Height / 2))

					'If right, then move it right if needed.
					If Not Center Then
						If centerPoint.X > rect.Left Then
							Dim delta As Integer = centerPoint.X - rect.Left
							centerPoint.X -= delta
							meterBounds.X -= delta
						End If
					End If
			End Select

			' A square of side twice the radius around the centre, passed to DrawArc as the
			' circle's bounds. A centre of (110,148) with radius 80 gives (30,68,160,160).
			Dim r As Rectangle = New Rectangle(centerPoint.X - meterScale, centerPoint.Y - meterScale, meterScale * 2, meterScale * 2)

			' Smoothing is switched on after the background fill, so only the arcs, ticks and
			' needle are anti-aliased.
			g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
			'Determine the starting location of the meter.
			Dim startAngle As Integer
			' startAngle centres the sweep on the orientation's direction. For example, Up with
			' 180 degrees starts at 180, which is left. The increasing orientations, Right,
			' Horizontal and Down, measure positions backward from startAngle + sweep. This makes
			' Up and Down read from left to right, and Left and Right read from bottom to top.
			Dim increasing As Boolean = False
			If Me.Orientation = MeterOrientation.Vertical OrElse Me.Orientation = MeterOrientation.Up Then
				startAngle = 270 - CInt(Me.SweepAngle / 2)
			ElseIf Me.Orientation = MeterOrientation.Right OrElse Me.Orientation = MeterOrientation.Horizontal Then
				startAngle = 0 - CInt(Me.SweepAngle / 2)
				increasing = True
			ElseIf Me.Orientation = MeterOrientation.Down Then
				startAngle = 90 - CInt(Me.SweepAngle / 2)
				increasing = True
			ElseIf Me.Orientation = MeterOrientation.Left Then
				startAngle = 180 - CInt(Me.SweepAngle / 2)
			End If

			'We now setup the sweepAngle and the arc limits.
			Dim rateOfChange As Double
			' rateOfChange is degrees per unit of the scale (maxLimit − minLimit, which are the
			' logarithms on a logarithmic scale). For a 180-degree sweep over 0 to 100 it is 1.8.
			' When the maximum does not exceed the minimum it is 0, and every position collapses
			' onto the start.
			If maxLimit > minLimit Then
				rateOfChange = Me.SweepAngle / (maxLimit - minLimit)
			Else
				rateOfChange = 0.0
			End If

			' Positions are degrees from the start of the scale, rounded by CInt. On 0 to 100 over
			' 180 degrees, limits of 30 and 80 and a value of 50 give 54, 144 and 90. Only
			' posValue is clamped to the range 0 to sweep, so a value of 150 (position 270) pins
			' to 180. The limit positions are left unclamped and are handled by the comparisons
			' below.
			Dim posLow As Integer = CInt((lowBound - minLimit) * rateOfChange)
			Dim posHigh As Integer = CInt((highBound - minLimit) * rateOfChange)
			Dim posValue As Integer = CInt((meterValue - minLimit) * rateOfChange)
			If posValue < 0 Then
				posValue = 0
			ElseIf posValue > Me.SweepAngle Then
				posValue = Me.SweepAngle
			End If

			'We now draw the value and range arcs.
			If increasing Then
				' The far end of the sweep. The increasing orientations draw each band backward
				' from here, using negative sweep angles.
				Dim angle As Integer = startAngle + Me.SweepAngle
				If posLow > 0 Then
					If posLow < Me.SweepAngle Then
						g.DrawArc(lowArcPen, r, angle, -posLow)
						If posHigh < Me.SweepAngle Then
							g.DrawArc(middleArcPen, r, angle - posLow, -(posHigh - posLow))
							g.DrawArc(highArcPen, r, angle - posHigh, -(Me.SweepAngle - posHigh))
						Else
							g.DrawArc(middleArcPen, r, angle - posLow, -(Me.SweepAngle - posLow))
						End If
					Else
						g.DrawArc(lowArcPen, r, angle, -Me.SweepAngle)
					End If
				Else
					If posHigh < Me.SweepAngle Then
						If posHigh > 0 Then
							g.DrawArc(middleArcPen, r, angle, -posHigh)
							g.DrawArc(highArcPen, r, angle - posHigh, -(Me.SweepAngle - posHigh))
						Else
							g.DrawArc(highArcPen, r, angle, -Me.SweepAngle)
						End If
					Else
						g.DrawArc(middleArcPen, r, angle, -Me.SweepAngle)
					End If
				End If
			Else
				' Mirrors the branch above with positive sweep angles measured forward from
				' startAngle.
				If posLow > 0 Then
					If posLow < Me.SweepAngle Then
						g.DrawArc(lowArcPen, r, startAngle, posLow)
						If posHigh < Me.SweepAngle Then
							g.DrawArc(middleArcPen, r, startAngle + posLow, posHigh - posLow)
							g.DrawArc(highArcPen, r, startAngle + posHigh, Me.SweepAngle - posHigh)
						Else
							g.DrawArc(middleArcPen, r, startAngle + posLow, Me.SweepAngle - posLow)
						End If
					Else
						g.DrawArc(lowArcPen, r, startAngle, Me.SweepAngle)
					End If
				Else
					If posHigh < Me.SweepAngle Then
						If posHigh > 0 Then
							g.DrawArc(middleArcPen, r, startAngle, posHigh)
							g.DrawArc(highArcPen, r, startAngle + posHigh, Me.SweepAngle - posHigh)
						Else
							g.DrawArc(highArcPen, r, startAngle, Me.SweepAngle)
						End If
					Else
						g.DrawArc(middleArcPen, r, startAngle, Me.SweepAngle)
					End If
				End If
			End If

			'Sets up the "initial" tick mark line.
			Dim tickDrawX As Point
			Dim tickDrawY As Point
			' Each tick is a line between two points on the same angle at different distances from
			' the centre. With a radius of 80 and a length of 10: Center spans 75 to 85, Inside
			' spans 70 to 80 and Outside spans 80 to 90. For an odd length of 5, CInt(2.5) rounds
			' to 2, so Center spans 78 to 82.
			If m_tickLocation = MeterTickLocation.Center Then
				tickDrawX = WidgetControl.CustomDrawing.VectorToPoint(startAngle, meterScale - CInt(m_tickLength / 2), centerPoint)
				tickDrawY = WidgetControl.CustomDrawing.VectorToPoint(startAngle, meterScale + CInt(m_tickLength / 2), centerPoint)
			ElseIf m_tickLocation = MeterTickLocation.Inside Then
				tickDrawX = WidgetControl.CustomDrawing.VectorToPoint(startAngle, meterScale - m_tickLength, centerPoint)
				tickDrawY = WidgetControl.CustomDrawing.VectorToPoint(startAngle, meterScale, centerPoint)
			Else
				tickDrawX = WidgetControl.CustomDrawing.VectorToPoint(startAngle, meterScale, centerPoint)
				tickDrawY = WidgetControl.CustomDrawing.VectorToPoint(startAngle, meterScale + m_tickLength, centerPoint)
			End If

			' A tick always marks the start of the arc. The next one marks the far end at
			' startAngle + sweep.
			g.DrawLine(tickLinePen, tickDrawX, tickDrawY)

			'Sets up the "final" tick mark line.
			If m_tickLocation = MeterTickLocation.Center Then
				tickDrawX = WidgetControl.CustomDrawing.VectorToPoint((startAngle + Me.SweepAngle), meterScale - CInt(m_tickLength / 2), centerPoint)
				tickDrawY = WidgetControl.CustomDrawing.VectorToPoint((startAngle + Me.SweepAngle), meterScale + CInt(m_tickLength / 2), centerPoint)
			ElseIf m_tickLocation = MeterTickLocation.Inside Then
				tickDrawX = WidgetControl.CustomDrawing.VectorToPoint((startAngle + Me.SweepAngle), meterScale - m_tickLength, centerPoint)
				tickDrawY = WidgetControl.CustomDrawing.VectorToPoint((startAngle + Me.SweepAngle), meterScale, centerPoint)
			Else
				tickDrawX = WidgetControl.CustomDrawing.VectorToPoint((startAngle + Me.SweepAngle), meterScale, centerPoint)
				tickDrawY = WidgetControl.CustomDrawing.VectorToPoint((startAngle + Me.SweepAngle), meterScale + m_tickLength, centerPoint)
			End If

			g.DrawLine(tickLinePen, tickDrawX, tickDrawY)

			' Limit ticks are drawn only when a limit lies strictly inside the sweep. A limit at
			' or beyond either end gets no extra tick, because the end ticks already mark those
			' points. The angles follow the same direction rules as the band arcs.
			If increasing Then
				Dim angle As Integer = startAngle + Me.SweepAngle

				If posLow > 0 AndAlso posLow < Me.SweepAngle Then
					If m_tickLocation = MeterTickLocation.Center Then
						tickDrawX = WidgetControl.CustomDrawing.VectorToPoint((angle - posLow), meterScale - CInt(m_tickLength / 2), centerPoint)
						tickDrawY = WidgetControl.CustomDrawing.VectorToPoint((angle - posLow), meterScale + CInt(m_tickLength / 2), centerPoint)
					ElseIf m_tickLocation = MeterTickLocation.Inside Then
						tickDrawX = WidgetControl.CustomDrawing.VectorToPoint((angle - posLow), meterScale - m_tickLength, centerPoint)
						tickDrawY = WidgetControl.CustomDrawing.VectorToPoint((angle - posLow), meterScale, centerPoint)
					Else
						tickDrawX = WidgetControl.CustomDrawing.VectorToPoint((angle - posLow), meterScale, centerPoint)
						tickDrawY = WidgetControl.CustomDrawing.VectorToPoint((angle - posLow), meterScale + m_tickLength, centerPoint)
					End If

					g.DrawLine(tickLinePen, tickDrawX, tickDrawY)
				End If
				If posHigh > 0 AndAlso posHigh < Me.SweepAngle Then
					If m_tickLocation = MeterTickLocation.Center Then
						tickDrawX = WidgetControl.CustomDrawing.VectorToPoint((angle - posHigh), meterScale - CInt(m_tickLength / 2), centerPoint)
						tickDrawY = WidgetControl.CustomDrawing.VectorToPoint((angle - posHigh), meterScale + CInt(m_tickLength / 2), centerPoint)
					ElseIf m_tickLocation = MeterTickLocation.Inside Then
						tickDrawX = WidgetControl.CustomDrawing.VectorToPoint((angle - posHigh), meterScale - m_tickLength, centerPoint)
						tickDrawY = WidgetControl.CustomDrawing.VectorToPoint((angle - posHigh), meterScale, centerPoint)
					Else
						tickDrawX = WidgetControl.CustomDrawing.VectorToPoint((angle - posHigh), meterScale, centerPoint)
						tickDrawY = WidgetControl.CustomDrawing.VectorToPoint((angle - posHigh), meterScale + m_tickLength, centerPoint)
					End If

					g.DrawLine(tickLinePen, tickDrawX, tickDrawY)
				End If
			Else
				If posLow > 0 AndAlso posLow < Me.SweepAngle Then
					If m_tickLocation = MeterTickLocation.Center Then
						tickDrawX = WidgetControl.CustomDrawing.VectorToPoint((startAngle + posLow), meterScale - CInt(m_tickLength / 2), centerPoint)
						tickDrawY = WidgetControl.CustomDrawing.VectorToPoint((startAngle + posLow), meterScale + CInt(m_tickLength / 2), centerPoint)
					ElseIf m_tickLocation = MeterTickLocation.Inside Then
						tickDrawX = WidgetControl.CustomDrawing.VectorToPoint((startAngle + posLow), meterScale - m_tickLength, centerPoint)
						tickDrawY = WidgetControl.CustomDrawing.VectorToPoint((startAngle + posLow), meterScale, centerPoint)
					Else
						tickDrawX = WidgetControl.CustomDrawing.VectorToPoint((startAngle + posLow), meterScale, centerPoint)
						tickDrawY = WidgetControl.CustomDrawing.VectorToPoint((startAngle + posLow), meterScale + m_tickLength, centerPoint)
					End If
					g.DrawLine(tickLinePen, tickDrawX, tickDrawY)
				End If

				If posHigh > 0 AndAlso posHigh < Me.SweepAngle Then
					If m_tickLocation = MeterTickLocation.Center Then
						tickDrawX = WidgetControl.CustomDrawing.VectorToPoint((startAngle + posHigh), meterScale - CInt(m_tickLength / 2), centerPoint)
						tickDrawY = WidgetControl.CustomDrawing.VectorToPoint((startAngle + posHigh), meterScale + CInt(m_tickLength / 2), centerPoint)
					ElseIf m_tickLocation = MeterTickLocation.Inside Then
						tickDrawX = WidgetControl.CustomDrawing.VectorToPoint((startAngle + posHigh), meterScale - m_tickLength, centerPoint)
						tickDrawY = WidgetControl.CustomDrawing.VectorToPoint((startAngle + posHigh), meterScale, centerPoint)
					Else
						tickDrawX = WidgetControl.CustomDrawing.VectorToPoint((startAngle + posHigh), meterScale, centerPoint)
						tickDrawY = WidgetControl.CustomDrawing.VectorToPoint((startAngle + posHigh), meterScale + m_tickLength, centerPoint)
					End If
					g.DrawLine(tickLinePen, tickDrawX, tickDrawY)
				End If
			End If


			' The needle tip sits 5 pixels inside the radius, at the value's angle. For Up with
			' 180 degrees and posValue 90, the angle is 270, so the tip is 75 pixels straight
			' above the centre.
			If increasing Then
				tickDrawX = WidgetControl.CustomDrawing.VectorToPoint((startAngle + Me.SweepAngle) - posValue, meterScale - 5, centerPoint)
			Else
				tickDrawX = WidgetControl.CustomDrawing.VectorToPoint(startAngle + posValue, meterScale - 5, centerPoint)
			End If

			'or it can be startangle and sweep angle reversed just like, startangle +posValue. and that is what it is now....
			g.DrawLine(needleLinePen, centerPoint, tickDrawX)
		Catch ex As Exception
			'Ignore cases where started/completed arguments where zero.
		Finally
			' Every exception is caught above, so any drawing failure leaves a partly drawn meter.
			' The clip is always restored, and the disposals after the Try block always run.
			g.Clip = Clip
		End Try
		highArcPen.Dispose()
		middleArcPen.Dispose()
		lowArcPen.Dispose()
		tickLinePen.Dispose()
		needleLinePen.Dispose()
		brush.Dispose()
	End Sub

	''' <summary>
	''' Converts degrees to radians, so 180 becomes π.
	''' </summary>
	Private Shared Function rad(ByVal angle As Double) As Double
		Return angle / 180 * Math.PI
	End Function
	''' <summary>
	''' GetXValue and GetYValue give the rounded cosine and sine parts of a vector. For 60 degrees
	''' with length 10 they return 5 and 9, since 8.66 rounds up.
	''' </summary>
	Private Shared Function GetXValue(ByVal angle As Integer, ByVal length As Integer) As Integer
		Return CInt(Math.Cos(rad(angle)) * length)
	End Function
	Private Shared Function GetYValue(ByVal angle As Integer, ByVal length As Integer) As Integer
		Return CInt(Math.Sin(rad(angle)) * length)
	End Function

	Private m_appearance As WidgetControl.Appearance
	''' <summary>
	''' The setter only stores the value without calling Invalidate, so a change shows up on the
	''' next repaint.
	''' </summary>
	<CategoryAttribute("Appearance")> Public Property Appearance() As WidgetControl.Appearance
		Get
			Return Me.m_appearance
		End Get
		Set(ByVal value As WidgetControl.Appearance)
			Me.m_appearance = value

		End Set
	End Property

	Private m_AlarmRanges As String
	<CategoryAttribute("Data")> Public Property AlarmRanges() As String
		Get
			Return Me.m_AlarmRanges
		End Get
		Set(ByVal value As String)
			' The text is split on spaces and commas, and empty pieces from repeated separators
			' are skipped. "High, low" passes. Each other token reports InvalidValue, but the
			' whole text is stored anyway, so CheckAlarms still searches it.
			For Each element As String In value.Split(New Char() {" "c, ","c})
				If Not String.IsNullOrEmpty(element) AndAlso element.ToLower <> "high" AndAlso element.ToLower <> "low" AndAlso element.ToLower <> "middle" Then
					WidgetControl.WidgetManagement.Report_Error(WidgetControl.Errors.InvalidValue)
				Else
					'nop
				End If
			Next
			Me.m_AlarmRanges = value
		End Set
	End Property

	Private m_meterAlarmType As MeterAlarmType
	<CategoryAttribute("Behavior")> Public Property AlarmType() As MeterAlarmType
		Get
			Return Me.m_meterAlarmType
		End Get
		Set(ByVal Value As MeterAlarmType)
			Me.m_meterAlarmType = Value
		End Set
	End Property

	''' <summary>
	''' Used as the arc pen width. Values outside 0 to 10 report ValueOutOfRange and keep the
	''' current width.
	''' </summary>
	Private m_arcWidth As Integer = 6
	<CategoryAttribute("Appearance")> Public Property ArcWidth() As Integer
		Get
			Return Me.m_arcWidth
		End Get
		Set(ByVal Value As Integer)
			If Value < 0 Or Value > 10 Then
				WidgetControl.WidgetManagement.Report_Error(WidgetControl.Errors.ValueOutOfRange)
			Else
				Me.m_arcWidth = Value
				Me.Invalidate()
			End If
		End Set
	End Property

	Private m_autoScale As Boolean
	<CategoryAttribute("Behavior")> Public Property AutoScale() As Boolean
		Get
			Return Me.m_autoScale
		End Get
		Set(ByVal Value As Boolean)
			Me.m_autoScale = Value
			'legacy property for VAX compatibility, don't think we will use.
		End Set
	End Property

	''' <summary>
	''' Chooses between centring the arc and pushing it to an edge in DrawMeter. When set, the
	''' centre-point shift toward rect's edge is skipped.
	''' </summary>
	Private m_center As Boolean
	<CategoryAttribute("Appearance")> Public Property Center() As Boolean
		Get
			Return Me.m_center
		End Get
		Set(ByVal Value As Boolean)
			Me.m_center = Value
			Me.Invalidate()
		End Set
	End Property
	''' <summary>
	''' The close-box flag is held by WidgetSharedLibrary, like the other window-style flags.
	''' </summary>
	<CategoryAttribute("WindowStyle")> Public Property Closeable() As Boolean
		Get
			Return WidgetControl.WidgetSharedLibrary.Closable(Me)
		End Get
		Set(ByVal value As Boolean)
			WidgetControl.WidgetSharedLibrary.Closable(Me) = value
		End Set
	End Property

	''' <summary>
	''' The native font handle from WidgetCreateFont is kept so the FONTS getter can rebuild the
	''' specification. The getter therefore reflects the last font set through FONTS, not changes
	''' made directly to Font.
	''' </summary>
	Private m_hFont As IntPtr
	Public Property FONTS() As String
		Get
			Dim s As String = WidgetControl.WidgetManagement.WidgetGetFontSpec(m_hFont)
			Return s
		End Get
		Set(ByVal Value As String)
			Dim hFont As IntPtr
			Dim newFont As Font = WidgetControl.WidgetManagement.WidgetCreateFont(Value, hFont)
			Me.Font = newFont
			Me.m_hFont = hFont
		End Set
	End Property
	''' <summary>
	''' No ordering is enforced between HighLimit, LowLimit, Minimum and Maximum, and logarithmic
	''' positivity is checked only when DrawMeter runs. The band and tick branches in DrawMeter
	''' handle limits in any order.
	''' </summary>
	Private m_highLimit As Double
	<CategoryAttribute("Data")> Public Property HighLimit() As Double
		Get
			Return Me.m_highLimit
		End Get
		Set(ByVal Value As Double)
			Me.m_highLimit = Value
			Me.Invalidate()
		End Set
	End Property
	''' <summary>
	''' Colour of the high band, from posHigh to the end of the sweep. LowPen and MiddlePen below
	''' colour the other two bands.
	''' </summary>
	Private m_highPen As Color = Color.Red
	<CategoryAttribute("Appearance")> Public Property HighPen() As Color
		Get
			Return Me.m_highPen
		End Get
		Set(ByVal Value As Color)
			Me.m_highPen = Value
			Me.Invalidate()
		End Set
	End Property

	Private m_limitsBackground As Color
	<CategoryAttribute("Appearance")> Public Property LimitsBackground() As Color
		Get
			Return Me.m_limitsBackground
		End Get
		Set(ByVal value As Color)
			Me.m_limitsBackground = value
			Me.Invalidate()
		End Set
	End Property

	Private m_limitsPen As Color = Color.Black
	''' <summary>
	''' Text colour for the minimum and maximum labels drawn in the limit boxes.
	''' </summary>
	<CategoryAttribute("Appearance")> Public Property LimitsPen() As Color
		Get
			Return Me.m_limitsPen
		End Get
		Set(ByVal value As Color)
			Me.m_limitsPen = value
			Me.Invalidate()
		End Set
	End Property


	Private m_logarithmic As Boolean
	''' <summary>
	''' Turning this on does not re-check the current minimum and maximum. With the default minimum
	''' of 0, DrawMeter reports LogOfNonPositiveNumber on every paint until Minimum is set to a
	''' positive value.
	''' </summary>
	<CategoryAttribute("Behavior")> Public Property Logarithmic() As Boolean
		Get
			Return Me.m_logarithmic
		End Get
		Set(ByVal Value As Boolean)
			Me.m_logarithmic = Value
			Me.Invalidate()
		End Set
	End Property

	Private m_lowLimit As Double
	<CategoryAttribute("Data")> Public Property LowLimit() As Double
		Get
			Return Me.m_lowLimit
		End Get
		Set(ByVal Value As Double)
			Me.m_lowLimit = Value
			Me.Invalidate()
		End Set
	End Property


	Private m_lowPen As Color = Color.LimeGreen
	<CategoryAttribute("Appearance")> Public Property LowPen() As Color
		Get
			Return Me.m_lowPen
		End Get
		Set(ByVal Value As Color)
			Me.m_lowPen = Value
			Me.Invalidate()
		End Set
	End Property

	''' <summary>
	''' Defaults to 100. When Logarithmic is already on, a value whose number is not positive is
	''' reported and the current maximum is kept.
	''' </summary>
	Private m_maximum As WidgetControl.NumberOrString = New WidgetControl.NumberOrString(100)
	<CategoryAttribute("Data")> Public Property Maximum() As WidgetControl.NumberOrString
		Get
			Return Me.m_maximum
		End Get
		Set(ByVal Value As WidgetControl.NumberOrString)
			If Logarithmic AndAlso Value.n <= 0 Then
				WidgetControl.WidgetManagement.Report_Error(WidgetControl.Errors.LogOfNonPositiveNumber)
			Else
				Me.m_maximum = Value
				Me.Invalidate()
			End If
		End Set
	End Property
	''' <summary>
	''' RMAXIMUM and SMAXIMUM wrap a number or a string into a NumberOrString and pass it through
	''' Maximum, so the same logarithmic check applies. RMINIMUM and SMINIMUM do the same for
	''' Minimum.
	''' </summary>
	Public Property RMAXIMUM() As Double
		Get
			Return Me.m_maximum.n
		End Get
		Set(ByVal Value As Double)
			Dim myValue As New WidgetControl.NumberOrString(Value)
			Me.Maximum = myValue
		End Set
	End Property
	Public Property SMAXIMUM() As String
		Get
			Return Me.m_maximum.s
		End Get
		Set(ByVal Value As String)
			Dim myValue As New WidgetControl.NumberOrString(Value)
			Me.Maximum = myValue
		End Set
	End Property

	Private m_meterBackground As Color
	''' <summary>
	''' Base colour for the meter area, filled flat or as a light-to-dark gradient depending on
	''' Appearance.
	''' </summary>
	<CategoryAttribute("Appearance")> Public Property MeterBackground() As Color
		Get
			Return Me.m_meterBackground
		End Get
		Set(ByVal Value As Color)
			Me.m_meterBackground = Value
			Me.Invalidate()
		End Set
	End Property
	Private m_middlePen As Color = Color.Yellow
	<CategoryAttribute("Appearance")> Public Property MiddlePen() As Color
		Get
			Return Me.m_middlePen
		End Get
		Set(ByVal Value As Color)
			Me.m_middlePen = Value
			Me.Invalidate()
		End Set
	End Property

	''' <summary>
	''' Defaults to 0, and rejects non-positive numbers only while Logarithmic is on, just like
	''' Maximum.
	''' </summary>
	Private m_minimum As WidgetControl.NumberOrString = New WidgetControl.NumberOrString(0)
	<CategoryAttribute("Data")> Public Property Minimum() As WidgetControl.NumberOrString
		Get
			Return Me.m_minimum
		End Get
		Set(ByVal Value As WidgetControl.NumberOrString)
			If Logarithmic AndAlso Value.n <= 0 Then
				WidgetControl.WidgetManagement.Report_Error(WidgetControl.Errors.LogOfNonPositiveNumber)
			Else
				Me.m_minimum = Value
				Me.Invalidate()
			End If
		End Set
	End Property
	Public Property RMINIMUM() As Double
		Get
			Return Me.m_minimum.n
		End Get
		Set(ByVal Value As Double)
			Dim myValue As New WidgetControl.NumberOrString(Value)
			Me.Minimum = myValue
		End Set
	End Property
	Public Property SMINIMUM() As String
		Get
			Return Me.m_minimum.s
		End Get
		Set(ByVal Value As String)
			Dim myValue As New WidgetControl.NumberOrString(Value)
			Me.Minimum = myValue
		End Set
	End Property

	Private m_needlePen As Color = Color.Black
	<CategoryAttribute("Appearance")> Public Property NeedlePen() As Color
		Get
			Return Me.m_needlePen
		End Get
		Set(ByVal Value As Color)
			Me.m_needlePen = Value
			Me.Invalidate()
		End Set
	End Property

	''' <summary>
	''' Used as the needle pen width. Unlike ArcWidth, any value is accepted without a range check.
	''' </summary>
	Private m_needleWidth As Integer = 3
	<CategoryAttribute("Appearance")> Public Property NeedleWidth() As Integer
		Get
			Return Me.m_needleWidth
		End Get
		Set(ByVal Value As Integer)
			Me.m_needleWidth = Value
			Me.Invalidate()
		End Set
	End Property

	Private m_orientation As MeterOrientation
	''' <summary>
	''' Chooses the direction of the arc, the placement of its centre, and whether positions are
	''' measured forward or backward in DrawMeter.
	''' </summary>
	<CategoryAttribute("Appearance")> Public Property Orientation() As MeterOrientation
		Get
			Return Me.m_orientation
		End Get
		Set(ByVal Value As MeterOrientation)
			Me.m_orientation = Value
			Me.Invalidate()
		End Set
	End Property

	Private m_showLimits As Boolean
	''' <summary>
	''' Controls whether OnPaint draws the two limit boxes, which also moves the meter's top edge
	''' down.
	''' </summary>
	<CategoryAttribute("Behavior")> Public Property ShowLimits() As Boolean
		Get
			Return Me.m_showLimits
		End Get
		Set(ByVal Value As Boolean)
			Me.m_showLimits = Value
			Me.Invalidate()
		End Set
	End Property

	Private m_showValue As Boolean
	''' <summary>
	''' Controls whether OnPaint draws the value box, which also shortens the meter area.
	''' </summary>
	<CategoryAttribute("Behavior")> Public Property ShowValue() As Boolean
		Get
			Return Me.m_showValue
		End Get
		Set(ByVal Value As Boolean)
			Me.m_showValue = Value
			Me.Invalidate()
		End Set
	End Property

	Private m_sweepAngle As Integer = 180
	''' <summary>
	''' Accepted from 1 to 360 degrees. Other values report ValueOutOfRange and keep the current
	''' angle.
	''' </summary>
	<CategoryAttribute("Data")> Public Property SweepAngle() As Integer
		Get
			Return Me.m_sweepAngle
		End Get
		Set(ByVal Value As Integer)
			If Value < 1 Or Value > 360 Then
				WidgetControl.WidgetManagement.Report_Error(WidgetControl.Errors.ValueOutOfRange)
			Else
				Me.m_sweepAngle = Value
				Me.Invalidate()
			End If
		End Set
	End Property

	Private m_tickLength As Integer = 10
	''' <summary>
	''' Tick length in pixels, accepted from 0 to 100. Out-of-range values are reported and ignored.
	''' </summary>
	<CategoryAttribute("Appearance")> Public Property TickLength() As Integer
		Get
			Return Me.m_tickLength
		End Get
		Set(ByVal Value As Integer)
			If Value < 0 Or Value > 100 Then
				WidgetControl.WidgetManagement.Report_Error(WidgetControl.Errors.ValueOutOfRange)
			Else
				Me.m_tickLength = Value
				Me.Invalidate()
			End If
		End Set
	End Property

	Private m_tickLocation As MeterTickLocation
	<CategoryAttribute("Appearance")> Public Property TickLocation() As MeterTickLocation
		Get
			Return Me.m_tickLocation
		End Get
		Set(ByVal Value As MeterTickLocation)
			Me.m_tickLocation = Value
			Me.Invalidate()
		End Set
	End Property
	Private m_tickPen As Color = Color.Black
	<CategoryAttribute("Appearance")> Public Property TickPen() As Color
		Get
			Return Me.m_tickPen
		End Get
		Set(ByVal Value As Color)
			Me.m_tickPen = Value
			Me.Invalidate()
		End Set
	End Property

	Private m_value As WidgetControl.NumberOrString
	''' <summary>
	''' Read-only here. The value changes only through RVALUE or SVALUE, so every change goes
	''' through the alarm check.
	''' </summary>
	<CategoryAttribute("Data")> Public ReadOnly Property Value() As WidgetControl.NumberOrString
		Get
			Return m_value
		End Get
	End Property
	''' <summary>
	''' The alarms are checked before the repaint is requested. No range check is applied here, and
	''' DrawMeter pins out-of-range values to the ends of the arc.
	''' </summary>
	Public Property RVALUE() As Double
		Get
			Return Me.m_value.n
		End Get
		Set(ByVal Value As Double)
			Dim myValue As New WidgetControl.NumberOrString(Value)
			Me.m_value = myValue
			CheckAlarms()
			Me.Invalidate()
		End Set
	End Property
	''' <summary>
	''' The string form is stored as given. The alarm checks compare its numeric part.
	''' </summary>
	Public Property SVALUE() As String
		Get
			Return Me.m_value.s
		End Get
		Set(ByVal Value As String)
			Dim myValue As New WidgetControl.NumberOrString(Value)
			Me.m_value = myValue
			CheckAlarms()
			Me.Invalidate()
		End Set
	End Property

	Private m_valueBackground As Color
	<CategoryAttribute("Appearance")> Public Property ValueBackground() As Color
		Get
			Return Me.m_valueBackground
		End Get
		Set(ByVal value As Color)
			Me.m_valueBackground = value
			Me.Invalidate()
		End Set
	End Property

	Private m_valuePen As Color = Color.Black
	<CategoryAttribute("Appearance")> Public Property ValuePen() As Color
		Get
			Return Me.m_valuePen
		End Get
		Set(ByVal value As Color)
			Me.m_valuePen = value
			Me.Invalidate()
		End Set
	End Property
	''' <summary>
	''' Raises the alarm once for each range in AlarmRanges that the value lies in. A value equal
	''' to a limit counts as high or low, never middle.
	''' </summary>
	Private Sub CheckAlarms()
		' Each range name is found by a case-insensitive substring search of AlarmRanges. With
		' limits of 20 and 80 and ranges "high,middle", a value of 80 fires high, 50 fires middle
		' and 20 fires nothing. If HighLimit is below LowLimit, for example 40 and 50 with ranges
		' "high low", a value of 45 meets both tests and raises two alarms.
		If String.IsNullOrEmpty(AlarmRanges) Then Return
		If AlarmRanges.ToLower.Contains("high") AndAlso m_value.n >= HighLimit Then RaiseAlarm()
		If AlarmRanges.ToLower.Contains("low") AndAlso m_value.n <= LowLimit Then RaiseAlarm()
		If AlarmRanges.ToLower.Contains("middle") AndAlso m_value.n > LowLimit AndAlso m_value.n < HighLimit Then RaiseAlarm()
	End Sub

	''' <summary>
	''' Beep uses the Visual Basic system beep. Event logs an "ALARM" entry for this widget through
	''' BPW_log_event.
	''' </summary>
	Private Sub RaiseAlarm()
		'E.g., Do the configured alarm action here.
		If AlarmType = MeterAlarmType.Beep Then
			Beep()
		ElseIf AlarmType = MeterAlarmType.Event Then
			WidgetControl.WidgetManagement.BPW_log_event(Me, 0, "ALARM")
		End If
	End Sub

#Region "Events"

	Private Sub WMeter_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
		' KeyData includes the modifier keys, so only a plain F1 press matches. Help opens only
		' when WidgetManagement allows F1 help.
		If e.KeyData = Keys.F1 AndAlso WidgetControl.WidgetManagement.ShowContextHelpOnF1() Then
			WidgetControl.WidgetSharedLibrary.ShowContextHelp(Me, WidgetName)
		End If
	End Sub

	Private Sub WMeter_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
		' A right click opens help only when WidgetManagement allows it. Other buttons are
		' ignored.
		If e.Button = Windows.Forms.MouseButtons.Right AndAlso WidgetControl.WidgetManagement.ShowContextHelpOnRightClick() Then
			WidgetControl.WidgetSharedLibrary.ShowContextHelp(Me, WidgetName)
		End If
	End Sub

#End Region

End Class
