' Shows a single image loaded from a file inside a WinForms user control, either surrounded by a
' drawn bevelled frame with an optional caption or by a plain border, and exposes its settings as
' named widget attributes. Position, size, title, visibility, closing and system-menu attributes
' are passed to WidgetControl.WidgetSharedLibrary with the control itself as the subject; the rest
' live in private fields. The image, frame, label and AutoSize setters refit the dialog size to
' the image when AutoSize is on, then call WBitmap_Resize to rebuild m_clientRect and m_imageRect,
' then Invalidate so OnPaint draws from those rectangles. The ICustomTypeDescriptor members list
' only the property names in VisibleProperties. DumpArea saves a picked screen region at once,
' while DumpWindow starts a CaptureWindow whose Done event writes the file later.
#Region ".NET Namespace Imports"
Imports System.Collections
Imports System.Reflection.Assembly
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
#End Region

#Region ".NET Constants for Widgets"
<ToolboxBitmap(GetType(PictureBox))> _
Partial Public Class WBitmap
    Inherits UserControl
    Implements System.ComponentModel.ICustomTypeDescriptor, WidgetControl.IWidget, WidgetControl.IGenericAttributes, WidgetControl.IDialogAttributes
#End Region

#Region "Global Variables for Method Access"

#Region "Widget and Attribute Variables"

    Private m_ID As Int16

    ''' <summary>
    ''' Declared WithEvents so m_screenCapture_Done is hooked to whatever instance is assigned here;
    ''' assigning a new instance unhooks the previous one, and the Done handler sets it back to
    ''' Nothing once the file is written.
    ''' </summary>
    Private WithEvents m_screenCapture As CaptureWindow

    Private m_SysID As Int16
    ''' <summary>
    ''' FRAMESIZE is 8, so HALFFRAME is 4: the frame's top and side bands are each HALFFRAME wide,
    ''' and the image starts 2 * HALFFRAME (which equals FRAMESIZE) from the top-left corner.
    ''' </summary>
    Private Const FRAMESIZE As Integer = 8
    Private Const HALFFRAME As Integer = FRAMESIZE \ 2
#Region "IGenericAttributes Variables"


#Region "Visual Studio accessible"

    ''' <summary>
    ''' Filled once in the constructor; the same array is returned by PropertyNames and used by
    ''' FilterProperties to decide which properties a property browser sees.
    ''' </summary>
    Private VisibleProperties() As String
#End Region

#End Region

#Region "IDialogAttributes Variables"

    ''' <summary>
    ''' Only drawn when Frame is off; with a frame, OnPaint draws the bevel instead.
    ''' </summary>
    Private m_border As Boolean
    Private m_helpFile As String
    Private m_helpTopic As String
    Private m_userData As String
    Private Const m_Version As String = "10.0"

#End Region

#End Region

    Private m_autoSize As Boolean
    ''' <summary>
    ''' The control owns this image: it is disposed when BitmapFile loads a replacement and again
    ''' when the control is disposed.
    ''' </summary>
    Private m_image As Image
    Private m_bitmapFile As String
    ''' <summary>
    ''' Holds only "XWD", "BMP" or Nothing, because DumpFormat upper-cases its input and stores
    ''' nothing else.
    ''' </summary>
    Private m_dumpFormat As String
    Private m_dumpName As String
    ''' <summary>
    ''' Native font handle returned by WidgetCreateFont in the FONTS setter; the FONTS getter
    ''' describes the font from this handle, not from m_font.
    ''' </summary>
    Private m_hFont As System.IntPtr
    Private m_font As Font
    Private m_Frame As Boolean
    Private m_label As String
    ''' <summary>
    ''' Two entries, x at index 0 and y at index 1, written by OnMouseUp.
    ''' </summary>
    Private m_mouseClick() As Integer
    Private m_pen As System.Drawing.Color
    ''' <summary>
    ''' Height of each of the two bottom frame bands: HALFFRAME when there is no label, three
    ''' quarters of the font height when there is one, so the caption has room between the bands.
    ''' </summary>
    Private m_bottomSize As Integer

    ''' <summary>
    ''' Set to True by each setter just before it calls WBitmap_Resize directly, and set back to
    ''' False at the end of WBitmap_Resize.
    ''' </summary>
    Private safeSize As Boolean

    ''' <summary>
    ''' Both rectangles are recalculated by WBitmap_Resize and only read by OnPaint, so they lag
    ''' behind the size until a Resize event or a direct call.
    ''' </summary>
    Private m_imageRect As Rectangle
    Private m_clientRect As Rectangle

#End Region

    Public Sub New()
        MyBase.New()

        ' The names must match the property names exactly, because FilterProperties compares them
        ' with PropertyDescriptor.Name.
        VisibleProperties = New String() {"AutoSize", "Background", "BitmapFile", "BitmapHeight", "BitmapWidth", _
            "Border", "Closeable", "DumpArea", "DumpFormat", "DumpWindow", "Focus", "FONTS", "Frame", "Height", _
            "HelpFile", "HelpTopic", "InsideHeight", "InsideWidth", "Label", "MaxPens", "MouseClick", "Pen", _
            "PensNeeded", "StackingOrder", "Title", "UserData", "Version", "Visible", "Width", "X", "Y"}
        ' New Integer(1) gives indexes 0 and 1, one slot each for the x and y of the last click.
        m_mouseClick = New Integer(1) {}
        ' The caption is drawn with m_font in the Pen colour.
        m_font = MyBase.Font
        m_pen = MyBase.ForeColor
        ' Starts with no label, so the bottom bands are the same HALFFRAME width as the top and
        ' sides.
        m_bottomSize = HALFFRAME

        ' Disposed releases the image; the MouseClick handler opens context help on a right click.
        AddHandler Disposed, AddressOf WBitmap_Disposed
        AddHandler MyBase.MouseClick, AddressOf WBitmap_MouseClick
    End Sub

    ''' <summary>
    ''' Sets the dialog title through the Title property, which stores it in the shared library.
    ''' </summary>
    Public Sub Initialize() Implements WidgetControl.IWidget.Initialize
        Title = "Bitmap"
    End Sub

    ''' <summary>
    ''' FindForm walks up the parent chain and gives Nothing when the control is not yet on a form.
    ''' </summary>
    Private ReadOnly Property ImmediateParentForm() As Form
        Get
            Return Me.FindForm()
        End Get
    End Property

#Region "IWidget Properties, overloads, etc"

#Region "IWidget Methods"

#Region "Attribute access"

    Public Property ID() As Short Implements WidgetControl.IWidget.ID
        Get
            Return m_ID
        End Get
        Set(ByVal value As Short)
            m_ID = value
        End Set
    End Property

    Public Property SysID() As Short Implements WidgetControl.IWidget.SysID
        Get
            Return m_SysID
        End Get
        Set(ByVal value As Short)
            m_SysID = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes by name are resolved by the shared library against this control, so any
    ''' name it can map to a property works here.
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

    ''' <summary>
    ''' Returns the field itself rather than a copy, so a caller that changes an element also
    ''' changes what FilterProperties lets through.
    ''' </summary>
    Public ReadOnly Property PropertyNames() As String() Implements WidgetControl.IWidget.PropertyNames
        Get
            Return VisibleProperties
        End Get
    End Property

