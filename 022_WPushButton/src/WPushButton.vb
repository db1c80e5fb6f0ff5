Imports System.ComponentModel
Imports WidgetControl

#Region "WIDGET INFORMATION"
'****************************************************************************************
'*                                                         WIDGET INFORMATION BLOCK SECTION 
'*
'* File            :  WPushButton.vb
'*
'* Purpose         :  WPushButton class definition
'*
'* Editor          :  Visual Studio 2008 (Version 9)
'*
'* Created On      :  6/30/2008
'*
'* Tabs            :  Not used
'*
'****************************************************************************************
#End Region

<System.Drawing.ToolboxBitmap(GetType(System.Windows.Forms.Button))> _
Public Class WPushButton
    Inherits System.Windows.Forms.Button
    Implements ICustomTypeDescriptor, IWidget, IGenericAttributes, IDialogAttributes

    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA1811:AvoidUncalledPrivateCode")> _
    Public Sub New()
        MyBase.New()

        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ForeColor = System.Drawing.SystemColors.ControlText
        ' UserPaint hands all drawing to OnPaint, and double buffering avoids flicker while the
        ' button state changes on mouse and focus events.
        Me.SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)
        Me.DoubleBuffered = True
        ' NoWrap together with centring on both axes keeps a label on one line in the middle of
        ' the button. The format is released in the Disposed handler.
        m_stringFormat = New StringFormat(StringFormatFlags.NoWrap)
        m_stringFormat.Alignment = StringAlignment.Center
        m_stringFormat.LineAlignment = StringAlignment.Center
        m_stringFormat.Trimming = StringTrimming.None
        ' Until a label or state is set, the button shows its widget name.
        MyBase.Text = WPushButton.WidgetName

    End Sub

    Public Sub Initialize() Implements IWidget.Initialize
        Title = "PushButton"
        If WidgetSharedLibrary.IsLevel0Widget(Me) Then
            ' A button that is a level-0 widget gets 13 columns, an embedded one 10, and both get
            ' a single row.
            Columns = 13
        Else
            Columns = 10
        End If
        WidgetSharedLibrary.DialogRows(Me) = 1
        'TabStop should be true by default.
        Me.TabStop = True
    End Sub

    Private ReadOnly Property ImmediateParentForm() As Form
        Get
            Return FindForm
        End Get
    End Property

