' Paints a thin separator as a Windows Forms user control: a background fill, an optional
' one-pixel border, and a gradient band through the middle third along the chosen orientation. The
' control takes part in a widget framework through IWidget and IGenericAttributes, and hands most
' geometry, visibility and attribute access to WidgetSharedLibrary with the control itself as the
' argument. Its ICustomTypeDescriptor methods pass each query to TypeDescriptor, but property
' lists are trimmed to the names in VisibleProperties, so a property grid shows only those. The
' Border, Orientation and Pen setters invalidate the control, so OnPaint redraws with the new
' state. F1 and right-click open context help under the widget name when WidgetManagement's flags
' allow it.
Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Design
Imports System.Linq
Imports System.Windows.Forms
Imports WidgetControl
''' <summary>
''' The toolbox icon is taken from the Splitter control's bitmap.
''' </summary>
<ToolboxBitmap(GetType(Splitter))> _
Public Class WSeparator
       Inherits UserControl
       Implements ICustomTypeDescriptor, IWidget, IGenericAttributes
       ''' <summary>
       ''' The widget identifiers required by IWidget start at 0 and are only stored and returned
       ''' here.
       ''' </summary>
       Private m_ID As Short = 0
	Private m_SysID As Short = 0


       ''' <summary>
       ''' FilterProperties keeps a descriptor only if its Name matches one of these entries
       ''' exactly, case included. Focus and RestoreScreen are implemented but are not listed, so
       ''' the grid hides them.
       ''' </summary>
       Private VisibleProperties As String() = {"Background", "Border", "Height", "HelpFile", "HelpTopic", "InsideHeight", "InsideWidth", "Orientation", "Pen", "StackingOrder", "UserData", "Version", "Visible", "Width", "X", "Y"}

       ''' <summary>
       ''' OnPaint reads this to decide whether to draw the border rectangle, and the Border setter
       ''' repaints after changing it.
       ''' </summary>
       Private m_border As Boolean = False

       Public Sub New()
           ' Double buffering draws each paint off-screen first, so the full repaint caused by
           ' each Invalidate below does not flicker.
           Me.DoubleBuffered = True
           Me.BackColor = SystemColors.Control
           Me.ForeColor = SystemColors.ControlText
           ' MyBase.Height sets the control's real height directly, not through this class's
           ' Height property, which goes through WidgetSharedLibrary.
           MyBase.Height = 2
       End Sub

       ''' <summary>
       ''' Returns the nearest enclosing Form, or Nothing while the control is not on one. Focus,
       ''' InsideHeight and InsideWidth read it.
       ''' </summary>
       Private ReadOnly Property ImmediateParentForm() As Form
           Get
               Return Me.FindForm()
           End Get
       End Property

       #Region "IWidget Interface Implementation"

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
       ''' Access by name is handed to WidgetSharedLibrary together with this control, so the rules
       ''' for valid names are set there. AttributeType and HasAttribute work the same way.
       ''' </summary>
       Public Property Attribute(name As String) As Object Implements IWidget.Attribute
           Get
               Return WidgetSharedLibrary.Attribute(Me,name)
           End Get
           Set
               WidgetSharedLibrary.Attribute(Me,name) = Value
           End Set
       End Property

       Public ReadOnly Property AttributeType(name As String) As Type Implements IWidget.AttributeType
           Get
               Return WidgetSharedLibrary.AttributeType(Me,name)
           End Get
       End Property

       Public ReadOnly Property HasAttribute(name As String) As Boolean Implements IWidget.HasAttribute
           Get
               Return WidgetSharedLibrary.HasAttribute(Me,name)
           End Get
       End Property

       Public Shared ReadOnly Property CreatesWindow() As Boolean
           Get
               Return True
           End Get
       End Property

       ''' <summary>
       ''' The parent argument is not examined, and every call returns
       ''' ParentWidgetDoesNotSupportChild.
       ''' </summary>
       Public Function AddToParent(ByVal parent As Object) As Errors Implements IWidget.AddToParent

           Return Errors.ParentWidgetDoesNotSupportChild
       End Function

       ''' <summary>
       ''' This name is also passed as the topic key when F1 or a right-click opens context help.
       ''' </summary>
       Public Shared ReadOnly Property WidgetName() As String
           Get
               Return "Separator"
           End Get
       End Property

       #Region "Property Filter"
       ' In the IDE property grid, the properties from IWidget and IGenericAttributes
       ' are referenced as present on the UserControl, because the IDE attaches the grid
       ' to the UserControl instead of this object.  So we implement a filter mechanism
       ' that shows only the properties listed in VisibleProperties.
       Public ReadOnly Property PropertyNames() As String() Implements IWidget.PropertyNames
           Get
               Return VisibleProperties
           End Get
       End Property

       ''' <summary>
       ''' The name list is rebuilt on every call. The result keeps the order of pdc, not the order
       ''' of VisibleProperties, and names with no matching descriptor simply do not appear. An
       ''' empty pdc gives an empty collection.
       ''' </summary>
       Private Function FilterProperties(ByVal pdc As PropertyDescriptorCollection) As PropertyDescriptorCollection
           Dim visiblePropertyCollection As PropertyDescriptorCollection
           Dim tempPropertyArray As List(Of String) = New List(Of String)
           For Each tempString As String In VisibleProperties
               tempPropertyArray.Add(tempString)
           Next
           visiblePropertyCollection = New PropertyDescriptorCollection(New PropertyDescriptor(){})
           For Each pd As PropertyDescriptor In pdc
               If tempPropertyArray.Contains(pd.Name) Then visiblePropertyCollection.Add(pd)
           Next
           Return visiblePropertyCollection
       End Function

       ' Implement interface to provide custom type information for widgets.
       Public Function GetAttributes() As AttributeCollection Implements ICustomTypeDescriptor.GetAttributes
           ' Passing True for noCustomTypeDesc makes TypeDescriptor read the type's own metadata
           ' instead of calling back into this ICustomTypeDescriptor, which would recurse. Each
           ' method below does the same.
           Return System.ComponentModel.TypeDescriptor.GetAttributes(Me, True)
       End Function

       Public Function GetClassName() As String Implements ICustomTypeDescriptor.GetClassName
           Return TypeDescriptor.GetClassName(Me, True)
       End Function

       Public Function GetComponentName() As String Implements ICustomTypeDescriptor.GetComponentName
           Return TypeDescriptor.GetComponentName(Me, True)
       End Function

       ' Implement interface to provide custom type information for widgets.
       Public Function GetConverter() As TypeConverter Implements ICustomTypeDescriptor.GetConverter
           Return System.ComponentModel.TypeDescriptor.GetConverter(Me, True)
       End Function

       Public Function GetDefaultEvent() As EventDescriptor Implements ICustomTypeDescriptor.GetDefaultEvent
           Return TypeDescriptor.GetDefaultEvent(Me, True)
       End Function

       ' Implement interface to provide custom type information for widgets.
       Public Function GetDefaultProperty() As PropertyDescriptor Implements ICustomTypeDescriptor.GetDefaultProperty
           Return System.ComponentModel.TypeDescriptor.GetDefaultProperty(Me, True)

       End Function

       Public Function GetEditor(ByVal editorBaseType As Type) As Object Implements ICustomTypeDescriptor.GetEditor
           Return System.ComponentModel.TypeDescriptor.GetEditor(Me, editorBaseType, True)
       End Function

       Public Function GetEvents(ByVal attributes As Attribute()) As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
           Return TypeDescriptor.GetEvents(Me, attributes, True)
       End Function

       Public Function GetEvents() As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
           Return TypeDescriptor.GetEvents(Me, True)
       End Function

       Public Function GetProperties(ByVal attributes As Attribute()) As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
           ' Only property lists pass through FilterProperties. Attributes, events, editors and
           ' converters come back unfiltered.
           Return FilterProperties(System.ComponentModel.TypeDescriptor.GetProperties(Me, attributes, True))
       End Function

       Public Function GetProperties() As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
           Return FilterProperties(System.ComponentModel.TypeDescriptor.GetProperties(Me, True))
       End Function

       Public Function GetPropertyOwner(ByVal pd As PropertyDescriptor) As Object Implements ICustomTypeDescriptor.GetPropertyOwner
           ' Every descriptor's owner is this control, so the grid reads and writes property
           ' values on it.
           Return Me
       End Function
       #End Region

       Public Property Background() As Color Implements IGenericAttributes.Background
           Get
               ' Background is the same value as BackColor, and OnPaint fills with it first.
               Return MyBase.BackColor
           End Get
           Set(ByVal value As Color)
               MyBase.BackColor = Value
           End Set
       End Property

       Public Property Border() As Boolean Implements IGenericAttributes.Border
           Get
               Return m_border
           End Get
           Set(ByVal value As Boolean)
               m_border = value
               ' Invalidate schedules a full repaint, so the border appears or disappears at once.
               Me.Invalidate()
           End Set
       End Property

       Public Property Focus() As Boolean Implements IGenericAttributes.Focus
           Get
               ' The getter reports whether this control holds input focus, but the setter acts on
               ' the parent form rather than on this control.
               Return MyBase.Focused
           End Get
           Set(ByVal value As Boolean)
               ' On a ContainedForm, both True and False go to its ApplicationFocus. On any other
               ' form, only True has an effect, which is to focus the form. Any value is ignored
               ' when no form is found.
               Dim parentForm As ContainedForm = TryCast(Me.ImmediateParentForm, ContainedForm)
               If parentForm IsNot Nothing Then
                   parentForm.ApplicationFocus = value
               Else
                   If value AndAlso Me.ImmediateParentForm IsNot Nothing Then Me.ImmediateParentForm.Focus()
               End If
           End Set
       End Property

       Public Property Height() As Integer Implements IGenericAttributes.Height
           Get
               ' Size and position are read and written through WidgetSharedLibrary with this
               ' control, so their units and any conversion come from there. Width, X, Y and the
               ' Visible setter follow the same rule.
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
               m_helpFile = Value
           End Set
       End Property
       Private m_helpFile As String

       Public Property HelpTopic() As String Implements IGenericAttributes.HelpTopic
           Get
               Return m_helpTopic
           End Get
           Set(ByVal value As String)
               m_helpTopic = Value
           End Set
       End Property
       Private m_helpTopic As String

       Public ReadOnly Property InsideHeight() As Integer Implements IGenericAttributes.InsideHeight
           Get
               Dim returnHeight As Integer = Me.ClientSize.Height
               ' For a level-0 widget, as WidgetSharedLibrary decides, the inside size is the
               ' parent form's client area rather than this control's. InsideWidth uses the same
               ' rule.
               If WidgetSharedLibrary.IsLevel0Widget(Me) Then returnHeight = Me.ImmediateParentForm.ClientSize.Height
               Return returnHeight
           End Get
       End Property

       Public ReadOnly Property InsideWidth() As Integer Implements IGenericAttributes.InsideWidth
           Get
               Dim returnWidth As Integer = Me.ClientSize.Width
               If WidgetSharedLibrary.IsLevel0Widget(Me) Then returnWidth = Me.ImmediateParentForm.ClientSize.Width
               Return returnWidth
           End Get
       End Property

       Public Property RestoreScreen() As Boolean Implements IGenericAttributes.RestoreScreen
           Get
               Return False
           End Get
           Set(ByVal value As Boolean)
           End Set
       End Property

       Public Property StackingOrder() As Integer Implements IGenericAttributes.StackingOrder
           Get
               ' Stacking order is this control's index in the parent's Controls collection, where
               ' index 0 is the front of the z-order. With no parent, the getter reaches End Get
               ' and returns the default 0, and the setter does nothing.
               If Me.Parent IsNot Nothing AndAlso Me.Parent.Controls IsNot Nothing Then
                   Return Me.Parent.Controls.IndexOf(Me)
               End If
           End Get
           Set(ByVal value As Integer)
               If Me.Parent IsNot Nothing AndAlso Me.Parent.Controls IsNot Nothing Then
                   Me.Parent.Controls.SetChildIndex(Me, value)
               End If
           End Set
       End Property

       Public Property UserData() As String Implements IGenericAttributes.UserData
           Get
               Return m_userData
           End Get
           Set(ByVal value As String)
               m_userData = value
           End Set
       End Property
       Private m_userData As String

       Private Const m_Version As String = "10.0"
       Public ReadOnly Property Version() As String Implements IGenericAttributes.Version
           Get
               Return m_Version
           End Get
       End Property

       Public Property Visible() As Boolean Implements IGenericAttributes.Visible
           Get
               ' Reads go to the base Visible directly, while writes go through
               ' WidgetSharedLibrary.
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

       #End Region

       ''' <summary>
       ''' Right and Left share 0 with Horizontal, and Up and Down share 1 with Vertical, so each
       ''' group is a single value. OnPaint tests only for 0, so any other value paints as vertical.
       ''' </summary>
       Public Enum SeparatorOrientation
           Horizontal = 0
           Right = 0
           Left = 0
           Vertical = 1
           Up = 1
           Down = 1
       End Enum

       Private m_orientation As SeparatorOrientation

       Public Property Orientation() As SeparatorOrientation
           Get
               Return m_orientation
           End Get
           Set(ByVal value As SeparatorOrientation)
               m_orientation = value
               Me.Invalidate()
           End Set
       End Property

       ''' <summary>
       ''' Sets the base colour of the band. OnPaint blends from a lighter shade of it to a darker
       ''' one.
       ''' </summary>
       Private m_pen As Color

       Public Property Pen() As Color
           Get
               Return m_pen
           End Get
           Set(ByVal value As Color)
               m_pen = Value
               Me.Invalidate()
           End Set
       End Property

       Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
           ' Paint the background of the control.
           Using backgroundBrush As New SolidBrush(Me.Background)
               ' Painting runs background, then border, then band, so the band is drawn over the
               ' border where they overlap. A horizontal band spans the full width and covers the
               ' left and right border pixels in its rows.
               e.Graphics.FillRectangle(backgroundBrush, Me.ClientRectangle)
           End Using

           ' Draw the border of the control.
           If m_border = True Then
               ' Width and height are reduced by 1 because DrawRectangle covers one pixel more
               ' than the given size. Without this, the right and bottom edges would fall outside
               ' the client area.
               e.Graphics.DrawRectangle(CustomDrawing.SystemBorderPen, New Rectangle(Me.ClientRectangle.X, Me.ClientRectangle.Y, Me.ClientRectangle.Width - 1, Me.ClientRectangle.Height - 1))
           End If
           ' Fill the inner portion of the separator.
           Dim headRegion As Rectangle
           If m_orientation = SeparatorOrientation.Horizontal Then
               ' The band is the middle third of the height. With CInt rounding, height 12 gives
               ' Y = CInt(6 - 2) = 4 and height 4. The default height 2 gives Y = CInt(0.67) = 1
               ' and height 1. A client height of 1 or 0 still gives a band of height 1.
               headRegion = New Rectangle(Me.ClientRectangle.X, CInt(Me.ClientRectangle.Height / 2 - Me.ClientRectangle.Height / 6), Me.ClientRectangle.Width, Math.Max(1, CInt(Me.ClientRectangle.Height / 3)))
           Else
               ' The vertical band is the middle third of the width and runs the full height. A
               ' width of 30 gives X = CInt(15 - 5) = 10 and a band width of 10.
               headRegion = New Rectangle(CInt(Me.ClientRectangle.Width / 2 - Me.ClientRectangle.Width / 6), 0, Math.Max(1, CInt(Me.ClientRectangle.Width / 3)), Me.ClientRectangle.Height)
           End If

           ' The end colour is the Pen colour darkened by 0.1 in both orientations, so only the
           ' gradient direction differs.
           Dim endColor As Color

           If m_orientation = SeparatorOrientation.Horizontal Then
               endColor = ControlPaint.Dark(Pen, 0.1F)
           Else
               endColor = ControlPaint.Dark(Pen, 0.1F)
           End If
           Dim gradientMode As Drawing2D.LinearGradientMode
           ' The gradient runs along the band's length: left to right for a horizontal band, top
           ' to bottom for a vertical one.
           If m_orientation = SeparatorOrientation.Horizontal Then
               gradientMode = Drawing2D.LinearGradientMode.Horizontal
           Else
               gradientMode = Drawing2D.LinearGradientMode.Vertical
           End If

           ' The brush is built on headRegion itself, so the light-to-dark blend spans exactly the
           ' band.
           Using gradientBrush As New Drawing2D.LinearGradientBrush(headRegion, ControlPaint.Light(Pen, 0.1F), endColor, gradientMode)
               e.Graphics.FillRectangle(gradientBrush, headRegion)
           End Using
       End Sub

       Private Sub WSeparator_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
           ' KeyData includes modifier keys, so only F1 pressed alone matches, and Shift+F1 or
           ' Ctrl+F1 do not.
           If e.KeyData = Keys.F1 Then
               If WidgetManagement.ShowContextHelpOnF1 Then
                   WidgetSharedLibrary.ShowContextHelp(Me, WidgetName)
               End If
           End If
       End Sub

       Private Sub WSeparator_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseClick
           ' A right-click shows the same context help as F1, but only when the WidgetManagement
           ' flag for right-clicks allows it.
           If e.Button = MouseButtons.Right Then
               If WidgetManagement.ShowContextHelpOnRightClick Then
                   WidgetSharedLibrary.ShowContextHelp(Me, WidgetName)
               End If
           End If
       End Sub

       Public Sub Initialize() Implements WidgetControl.IWidget.Initialize
       End Sub
   End Class