#Region "Private Accessors"

#End Region

#End Region

    ''' <summary>
    ''' The name passed to ShowContextHelp when F1 or a right click asks for help.
    ''' </summary>
    Public Shared ReadOnly Property WidgetName() As String
        Get
            Return "BITMAP"
        End Get
    End Property

    Public Shared ReadOnly Property CreatesWindow() As Boolean
        Get
            ' Note: this is not a modal property.
            Return True
        End Get
    End Property

    ''' <summary>
    ''' This always answers ParentWidgetDoesNotSupportChild, whatever the parent is, so the caller
    ''' embeds the bitmap as a plain control.
    ''' </summary>
    Public Function AddToParent(ByVal parent As Object) As WidgetControl.Errors Implements WidgetControl.IWidget.AddToParent
        ' Handled my WidgetLoader
        Return WidgetControl.Errors.ParentWidgetDoesNotSupportChild
    End Function


#Region "ICustomTypeDescriptor Methods"
    ''' <summary>
    ''' Copies the allowed names into a list and keeps each incoming descriptor whose Name is in it,
    ''' case-sensitive and in the incoming order; names with no matching property add nothing.
    ''' </summary>
    Private Function FilterProperties(ByVal pdc As System.ComponentModel.PropertyDescriptorCollection) As System.ComponentModel.PropertyDescriptorCollection
        Dim tempList As New System.Collections.Generic.List(Of String)
        For Each prop As String In VisibleProperties
            tempList.Add(prop)
        Next

        Dim pds As New System.ComponentModel.PropertyDescriptorCollection(New System.ComponentModel.PropertyDescriptor() {})
        For Each pd As System.ComponentModel.PropertyDescriptor In pdc
            If tempList.Contains(pd.Name) Then
                pds.Add(pd)
            End If
        Next
        Return pds
    End Function

    Public Function GetAttributes() As System.ComponentModel.AttributeCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetAttributes
        Return System.ComponentModel.TypeDescriptor.GetAttributes(Me, True)
    End Function

    Public Function GetClassName() As String Implements System.ComponentModel.ICustomTypeDescriptor.GetClassName
        Return System.ComponentModel.TypeDescriptor.GetClassName(Me, True)
    End Function

    Public Function GetComponentName() As String Implements System.ComponentModel.ICustomTypeDescriptor.GetComponentName
        Return System.ComponentModel.TypeDescriptor.GetComponentName(Me, True)
    End Function

    Public Function GetConverter() As System.ComponentModel.TypeConverter Implements System.ComponentModel.ICustomTypeDescriptor.GetConverter
        Return System.ComponentModel.TypeDescriptor.GetConverter(Me, True)
    End Function

    Public Function GetDefaultEvent() As System.ComponentModel.EventDescriptor Implements System.ComponentModel.ICustomTypeDescriptor.GetDefaultEvent
        Return System.ComponentModel.TypeDescriptor.GetDefaultEvent(Me, True)
    End Function

    Public Function GetDefaultProperty() As System.ComponentModel.PropertyDescriptor Implements System.ComponentModel.ICustomTypeDescriptor.GetDefaultProperty
        Return System.ComponentModel.TypeDescriptor.GetDefaultProperty(Me, True)
    End Function

    Public Function GetEditor(ByVal editorBaseType As System.Type) As Object Implements System.ComponentModel.ICustomTypeDescriptor.GetEditor
        Return System.ComponentModel.TypeDescriptor.GetEditor(Me, editorBaseType, True)
    End Function

    Public Function GetEvents(ByVal attributes() As System.Attribute) As System.ComponentModel.EventDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetEvents
        Return System.ComponentModel.TypeDescriptor.GetEvents(Me, attributes, True)
    End Function

    Public Function GetEvents() As System.ComponentModel.EventDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetEvents
        Return System.ComponentModel.TypeDescriptor.GetEvents(Me, True)
    End Function

    ''' <summary>
    ''' Passing True for noCustomTypeDesc makes TypeDescriptor read the plain reflected properties
    ''' instead of calling back into this ICustomTypeDescriptor, which would recurse.
    ''' </summary>
    Public Function GetProperties(ByVal attributes() As System.Attribute) As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties
        Return FilterProperties(System.ComponentModel.TypeDescriptor.GetProperties(Me, attributes, True))
    End Function

    Public Function GetProperties() As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties
        Return FilterProperties(System.ComponentModel.TypeDescriptor.GetProperties(Me, True))
    End Function

    ''' <summary>
    ''' Every property, filtered or not, is owned by the control itself.
    ''' </summary>
    Public Function GetPropertyOwner(ByVal pd As System.ComponentModel.PropertyDescriptor) As Object Implements System.ComponentModel.ICustomTypeDescriptor.GetPropertyOwner
        Return Me
    End Function