#Region " WIDGET CODE BLOCK SECTION "

    '================================ IWidget Interface Method Implementation  =================

    ' NOTE: If possible, these methods should contain *no* business logic and delegate
    '          the calls to the common WidgetSharedLibrary implementation.

    Public Property ID() As Short Implements IWidget.ID
        Get
            Return m_ID
        End Get
        Set(ByVal value As Short)
            m_ID = value
        End Set
    End Property
    ' Added for compatibility reasons.  This is the same as ID
    Private m_ID As Short

    Public Property SysID() As Short Implements IWidget.SysID
        Get
            Return m_SysID
        End Get
        Set(ByVal value As Short)
            m_SysID = value
        End Set
    End Property
    ' Added for compatibility reasons.  
    Private m_SysID As Short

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
    Public Function AddToParent(ByVal parent As Object) As Errors Implements IWidget.AddToParent
        ' Adding this widget to a parent is always refused.
        Return Errors.ParentWidgetDoesNotSupportChild
    End Function

    Public Shared ReadOnly Property WidgetName() As String
        Get
            Return "PushButton"
        End Get
    End Property

    Public Shared Function DoThis() As Integer
        Return 1
    End Function

    ' methods
    Private VisibleProperties() As String = _
        {"Background", _
         "Border", _
         "Columns", _
         "Closeable", _
         "Font", _
         "Height", _
         "HelpFile", _
         "HelpTopic", _
         "InsideHeight", _
         "InsideWidth", _
         "Label", _
         "Labels", _
         "Maximizable", _
         "Minimizable", _
         "Movable", _
         "PanelDefault", _
         "Pen", _
         "Resizable", _
         "RestoreScreen", _
         "Sensitive", _
         "StackingOrder", _
         "State", _
         "States", _
         "SystemMenu", _
         "SystemMenuCount", _
         "SystemMenuEvent", _
         "TabStop", _
         "Title", _
         "UserData", _
         "Version", _
         "Visible", _
         "Width", _
         "X", _
         "Y", _
         "Location", _
         "Size", _
         "Parent"}
    Public ReadOnly Property PropertyNames() As String() Implements IWidget.PropertyNames
        Get
            ' This returns the field's own array, so changes made through it also change what
            ' FilterProperties lets through.
            PropertyNames = VisibleProperties
        End Get
    End Property

    ' Indicates if the particular property name can be found in the command controls.
    Private Function FilterProperties(ByVal pdc As System.ComponentModel.PropertyDescriptorCollection) As System.ComponentModel.PropertyDescriptorCollection
        Dim lpdc As New System.ComponentModel.PropertyDescriptorCollection(New System.ComponentModel.PropertyDescriptor() {})
        Dim props As New List(Of String)
        ' Only properties named in VisibleProperties are exposed through the type descriptor. A
        ' new public property stays hidden from property grids until its name is added here.
        For Each prop As String In VisibleProperties
            props.Add(prop)
        Next

        For Each pd As System.ComponentModel.PropertyDescriptor In pdc
            If props.Contains(pd.Name) Then
                lpdc.Add(pd)
            End If
        Next
        Return lpdc
    End Function
    Public Function GetAttributes() As AttributeCollection Implements ICustomTypeDescriptor.GetAttributes
        ' Each TypeDescriptor call passes True to skip this class's own ICustomTypeDescriptor.
        ' Without it, each of these calls would land back in the same method.
        Return TypeDescriptor.GetAttributes(Me, True)
    End Function

    Public Function GetClassName() As String Implements ICustomTypeDescriptor.GetClassName
        Return TypeDescriptor.GetClassName(Me, True)
    End Function

    Public Function GetComponentName() As String Implements ICustomTypeDescriptor.GetComponentName
        Return TypeDescriptor.GetComponentName(Me, True)
    End Function

    Function GetConverter() As TypeConverter Implements ICustomTypeDescriptor.GetConverter
        Return TypeDescriptor.GetConverter(Me, True)
    End Function

    Function GetDefaultEvent() As EventDescriptor Implements ICustomTypeDescriptor.GetDefaultEvent
        Return TypeDescriptor.GetDefaultEvent(Me, True)
    End Function

    Function GetDefaultProperty() As PropertyDescriptor Implements ICustomTypeDescriptor.GetDefaultProperty
        Return TypeDescriptor.GetDefaultProperty(Me, True)
    End Function

    Function GetEditor(ByVal editorBaseType As System.Type) As Object Implements ICustomTypeDescriptor.GetEditor
        Return TypeDescriptor.GetEditor(Me, editorBaseType, True)
    End Function

    Function GetEvents(ByVal attributes() As System.Attribute) As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, attributes, True)
    End Function

    Function GetEvents() As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, True)
    End Function

    Function GetProperties(ByVal attributes() As System.Attribute) As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
        Return FilterProperties(TypeDescriptor.GetProperties(Me, attributes, True))
    End Function

    Function GetProperties() As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
        Return FilterProperties(TypeDescriptor.GetProperties(Me, True))
    End Function
    Function GetPropertyOwner(ByVal pd As PropertyDescriptor) As Object Implements ICustomTypeDescriptor.GetPropertyOwner
        Return Me
    End Function

    ' Properties 
    Public Property Background() As System.Drawing.Color Implements IGenericAttributes.Background
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            MyBase.BackColor = value
        End Set
    End Property

    Public Property Border() As Boolean Implements IGenericAttributes.Border
        Get
            Return m_border
        End Get
        Set(ByVal value As Boolean)
            m_border = value
            ' This repaints so that the border change shows at once.
            Invalidate()
        End Set
    End Property
    Private m_border As Boolean = True

    Public Property Focus() As Boolean Implements IGenericAttributes.Focus
        Get
            Return MyBase.Focused
        End Get
        Set(ByVal value As Boolean)
            ' A ContainedForm takes the request through ApplicationFocus. Any other form is only
            ' focused when the value is True, so False does nothing there.
            Dim f As ContainedForm = TryCast(ImmediateParentForm, ContainedForm)
            If Not f Is Nothing Then
                f.ApplicationFocus = value
            ElseIf value AndAlso ImmediateParentForm IsNot Nothing Then
                ImmediateParentForm.Focus()
            End If
        End Set
    End Property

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
    Private m_helpFile As String
    Public Property HelpTopic() As String Implements IGenericAttributes.HelpTopic
        Get
            Return m_helpTopic
        End Get
        Set(ByVal value As String)
            m_helpTopic = value
        End Set
    End Property
    Private m_helpTopic As String

    Public ReadOnly Property InsideHeight() As Integer Implements IGenericAttributes.InsideHeight
        Get
            Dim insideHeightValue As Integer = ClientSize.Height
            If WidgetSharedLibrary.IsLevel0Widget(Me) Then
                ' A level-0 widget reports the client size of its form rather than of the button.
                insideHeightValue = ImmediateParentForm.ClientSize.Height
            End If
            Return insideHeightValue
        End Get
    End Property

    Public ReadOnly Property InsideWidth() As Integer Implements IGenericAttributes.InsideWidth
        Get
            Dim insideWidthValue As Integer = ClientSize.Width
            If WidgetSharedLibrary.IsLevel0Widget(Me) Then
                insideWidthValue = ImmediateParentForm.ClientSize.Width
            End If
            Return insideWidthValue
        End Get
    End Property

    Public Property RestoreScreen() As Boolean Implements IGenericAttributes.RestoreScreen
        Get
            ' This always reads False. Values written to it are discarded.
            Return False
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    Public Property StackingOrder() As Integer Implements IGenericAttributes.StackingOrder
        Get
            ' The stacking order is the index in the parent's Controls list. With no parent the
            ' getter returns the Integer default of 0, and the setter does nothing.
            If Not Parent Is Nothing AndAlso Not Parent.Controls Is Nothing Then
                Return Parent.Controls.IndexOf(Me)
            End If
        End Get
        Set(ByVal value As Integer)
            If Not Parent Is Nothing Then
                Parent.Controls.SetChildIndex(Me, value)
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
    Private m_userData As String  ' holds data from user.  Not used by us.

    Private Const m_Version As String = "10.0"
    Public ReadOnly Property Version() As String Implements IGenericAttributes.Version
        Get
            ' The version is fixed at "10.0" for every instance.
            Return m_Version
        End Get
    End Property

    Public Property Visible() As Boolean Implements IGenericAttributes.Visible
        Get
            Return WidgetSharedLibrary.Visible(Me)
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


    '================================ IDialogAttributes Interface Method Implementation  =================


    Private m_hFont As IntPtr 'font handle for internal widget use.  Not Used by programmers

    Public Property FONTS() As String
        Get
            Return WidgetManagement.WidgetGetFontSpec(m_hFont)
        End Get
        Set(ByVal value As String)
            Dim lhFont As IntPtr
            ' WidgetCreateFont returns the handle through lhFont. The handle is stored so that the
            ' FONTS getter can report the spec of the last font set.
            Font = WidgetManagement.WidgetCreateFont(value, lhFont)
            m_hFont = lhFont
        End Set
    End Property

    Public Overrides Property Font() As System.Drawing.Font
        Get
            Return MyBase.Font
        End Get
        Set(ByVal value As System.Drawing.Font)
            MyBase.Font = value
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

    ' Note:  One property can be set, get with multiple values.  System Menu is packaged 
    '   as a S_ and A_ variable.
    Public Property SystemMenu() As String() Implements IDialogAttributes.SystemMenu
        Get
            Return WidgetSharedLibrary.SystemMenu(Me)
        End Get
        Set(ByVal value As String())
            WidgetSharedLibrary.SystemMenu(Me) = value
        End Set
    End Property
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
    Public Property S_SYS_MENU() As String Implements IDialogAttributes.S_SYS_MENU
        Get
            ' An empty system menu reads as an empty string.
            If SystemMenu.Length = 0 Then Return String.Empty
            Return SystemMenu(0)
        End Get
        Set(ByVal value As String)
            Dim lstMenu As New List(Of String)
            ' Setting the single-item form replaces the whole menu with just this one entry.
            lstMenu.Add(value)
            SystemMenu = lstMenu.ToArray
        End Set
    End Property
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
    Public Property A_SYS_MENU() As String() Implements IDialogAttributes.A_SYS_MENU
        Get
            Return SystemMenu
        End Get
        Set(ByVal value As String())
            SystemMenu = value
        End Set
    End Property

    Public ReadOnly Property SystemMenuCount() As Integer Implements IDialogAttributes.SystemMenuCount
        Get
            Return WidgetSharedLibrary.SystemMenuCount(Me)
        End Get
    End Property

    Public ReadOnly Property SystemMenuEvent() As Integer Implements IDialogAttributes.SystemMenuEvent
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

    Public Property Label() As String
        Get
            Return Me.Text
        End Get
        Set(ByVal value As String)
            ' The Labels getter is used so that a missing array is created first. The text is then
            ' written into the slot for the current zero-based state.
            Labels(m_State) = value
            Me.Text = m_Labels(m_State)
        End Set
    End Property

    Private Const c_MaxStates As Integer = 256
    Private m_Labels() As String 'Labels is an array of strings used to create a multi state button.
    Public Property Labels() As String()
        Get
            If m_Labels Is Nothing Then
                ' On first read, the array is seeded with the current text as a single label.
                m_Labels = New String() {Label}
            End If
            Return m_Labels
        End Get
        Set(ByVal value() As String)
            ' Lists longer than 256 entries are rejected whole and nothing changes, so the label
            ' cap matches the States limit.
            If value.Length > c_MaxStates Then
                WidgetManagement.Report_Error(Errors.ValueOutOfRange)
                Return
            End If
            ' With no array yet, or a longer incoming list, the caller's array itself becomes
            ' m_Labels. Otherwise the existing array is reused and keeps its length.
            If m_Labels Is Nothing Then
                m_Labels = value
            ElseIf (value.Length > m_Labels.Length) Then
                m_Labels = value 'If there are more labels then we need more space so reallocate.
            Else
                'Previous value array length >= new value array lenght. Reuse the previous
                'array by copying the values into it.
                For i As Integer = 0 To value.Length - 1
                    ' Only entries below States are copied. With States = 2 and three incoming
                    ' labels on a three-slot array, slot 2 keeps its old text.
                    If (i < States) Then
                        'Set the Labels indexed by i to the values indexed by i.
                        m_Labels(i) = value(i)
                    End If
                Next
            End If

            ' The label of the zero-based State is shown; when State is past the array's end, the
            ' first label is shown.
            If m_State < m_Labels.Length Then
                'Set the current Label to the current state.
                Text = m_Labels(m_State)
            Else
                Text = m_Labels(0)
            End If
        End Set
    End Property

    ' This property turns the pushbutton into a panel default.
    Public Property PanelDefault() As Boolean
        Get
            ' On a level-0 widget this property is not usable, so it reports an error and reads as
            ' False.
            If WidgetSharedLibrary.IsLevel0Widget(Me) Then
                WidgetManagement.Report_Error(Errors.AttributeNotAvailableToLevelZ)
                ' BPW should report an error message "Error: In WPushButton.PanelDefault, this property is not usable when the pushbutton is a level-0 widget."                
                Return False
            End If
            'Properly determin the form upon which the label exists.
            Dim fm As Form = ImmediateParentForm()
            ' The button is the panel default only while it is its form's AcceptButton.
            If (fm.AcceptButton IsNot Nothing AndAlso fm.AcceptButton Is Me) Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal value As Boolean)
            Dim fm As Form
            If WidgetSharedLibrary.IsLevel0Widget(Me) Then
                WidgetManagement.Report_Error(Errors.AttributeNotAvailableToLevelZ)
                ' BPW should report an error message "Error: In WPushButton.PanelDefault, this property is not usable when the pushbutton is a level-0 widget."
                Return
            End If
            fm = ImmediateParentForm()
            If value Then
                fm.AcceptButton = Me
            Else
                ' Clearing sets the form's AcceptButton to Nothing, even if some other button
                ' currently holds it.
                fm.AcceptButton = Nothing
            End If

        End Set
    End Property


    ' Sets the color of the label.
    Public Property Pen() As System.Drawing.Color
        Get
            Return MyBase.ForeColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            MyBase.ForeColor = value
        End Set
    End Property

    ' Determines if the button can been clicked on and if it is 
    '  enabled or disabled.
    Public Property Sensitive() As Boolean
        Get
            Return Enabled
        End Get
        Set(ByVal value As Boolean)
            Me.Enabled = value
            If value = False Then
                ' Inactive makes OnPaint draw the label in the lightened colour.
                m_bstate = ButtonState.Inactive
            Else
                m_bstate = ButtonState.Normal
            End If
            Invalidate()
        End Set
    End Property

    ' Working with multi state button - Hence need to set state to the next button state, out of multiple states.
    Private m_State As Integer
    <System.ComponentModel.DefaultValue(0)> _
    Public Property State() As Integer
        Get
            Return m_State
        End Get
        Set(ByVal value As Integer)
            ' This code allows the user to select which state they want to 
            '  the button to display.
            If value < 0 Or value >= States Then
                WidgetManagement.Report_Error(Errors.ValueOutOfRange)
                Return
            End If
            m_State = value
            ' This shows the label for the new state, so State and the visible text move together.
            Text = Labels(m_State)
        End Set
    End Property

    ' Working with multi state button - Hence need to specify the no of states, to calculate the order of labels to be displayed.
    Private m_States As Integer = 1
    <System.ComponentModel.DefaultValue(1)> _
    Public Property States() As Integer
        Get
            Return m_States
        End Get
        Set(ByVal value As Integer)
            Dim newLabels() As String
            ' Error when count < 1 or count > 256
            If value < 1 Or value > c_MaxStates Then
                WidgetManagement.Report_Error(Errors.ValueOutOfRange)
                Return
            End If
            m_States = value
            ' A state past the new count goes back to the first, as a click past the last does.
            If m_State >= value Then State = 0
            'Create a new array filled with values from array LABELS
            newLabels = CType(Array.CreateInstance(GetType(String), value), String())
            ' With no labels yet, every slot gets a generated name. States = 3 gives "Label 1",
            ' "Label 2" and "Label 3".
            If m_Labels Is Nothing Then
                'cases where the number of labels previously had been 0(non existant)
                'I.E. no Labels And States = 0 , 1 , N
                m_Labels = newLabels

                'populate labels If States > Labels previous count
                For i As Integer = 0 To value - 1
                    m_Labels(i) = "Label " & (i + 1).ToString
                Next i
            Else
                ' Growing keeps the old labels and names only the new slots. One label "OK" raised
                ' to States = 3 gives {"OK", "Label 2", "Label 3"}.
                If m_Labels.Length < value Then
                    'Copy the values from the old array into the new one up to the 
                    'length of the old array. In other words, only preserve the old values.
                    For i As Integer = 0 To value - 1
                        If i < (m_Labels.Length) Then
                            newLabels(i) = m_Labels(i)
                        Else
                            newLabels(i) = "Label " & (i + 1).ToString
                        End If
                    Next
                ElseIf m_Labels.Length > value Then
                    'If the value of States is less than the current array length
                    'then only copy as many values are supported.
                    For i As Integer = 0 To newLabels.Length - 1
                        ' Shrinking drops the trailing labels. States = 2 on five labels keeps
                        ' only the first two.
                        newLabels(i) = m_Labels(i)
                    Next
                Else
                    'This means m_Labels.Length = value
                    'So, Do nothing because change not necessary.
                    Return
                End If
                ' An equal-length request never reaches this line, because that branch returns and
                ' keeps the current array object.
                m_Labels = newLabels

            End If
        End Set
    End Property