#End Region

#End Region

#End Region


#Region "IDialogAttributes Properties"

#Region "Public Access"

    ''' <summary>
    ''' Shadows BackColor under the widget attribute name; the base class keeps doing the actual
    ''' painting of the background.
    ''' </summary>
    Shadows Property Background() As System.Drawing.Color Implements WidgetControl.IGenericAttributes.Background
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            MyBase.BackColor = value
        End Set
    End Property

    Property Border() As Boolean Implements WidgetControl.IGenericAttributes.Border
        Get
            Return m_border
        End Get
        Set(ByVal value As Boolean)
            m_border = value
        End Set
    End Property

    ''' <summary>
    ''' The getter reports whether this control has focus, but the setter acts on the containing
    ''' form: a ContainedForm receives the value as ApplicationFocus, any other form is only focused
    ''' when the value is True, and False on a plain form does nothing.
    ''' </summary>
    Overloads Property Focus() As Boolean Implements WidgetControl.IGenericAttributes.Focus
        Get
            Return MyBase.Focused
        End Get
        Set(ByVal value As Boolean)
            Dim containedForm As WidgetControl.ContainedForm = TryCast(ImmediateParentForm, WidgetControl.ContainedForm)
            If containedForm IsNot Nothing Then
                containedForm.ApplicationFocus = value
            ElseIf value AndAlso ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.Focus()
            End If
        End Set
    End Property

    ''' <summary>
    ''' While AutoSize is on and an image is loaded the size follows the image, so a set is ignored;
    ''' with no image the height can be set freely.
    ''' </summary>
    Shadows Property Height() As Integer Implements WidgetControl.IGenericAttributes.Height
        Get
            Return WidgetControl.WidgetSharedLibrary.DialogHeight(Me)
        End Get
        Set(ByVal value As Integer)
            If Not AutoSize OrElse m_image Is Nothing Then
                WidgetControl.WidgetSharedLibrary.DialogHeight(Me) = value
            End If
        End Set
    End Property

    Property HelpFile() As String Implements WidgetControl.IGenericAttributes.HelpFile
        Get
            Return m_helpFile
        End Get
        Set(ByVal value As String)
            m_helpFile = value
        End Set
    End Property

    Property HelpTopic() As String Implements WidgetControl.IGenericAttributes.HelpTopic
        Get
            Return m_helpTopic
        End Get
        Set(ByVal value As String)
            m_helpTopic = value
        End Set
    End Property

    ''' <summary>
    ''' A level-0 widget reports its form's client height instead of its own.
    ''' </summary>
    ReadOnly Property InsideHeight() As Integer Implements WidgetControl.IGenericAttributes.InsideHeight
        Get
            Dim insideVal As Integer = ClientSize.Height
            If WidgetControl.WidgetSharedLibrary.IsLevel0Widget(Me) Then
                insideVal = ImmediateParentForm.ClientSize.Height
            End If

            Return insideVal
        End Get
    End Property

    ReadOnly Property InsideWidth() As Integer Implements WidgetControl.IGenericAttributes.InsideWidth
        Get
            Dim insideVal As Integer = ClientSize.Width

            If WidgetControl.WidgetSharedLibrary.IsLevel0Widget(Me) Then
                insideVal = ImmediateParentForm.ClientSize.Width
            End If

            Return insideVal
        End Get
    End Property

    ''' <summary>
    ''' Always reads False and ignores any value written.
    ''' </summary>
    Property RestoreScreen() As Boolean Implements WidgetControl.IGenericAttributes.RestoreScreen
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' The index in the parent's Controls collection is the z-order, with 0 in front. Without a
    ''' parent the getter returns Nothing, which as an Integer is 0, and the setter does nothing.
    ''' </summary>
    Shadows Property StackingOrder() As Integer Implements WidgetControl.IGenericAttributes.StackingOrder
        Get
            If Parent IsNot Nothing AndAlso Parent.Controls IsNot Nothing Then
                Return Parent.Controls.IndexOf(Me)
            End If
            Return Nothing
        End Get
        Set(ByVal value As Integer)
            If Parent IsNot Nothing Then
                Parent.Controls.SetChildIndex(Me, value)
            End If
        End Set
    End Property

    Property UserData() As String Implements WidgetControl.IGenericAttributes.UserData
        Get
            Return m_userData
        End Get
        Set(ByVal value As String)
            m_userData = value
        End Set
    End Property

    ReadOnly Property Version() As String Implements WidgetControl.IGenericAttributes.Version
        Get
            Return m_Version
        End Get
    End Property

    ''' <summary>
    ''' Reads the control's own visibility but sets it through the shared library.
    ''' </summary>
    Shadows Property Visible() As Boolean Implements WidgetControl.IGenericAttributes.Visible
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal value As Boolean)
            WidgetControl.WidgetSharedLibrary.Visible(Me) = value
        End Set
    End Property

    ''' <summary>
    ''' Same rule as Height: ignored while AutoSize is on and an image is loaded.
    ''' </summary>
    Shadows Property Width() As Integer Implements WidgetControl.IGenericAttributes.Width
        Get
            Return WidgetControl.WidgetSharedLibrary.DialogWidth(Me)
        End Get
        Set(ByVal value As Integer)
            If Not AutoSize OrElse m_image Is Nothing Then
                WidgetControl.WidgetSharedLibrary.DialogWidth(Me) = value
            End If
        End Set
    End Property

    Shadows Property X() As Integer Implements WidgetControl.IGenericAttributes.X
        Get
            Return WidgetControl.WidgetSharedLibrary.DialogX(Me)
        End Get
        Set(ByVal value As Integer)
            WidgetControl.WidgetSharedLibrary.DialogX(Me) = value
        End Set
    End Property

    Shadows Property Y() As Integer Implements WidgetControl.IGenericAttributes.Y
        Get
            Return WidgetControl.WidgetSharedLibrary.DialogY(Me)
        End Get
        Set(ByVal value As Integer)
            WidgetControl.WidgetSharedLibrary.DialogY(Me) = value
        End Set
    End Property
#End Region

#Region "System Menu Dialog Attribute Properties"
#Region "Public Access"


    ''' <summary>
    ''' These window flags, the system menu and the title are stored and applied by the shared
    ''' library for this control; nothing is kept in fields here.
    ''' </summary>
    Property Maximizable() As Boolean Implements WidgetControl.IDialogAttributes.Maximizable
        Get
            Return WidgetControl.WidgetSharedLibrary.Maximizable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetControl.WidgetSharedLibrary.Maximizable(Me) = value
        End Set
    End Property


    Property Minimizable() As Boolean Implements WidgetControl.IDialogAttributes.Minimizable
        Get
            Return WidgetControl.WidgetSharedLibrary.Minimizable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetControl.WidgetSharedLibrary.Minimizable(Me) = value
        End Set
    End Property


    Property Movable() As Boolean Implements WidgetControl.IDialogAttributes.Movable
        Get
            Return WidgetControl.WidgetSharedLibrary.Movable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetControl.WidgetSharedLibrary.Movable(Me) = value
        End Set
    End Property


    Property Resizable() As Boolean Implements WidgetControl.IDialogAttributes.Resizable
        Get
            Return WidgetControl.WidgetSharedLibrary.Resizable(Me)
        End Get
        Set(ByVal value As Boolean)
            WidgetControl.WidgetSharedLibrary.Resizable(Me) = value
        End Set
    End Property


    Property SystemMenu() As String() Implements WidgetControl.IDialogAttributes.SystemMenu
        Get
            Return WidgetControl.WidgetSharedLibrary.SystemMenu(Me)
        End Get
        Set(ByVal value As String())
            WidgetControl.WidgetSharedLibrary.SystemMenu(Me) = value
        End Set
    End Property

    ''' <summary>
    ''' Single-string view of the system menu: an empty menu reads as String.Empty, otherwise the
    ''' first entry; setting it replaces the whole menu with a one-item array.
    ''' </summary>
    Property S_SYS_MENU() As String Implements WidgetControl.IDialogAttributes.S_SYS_MENU
        Get

            If (SystemMenu.Length = 0) Then
                Return String.Empty
            End If

            Return SystemMenu(0)
        End Get
        Set(ByVal value As String)
            Dim menuValue As New System.Collections.Generic.List(Of String)

            menuValue.Add(value)

            SystemMenu = menuValue.ToArray
        End Set
    End Property

    ''' <summary>
    ''' The array form of the same menu, passed straight through to SystemMenu.
    ''' </summary>
    Property A_SYS_MENU() As String() Implements WidgetControl.IDialogAttributes.A_SYS_MENU
        Get
            Return SystemMenu
        End Get
        Set(ByVal value As String())
            SystemMenu = value
        End Set
    End Property


    ReadOnly Property SystemMenuCount() As Integer Implements WidgetControl.IDialogAttributes.SystemMenuCount
        Get
            Return WidgetControl.WidgetSharedLibrary.SystemMenuCount(Me)
        End Get
    End Property

    ReadOnly Property SystemMenuEvent() As Integer Implements WidgetControl.IDialogAttributes.SystemMenuEvent
        Get
            Return WidgetControl.WidgetSharedLibrary.SystemMenuEvent(Me)
        End Get
    End Property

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

#End Region

#Region "Public Properties and dumps"

    ''' <summary>
    ''' Acts only when the value changes, and then fits the dialog size to the image whichever way
    ''' it changed. With a 100 x 80 image and a frame without a label: width 100 + 4 * 4 = 116,
    ''' height 80 + 2 * 4 + 2 * 4 = 96. Without a frame: 102 x 82, one pixel each side for the
    ''' border.
    ''' </summary>
    Property AutoSize() As Boolean
        Get
            Return m_autoSize
        End Get
        Set(ByVal value As Boolean)
            If m_autoSize <> value Then
                m_autoSize = value
                If m_image IsNot Nothing Then
                    If m_Frame Then
                        WidgetControl.WidgetSharedLibrary.DialogWidth(Me) = m_image.Width + HALFFRAME * 4
                        WidgetControl.WidgetSharedLibrary.DialogHeight(Me) = m_image.Height + HALFFRAME * 2 + m_bottomSize * 2
                    Else
                        WidgetControl.WidgetSharedLibrary.DialogWidth(Me) = m_image.Width + 2
                        WidgetControl.WidgetSharedLibrary.DialogHeight(Me) = m_image.Height + 2
                    End If
                End If

                ' The rectangles are rebuilt directly because the dialog size may be unchanged, in
                ' which case no Resize event would come.
                safeSize = True
                WBitmap_Resize(Me, New EventArgs())

                Invalidate()
            End If
        End Set
    End Property

    <Editor(GetType(System.Windows.Forms.Design.FileNameEditor), _
            GetType(System.Drawing.Design.UITypeEditor))> _
    Property BitmapFile() As String
        Get
            Return m_bitmapFile
        End Get
        Set(ByVal value As String)
            m_bitmapFile = value

            ' The name is kept even when the file does not exist, and in that case the current
            ' image stays as it was. A load that throws is swallowed and keeps the image too.
            If System.IO.File.Exists(m_bitmapFile) Then

                Try
                    Dim loaded As Image
                    ' The test is case-insensitive and checks only the ending, so any name ending
                    ' in "xwd" goes to the XWD reader and everything else goes to
                    ' Image.FromStream.
                    If m_bitmapFile.ToLower.EndsWith("xwd") Then
                        loaded = XWDLibrary.read_xwd_file(m_bitmapFile)
                    Else
                        ' The file is only read. The image reads from its stream for as long as it
                        ' lives, so the stream is a copy in memory that stays open.
                        Dim fs As New MemoryStream(File.ReadAllBytes(m_bitmapFile))
                        loaded = Image.FromStream(fs)
                    End If

                    ' The old image is disposed only after the new one has loaded, so an exception
                    ' in either reader leaves the old image in place.
                    If (m_image IsNot Nothing) Then
                        m_image.Dispose()
                    End If
                    m_image = loaded

                    ' Same fitting as the AutoSize setter, but only while AutoSize is on.
                    If AutoSize AndAlso m_image IsNot Nothing Then
                        If m_Frame Then
                            WidgetControl.WidgetSharedLibrary.DialogWidth(Me) = m_image.Width + HALFFRAME * 4
                            WidgetControl.WidgetSharedLibrary.DialogHeight(Me) = m_image.Height + HALFFRAME * 2 + m_bottomSize * 2
                        Else
                            WidgetControl.WidgetSharedLibrary.DialogWidth(Me) = m_image.Width + 2
                            WidgetControl.WidgetSharedLibrary.DialogHeight(Me) = m_image.Height + 2
                        End If
                    End If

                    safeSize = True
                    WBitmap_Resize(Me, New EventArgs())

                    Invalidate()
                Catch ex As Exception
                End Try
            End If
        End Set
    End Property

    ''' <summary>
    ''' 0 when no image is loaded; BitmapWidth follows the same rule.
    ''' </summary>
    ReadOnly Property BitmapHeight() As Integer
        Get
            If m_image Is Nothing Then
                Return 0
            End If
            Return m_image.Height
        End Get
    End Property

    ReadOnly Property BitmapWidth() As Integer
        Get
            If m_image Is Nothing Then
                Return 0
            End If
            Return m_image.Width
        End Get
    End Property

    ''' <summary>
    ''' Stored by the shared library under Closable.
    ''' </summary>
    Property Closeable() As Boolean
        Get
            Return WidgetControl.WidgetSharedLibrary.Closable(Me)
        End Get
        Set(ByVal Value As Boolean)
            WidgetControl.WidgetSharedLibrary.Closable(Me) = Value
        End Set
    End Property

    ''' <summary>
    ''' The value is the output file path. A Transparent dialog lets the user pick a region, and
    ''' that rectangle is copied straight from the screen into a bitmap of the same size. A
    ''' zero-sized pick makes the Bitmap constructor throw, and that exception, like any other here,
    ''' is swallowed with no file written.
    ''' </summary>
    WriteOnly Property DumpArea() As String
        Set(ByVal value As String)
            Try
                Dim picker As New Transparent
                picker.ShowDialog()
                Dim area As Rectangle
                area = picker.ResultRectangle

                Using bmap As New Bitmap(area.Width, area.Height)
                    Using gfx As Graphics = Graphics.FromImage(bmap)

                        ' CopyFromScreen takes screen coordinates, so ResultRectangle is used as a
                        ' screen rectangle and drawn at 0,0 in the bitmap.
                        gfx.CopyFromScreen(area.X, area.Y, 0, 0, bmap.Size)
                        ' This compares against the upper-case value stored by DumpFormat.
                        ' Anything else, including an unset format, is saved as BMP.
                        If m_dumpFormat = "XWD" Then
                            XWDLibrary.Write_XWD_File(bmap, value)
                        Else
                            bmap.Save(value, ImageFormat.Bmp)
                        End If
                    End Using
                End Using
            Catch ex As Exception
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Accepts XWD or BMP in any case and stores it upper-cased; any other value is ignored and the
    ''' previous format stays.
    ''' </summary>
    Property DumpFormat() As String
        Get
            Return m_dumpFormat
        End Get
        Set(ByVal value As String)
            If value.ToUpper() = "XWD" OrElse value.ToUpper = "BMP" Then
                m_dumpFormat = value.ToUpper
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only records the output path and starts the capture; the file is written by
    ''' m_screenCapture_Done using the format set at that time. A second call before Done replaces
    ''' the capture, so only the newer one writes the file.
    ''' </summary>
    WriteOnly Property DumpWindow() As String
        Set(ByVal value As String)
            Try
                m_dumpName = value
                ' The following will do everything in the class CaptureWindow
                m_screenCapture = New CaptureWindow(Me.TopLevelControl)
            Catch ex As Exception
            End Try
        End Set
    End Property

    ''' <summary>
    ''' The setter builds the font from a spec string, stores the Font object for drawing and keeps
    ''' the native handle so the getter can describe the same font.
    ''' </summary>
    Property FONTS() As String
        Get
            Return WidgetControl.WidgetManagement.WidgetGetFontSpec(m_hFont)

        End Get
        Set(ByVal value As String)
            Dim hFont As System.IntPtr
            Dim fnt As Font = WidgetControl.WidgetManagement.WidgetCreateFont(value, hFont)
            Font = fnt
            m_hFont = hFont
        End Set
    End Property


    ''' <summary>
    ''' Replaces the base Font for this class: it only stores m_font, which OnPaint uses for the
    ''' caption, and leaves the base control's Font unchanged.
    ''' </summary>
    Property Font() As Font
        Get
            Return m_font
        End Get
        Set(ByVal value As Font)
            m_font = value
        End Set
    End Property

    ''' <summary>
    ''' Turning the frame on sets Padding to one and a half font heights, rounded to an integer. The
    ''' frame geometry itself comes from HALFFRAME and m_bottomSize through WBitmap_Resize and
    ''' OnPaint.
    ''' </summary>
    Property Frame() As Boolean
        Get
            Return m_Frame
        End Get
        Set(ByVal value As Boolean)
            m_Frame = value

            If value Then
                Padding = New Padding(m_font.Height * 1.5)
            Else
                Padding = New Padding(0)
            End If

            ' Refits the dialog size so the image keeps its own size inside the frame bands, as in
            ' the AutoSize setter.
            If AutoSize AndAlso m_image IsNot Nothing Then
                If m_Frame Then
                    WidgetControl.WidgetSharedLibrary.DialogWidth(Me) = m_image.Width + HALFFRAME * 4
                    WidgetControl.WidgetSharedLibrary.DialogHeight(Me) = m_image.Height + HALFFRAME * 2 + m_bottomSize * 2
                Else
                    WidgetControl.WidgetSharedLibrary.DialogWidth(Me) = m_image.Width + 2
                    WidgetControl.WidgetSharedLibrary.DialogHeight(Me) = m_image.Height + 2
                End If
            End If

            safeSize = True
            WBitmap_Resize(Me, New EventArgs())

            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' A non-empty label widens the bottom bands to hold the caption. FontHeight here is the base
    ''' control's font height, not m_font's: at 16 the bands become 16 * 3 / 4 = 12, so a framed 100
    ''' x 80 image gives a height of 80 + 8 + 24 = 112.
    ''' </summary>
    Property Label() As String
        Get
            Return m_label
        End Get
        Set(ByVal value As String)
            m_label = value

            If Not String.IsNullOrEmpty(Label) Then
                m_bottomSize = FontHeight * 3 / 4
            Else
                m_bottomSize = HALFFRAME
            End If

            If AutoSize AndAlso m_image IsNot Nothing Then
                If m_Frame Then
                    WidgetControl.WidgetSharedLibrary.DialogWidth(Me) = m_image.Width + HALFFRAME * 4
                    WidgetControl.WidgetSharedLibrary.DialogHeight(Me) = m_image.Height + HALFFRAME * 2 + m_bottomSize * 2
                Else
                    WidgetControl.WidgetSharedLibrary.DialogWidth(Me) = m_image.Width + 2
                    WidgetControl.WidgetSharedLibrary.DialogHeight(Me) = m_image.Height + 2
                End If
            End If

            safeSize = True
            WBitmap_Resize(Me, New EventArgs())

            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Always reads 256 and ignores any value written.
    ''' </summary>
    Property MaxPens() As Integer
        Get
            Return 256
        End Get
        Set(ByVal Value As Integer)
        End Set
    End Property

    ''' <summary>
    ''' Returns the live array, so its values change on the next click over an image.
    ''' </summary>
    ReadOnly Property MouseClick() As Integer()
        Get
            Return m_mouseClick
        End Get
    End Property

    Property Pen() As System.Drawing.Color
        Get
            Return m_pen
        End Get
        Set(ByVal Value As System.Drawing.Color)
            m_pen = Value
        End Set
    End Property

    ''' <summary>
    ''' The count of entries in the image's colour palette, or 0 with no image.
    ''' </summary>
    ReadOnly Property PensNeeded() As Integer
        Get
            If m_image Is Nothing Then
                Return 0
            End If
            Return m_image.Palette.Entries.Length
        End Get
    End Property

    ''' <summary>
    ''' Hidden from property browsers; always reads False and ignores any value written.
    ''' </summary>
    <Browsable(False)> Property RetainRaster() As Boolean
        Get
            Return False
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' When framed, eight four-sided polygons are drawn: an outer ring from the edge inward by
    ''' HALFFRAME at the top and sides and by m_bottomSize at the bottom, and an inner ring of the
    ''' same widths inside it. The outer ring is light on top and left and dark on bottom and right,
    ''' and the inner ring is the other way round.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(pe)

        If Frame Then
            ' Nice borders with some effects. Might look a little strange
            ' with a 3D pushbutton scheme
            Dim baseColor As Color = Color.Gray
            Dim lightColor As Color = ControlPaint.Light(baseColor, 0.5F)
            Dim lightColor2 As Color = ControlPaint.Light(baseColor, 0.9F)
            Dim darkColor As Color = ControlPaint.Dark(baseColor, 0.01F)

            ' All four brushes span the whole m_clientRect, so each gradient runs across the full
            ' control rather than across a single band.
            Dim topleftBrush As New LinearGradientBrush(m_clientRect, lightColor, lightColor2, LinearGradientMode.Vertical)
            Dim bottomRightBrush As New LinearGradientBrush(m_clientRect, darkColor, baseColor, LinearGradientMode.Vertical)
            Dim topRightBrush As New LinearGradientBrush(m_clientRect, lightColor, lightColor2, LinearGradientMode.Horizontal)
            Dim bottomLeftBrush As New LinearGradientBrush(m_clientRect, darkColor, baseColor, LinearGradientMode.Horizontal)

            ' A triangular blend centred at 0.5 puts the second colour in the middle of the span
            ' and the first colour at both ends.
            topleftBrush.SetBlendTriangularShape(0.5F)
            bottomRightBrush.SetBlendTriangularShape(0.5F)
            topRightBrush.SetBlendTriangularShape(0.5F)
            bottomLeftBrush.SetBlendTriangularShape(0.5F)

            Dim gfx As Graphics = pe.Graphics

            ' Outer left band. With m_clientRect at 0,0,115,95 and m_bottomSize 4 its corners are
            ' (0,0), (4,4), (4,91) and (0,95).
            Dim regPts() As Point = New Point(3) {}
            regPts(0) = New Point(m_clientRect.X, m_clientRect.Y)
            regPts(1) = New Point(m_clientRect.X + HALFFRAME, m_clientRect.Y + HALFFRAME)
            regPts(2) = New Point(m_clientRect.X + HALFFRAME, m_clientRect.Bottom - m_bottomSize)
            regPts(3) = New Point(m_clientRect.X, m_clientRect.Bottom)
            gfx.FillPolygon(topleftBrush, regPts)

            regPts = New Point(3) {}
            regPts(0) = New Point(m_clientRect.X, m_clientRect.Y)
            regPts(1) = New Point(m_clientRect.Right, m_clientRect.Y)
            regPts(2) = New Point(m_clientRect.Right - HALFFRAME, m_clientRect.Y + HALFFRAME)
            regPts(3) = New Point(m_clientRect.X + HALFFRAME, m_clientRect.Y + HALFFRAME)
            gfx.FillPolygon(topRightBrush, regPts)

            regPts = New Point(3) {}
            regPts(0) = New Point(m_clientRect.X, m_clientRect.Bottom)
            regPts(1) = New Point(m_clientRect.Right, m_clientRect.Bottom)
            regPts(2) = New Point(m_clientRect.Right - HALFFRAME, m_clientRect.Bottom - m_bottomSize)
            regPts(3) = New Point(m_clientRect.X + HALFFRAME, m_clientRect.Bottom - m_bottomSize)
            gfx.FillPolygon(bottomLeftBrush, regPts)

            regPts = New Point(3) {}
            regPts(0) = New Point(m_clientRect.Right, m_clientRect.Y)
            regPts(1) = New Point(m_clientRect.Right, m_clientRect.Bottom)
            regPts(2) = New Point(m_clientRect.Right - HALFFRAME, m_clientRect.Bottom - m_bottomSize)
            regPts(3) = New Point(m_clientRect.Right - HALFFRAME, m_clientRect.Y + HALFFRAME)
            gfx.FillPolygon(bottomRightBrush, regPts)

            regPts = New Point(3) {}
            ' Inner left band, drawn with a dark brush so it reads as sunken against the light
            ' outer band.
            regPts(0) = New Point(m_clientRect.X + HALFFRAME, m_clientRect.Y + HALFFRAME)
            regPts(1) = New Point(m_clientRect.X + 2 * HALFFRAME, m_clientRect.Y + 2 * HALFFRAME)
            regPts(2) = New Point(m_clientRect.X + 2 * HALFFRAME, m_clientRect.Bottom - m_bottomSize * 2)
            regPts(3) = New Point(m_clientRect.X + HALFFRAME, m_clientRect.Bottom - m_bottomSize)
            gfx.FillPolygon(bottomRightBrush, regPts)

            regPts = New Point(3) {}
            regPts(0) = New Point(m_clientRect.X + HALFFRAME, m_clientRect.Y + HALFFRAME)
            regPts(1) = New Point(m_clientRect.Right - HALFFRAME, m_clientRect.Y + HALFFRAME)
            regPts(2) = New Point(m_clientRect.Right - 2 * HALFFRAME, m_clientRect.Y + 2 * HALFFRAME)
            regPts(3) = New Point(m_clientRect.X + 2 * HALFFRAME, m_clientRect.Y + 2 * HALFFRAME)
            gfx.FillPolygon(bottomLeftBrush, regPts)

            regPts = New Point(3) {}
            ' Inner bottom band, running from Bottom - m_bottomSize up to Bottom - 2 *
            ' m_bottomSize, so a label makes it taller.
            regPts(0) = New Point(m_clientRect.X + HALFFRAME, m_clientRect.Bottom - m_bottomSize)
            regPts(1) = New Point(m_clientRect.Right - HALFFRAME, m_clientRect.Bottom - m_bottomSize)
            regPts(2) = New Point(m_clientRect.Right - 2 * HALFFRAME, m_clientRect.Bottom - m_bottomSize * 2)
            regPts(3) = New Point(m_clientRect.X + 2 * HALFFRAME, m_clientRect.Bottom - m_bottomSize * 2)
            gfx.FillPolygon(topRightBrush, regPts)

            regPts = New Point(3) {}
            regPts(0) = New Point(m_clientRect.Right - HALFFRAME, m_clientRect.Y + HALFFRAME)
            regPts(1) = New Point(m_clientRect.Right - HALFFRAME, m_clientRect.Bottom - m_bottomSize)
            regPts(2) = New Point(m_clientRect.Right - 2 * HALFFRAME, m_clientRect.Bottom - m_bottomSize * 2)
            regPts(3) = New Point(m_clientRect.Right - 2 * HALFFRAME, m_clientRect.Y + 2 * HALFFRAME)
            gfx.FillPolygon(topRightBrush, regPts)

            ' The outlines are drawn last so they sit on top of the bevel polygons.
            gfx.DrawRectangle(SystemPens.WindowFrame, m_clientRect)
            gfx.DrawRectangle(SystemPens.WindowFrame, m_imageRect)

            If Not String.IsNullOrEmpty(Label) Then
                ' The width is estimated as the font's character width times the text length times
                ' 1.5. For example, a width of 7 and the text "Photo" give 52.5, which becomes 52
                ' when stored as an Integer.
                Dim labelWidth As Integer = WidgetControl.CustomDrawing.FontWidth(Me, Font) * Label.Length * 1.5

                Dim labelHeight As Integer = WidgetControl.CustomDrawing.FontHeight(Me, Font)
                'I have no idea why the extra spacing needs to be added the height coming off the PB initialization doesn't seem right....
                Dim r As New Rectangle(m_clientRect.Width / 2 - labelWidth / 2, m_clientRect.Bottom - m_bottomSize - (labelHeight * 1.2) / 2, labelWidth, labelHeight * 1.2)

                Dim labelBrush As New LinearGradientBrush(r, Color.White, Color.LightGray, LinearGradientMode.Horizontal)
                Try
                    gfx.FillRectangle(labelBrush, r)

                    ' One line only, centred both ways, with an ellipsis when the caption is wider
                    ' than the box.
                    Using sf As New StringFormat(StringFormatFlags.NoWrap)

                        sf.Alignment = StringAlignment.Center
                        sf.LineAlignment = StringAlignment.Center
                        sf.Trimming = StringTrimming.EllipsisCharacter

                        Using textBrush As New SolidBrush(Pen)
                            gfx.DrawString(Label, Font, textBrush, r, sf)
                        End Using

                    End Using
                Finally
                    If (labelBrush IsNot Nothing) Then
                        labelBrush.Dispose()
                    End If
                End Try
            End If

            topleftBrush.Dispose()
            bottomRightBrush.Dispose()
            topRightBrush.Dispose()
            bottomLeftBrush.Dispose()

        ElseIf m_border Then
            ' Without a frame, the shared drawing code draws the plain border around the same
            ' outer rectangle.
            WidgetControl.CustomDrawing.RenderBorder(pe.Graphics, New Rectangle(m_clientRect.X, m_clientRect.Y, m_clientRect.Width, m_clientRect.Height), Color.Empty)
        End If

        ' In both branches the image is scaled to fill m_imageRect, so without AutoSize it
        ' stretches or shrinks with the control.
        If m_image IsNot Nothing Then
            If AutoSize Then
                pe.Graphics.DrawImage(m_image, m_imageRect)
            Else
                pe.Graphics.DrawImage(m_image, m_imageRect)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Runs when the capture started by DumpWindow finishes; it saves to the path stored by
    ''' DumpWindow, as XWD when that is the current format and as BMP otherwise, then drops the
    ''' capture reference.
    ''' </summary>
    Private Sub m_screenCapture_Done(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_screenCapture.Done
        If m_screenCapture IsNot Nothing Then
            If m_dumpFormat = "XWD" Then
                XWDLibrary.Write_XWD_File(m_screenCapture.Image, m_dumpName)
            Else
                m_screenCapture.Image.Save(m_dumpName, ImageFormat.Bmp)
            End If

            m_screenCapture = Nothing
        End If
    End Sub
#End Region

#Region "Widget Callback Functions"
    ''' <summary>
    ''' Lays out the outer rectangle (frame or border) and the image rectangle for the current size.
    ''' The frame takes two HALFFRAME bands on the top and sides and two m_bottomSize bands at the
    ''' bottom; without a frame the image sits one pixel inside the border. The setters that fit
    ''' the size to the image set safeSize and call this directly; it is cleared once the
    ''' rectangles match that size.
    ''' </summary>
    Private Sub WBitmap_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Dim w As Integer = ClientSize.Width
        Dim h As Integer = ClientSize.Height

        ' One pixel is taken off each dimension because DrawRectangle draws the right and bottom
        ' edges at X + Width and Y + Height, which would otherwise fall outside the client area.
        m_clientRect = New Rectangle(0, 0, w - 1, h - 1)
        If m_Frame Then
            ' For a 116 x 96 client area with m_bottomSize 4 this gives an image rectangle of 8,
            ' 8, 100, 80, matching what AutoSize produces.
            m_imageRect = New Rectangle(2 * HALFFRAME, 2 * HALFFRAME, w - 4 * HALFFRAME, h - 2 * HALFFRAME - 2 * m_bottomSize)
        Else
            m_imageRect = New Rectangle(1, 1, w - 2, h - 2)
        End If
        safeSize = False
    End Sub

    ''' <summary>
    ''' Releases the image owned by the control.
    ''' </summary>
    Private Sub WBitmap_Disposed(ByVal sender As Object, ByVal e As System.EventArgs)
        '     Dispose of the bitmap.
        If (m_image IsNot Nothing) Then
            m_image.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Only a right click shows help, and only when the widget manager allows right-click help.
    ''' </summary>
    Private Sub WBitmap_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = MouseButtons.Right AndAlso WidgetControl.WidgetManagement.ShowContextHelpOnRightClick() Then
            WidgetControl.WidgetSharedLibrary.ShowContextHelp(Me, WidgetName)
        End If
    End Sub

    ''' <summary>
    ''' Clicks of any button count, but only while an image is loaded. With a frame the position is
    ''' shifted by FRAMESIZE so it is relative to the image's top-left corner: a click at (58, 30)
    ''' is stored as (50, 22). Without a frame there is no shift. Clicks outside the image can give
    ''' negative values or values beyond the image size.
    ''' </summary>
    Protected Overloads Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        If m_image IsNot Nothing Then
            m_mouseClick(0) = e.X
            m_mouseClick(1) = e.Y

            If m_Frame Then
                m_mouseClick(0) -= FRAMESIZE
                m_mouseClick(1) -= FRAMESIZE
            End If

            ' Reports the click to the widget manager, which can then read MouseClick for the
            ' stored position.
            WidgetControl.WidgetManagement.BPW_log_event(Me, 0, "MOUSE CLICKED")
        End If

        MyBase.OnMouseUp(e)
    End Sub
    ''' <summary>
    ''' Marking F1 as an input key makes sure the key reaches OnKeyDown instead of being handled
    ''' elsewhere.
    ''' </summary>
    Protected Overrides Function IsInputKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        If keyData = Keys.F1 Then
            Return True
        End If

        Return MyBase.IsInputKey(keyData)
    End Function
    ''' <summary>
    ''' Shows context help for F1 when the widget manager allows it, then lets the base class handle
    ''' the key as usual.
    ''' </summary>
    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        If (e.KeyData = Keys.F1) AndAlso WidgetControl.WidgetManagement.ShowContextHelpOnF1() Then
            WidgetControl.WidgetSharedLibrary.ShowContextHelp(Me, WidgetName)
        End If

        MyBase.OnKeyDown(e)
    End Sub

#End Region

#Region "Widget Event functions"
#Region "Event Calls"

#End Region

#End Region
#Region "Sample - User Methods"

#End Region

End Class