#End Region

#Region "Shared Utility"

    Private Sub WPushButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
        'Handles PUSHBUTTON's state and calls BPW_Log_Event
        If State < States - 1 Then
            State += 1
        Else
            State = 0
        End If
        ' The log message is based on the tests that we have run against
        ' the UNIX wabd.  In those tests, there was only one "virtual
        ' event" that fired for the button. 
        WidgetManagement.BPW_log_event(Me, 0, "ACTIVATED")

    End Sub

    Private Sub WPushButton_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        'Disposes the object instance when no longer needed
        If Not m_stringFormat Is Nothing Then
            m_stringFormat.Dispose()
        End If
    End Sub

    Private Sub WPushButton_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Only a bare F1 opens help. KeyData includes the modifier keys, so Shift+F1 does not
        ' match.
        If e.KeyData = Keys.F1 AndAlso WidgetManagement.ShowContextHelpOnF1() Then
            WidgetSharedLibrary.ShowContextHelp(Me, WidgetName)
        End If
    End Sub

    Private Sub WPushButton_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LostFocus
        If Me.Enabled Then
            ' Leaving focus clears the pressed or highlighted look. A disabled button keeps
            ' Inactive.
            m_bstate = ButtonState.Normal
        End If
    End Sub

    Private Sub WPushButton_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        If e.Button = Windows.Forms.MouseButtons.Right AndAlso WidgetManagement.ShowContextHelpOnRightClick() Then
            WidgetSharedLibrary.ShowContextHelp(Me, WidgetName)
        End If
    End Sub

#End Region

#Region "Local Variables and Code"

    Private m_stringFormat As System.Drawing.StringFormat
    Private m_bstate As ButtonState = ButtonState.Normal

    Protected Overrides Sub OnPaint(ByVal pevent As System.Windows.Forms.PaintEventArgs)
        'Paints the button on the form
        If Not Parent Is Nothing Then
            ' The parent's colour is painted first, so any area that RenderButton leaves unpainted
            ' blends with the parent.
            Using b As New SolidBrush(Me.Parent.BackColor)
                pevent.Graphics.FillRectangle(b, ClientRectangle)
            End Using
        End If
        ' Width and height are reduced by one pixel so that an edge drawn at the rectangle's right
        ' and bottom stays inside the client area.
        CustomDrawing.RenderButton(pevent.Graphics, New Rectangle(DisplayRectangle.X, DisplayRectangle.Y, DisplayRectangle.Width - 1, DisplayRectangle.Height - 1), BackColor, m_bstate, Border)
        ' Draws Text Inside Button
        If Not String.IsNullOrEmpty(Me.Text) AndAlso Not m_stringFormat Is Nothing Then
            If m_bstate = ButtonState.Inactive Then
                'Draw the text disabled
                Using b As New SolidBrush(ControlPaint.LightLight(Pen))
                    pevent.Graphics.DrawString(Me.Text, Font, b, DisplayRectangle, m_stringFormat)
                End Using
            Else
                Using b As New SolidBrush(Pen)
                    pevent.Graphics.DrawString(Me.Text, Font, b, DisplayRectangle, m_stringFormat)
                End Using
            End If
        End If

    End Sub

    Private Sub WPushButton_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        'Handles the mousedown event on the button. Also manages and hold the shade on the button
        If Me.Enabled AndAlso m_bstate <> ButtonState.Pushed Then
            ' This shows the pushed look while the mouse button is held. The check avoids
            ' repainting when the button is already shown as pushed.
            m_bstate = ButtonState.Pushed
            Me.Invalidate()
        End If
    End Sub

    Private Sub WPushButton_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        If Me.Enabled Then
            ' Releasing inside the button leaves it highlighted as Checked. Releasing outside
            ' returns it to Normal.
            If ClientRectangle.Contains(e.Location) Then
                m_bstate = ButtonState.Checked
            Else
                m_bstate = ButtonState.Normal
            End If
            If e.Button = Windows.Forms.MouseButtons.Right AndAlso WidgetManagement.ShowContextHelpOnRightClick() Then
                WidgetSharedLibrary.ShowContextHelp(Me, WidgetName)
            End If

            Me.Invalidate()
        End If
    End Sub

    Private Sub WPushButton_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter
        If Me.Enabled AndAlso m_bstate <> ButtonState.Pushed Then
            ' Getting focus highlights the button unless a mouse press is already showing it as
            ' pushed.
            m_bstate = ButtonState.Checked
            MyBase.Invalidate()
        End If
    End Sub

#End Region
End Class
