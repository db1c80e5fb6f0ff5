' Lets a host script build and load trees of widgets at run time. Each widget is made through a
' native create call and placed under a parent form or control. A widget is addressed by a
' slash-separated path such as "Main/ok": the part before the last slash names the parent, and an
' empty parent means a new top-level window. Interactive creation goes through Name then Create.
' Bulk creation goes through Load, which reads a line-oriented definition file. Both paths share
' the widget map, the ordered name list and the form map, and they must keep these aligned by
' creation number.
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Text
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Text
Imports System.Windows.Forms
Imports WidgetControl


''' <summary>
''' Holds three collections that belong to this instance and are kept in step: m_myWidgets maps full
''' path to widget, m_myWidgetList keeps full paths in creation order, and m_Forms maps a creation
''' number to the top-level form created for it. Event queue settings are not stored here; they are
''' passed through to WidgetManagement.
''' </summary>
Public Class WSystemWidget
    Implements ICustomTypeDescriptor, IWidget

    ''' <summary>
    ''' Native entry point that creates a widget from a creation expression under a parent native ID
    ''' and returns the new ID. A parent ID of 0 is taken by the callers as "no parent", and they
    ''' then give the widget its own form. The StringBuilder is marshalled as a writable character
    ''' buffer.
    ''' </summary>
    <DllImport("bplus.dw6", EntryPoint:="BPWSysCreateWidget")>
    Public Shared Function BPWSysCreateWidget(ByVal lpName As StringBuilder, ByVal hParent As Short) As Short
    End Function

    ''' <summary>
    ''' Native entry point that ties the new widget's ID to the owning system widget's ID. Both
    ''' callers invoke it only after a widget has been created and given its IDs.
    ''' </summary>
    <DllImport("bplus.dw6", EntryPoint:="BPWSysSetEvents")>
    Public Shared Function BPWSysSetEvents(ByVal sysWidgetID As Short, ByVal widgetID As Short) As Integer
    End Function

    Public Sub New()
        m_Forms = New Dictionary(Of Integer, ContainedForm)()
        m_myWidgets = New Dictionary(Of String, WidgetControl.IWidget)()
        m_myWidgetList = New List(Of String)()
    End Sub

    Private m_ID As Int16 = 0
    Public Property ID() As Short Implements IWidget.ID
        Get
            Return m_ID
        End Get
        Set(ByVal value As Short)
            m_ID = value
        End Set
    End Property

    Private m_SysID As Int16 = 0
    Public Property SysID() As Short Implements IWidget.SysID
        Get
            Return m_SysID
        End Get
        Set(ByVal value As Short)
            m_SysID = value
        End Set
    End Property

    ''' <summary>
    ''' A name starting with "*" always addresses this system widget, with the star removed. Any
    ''' other name goes to the widget picked by the last Name assignment. When no widget is picked,
    ''' a read falls back to this system widget, but a write is dropped.
    ''' </summary>
    Default Public Property Attribute(ByVal name As String) As Object Implements IBPlusBase.Attribute
        Get
            ' For example, "*Widgets" reads this object's Widgets count, while "Width" reads the
            ' selected widget's width.
            If name.StartsWith("*") Then
                Return WidgetSharedLibrary.Attribute(Me, name.Remove(0, 1))
            End If

            If m_currentWidget IsNot Nothing Then
                Return WidgetSharedLibrary.Attribute(m_currentWidget, name)
            End If

            Return WidgetSharedLibrary.Attribute(Me, name)
        End Get
        Set(ByVal value As Object)
            ' Unlike the getter, there is no fallback to Me here. Writing a non-star name while
            ' Name matches no widget changes nothing and reports nothing.
            If name.StartsWith("*") Then
                WidgetSharedLibrary.Attribute(Me, name.Remove(0, 1)) = value
            ElseIf m_currentWidget IsNot Nothing Then
                WidgetSharedLibrary.Attribute(m_currentWidget, name) = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Uses the same star and current-widget routing as Attribute, so a type lookup and a value
    ''' lookup for the same name reach the same object.
    ''' </summary>
    Public ReadOnly Property AttributeType(ByVal name As String) As System.Type Implements IBPlusBase.AttributeType
        Get
            If name.StartsWith("*") Then
                Return WidgetSharedLibrary.AttributeType(Me, name.Remove(0, 1))
            End If

            If m_currentWidget IsNot Nothing Then
                Return WidgetSharedLibrary.AttributeType(m_currentWidget, name)
            End If

            Return WidgetSharedLibrary.AttributeType(Me, name)
        End Get
    End Property

    ''' <summary>
    ''' Uses the same routing as Attribute. Callers can test a name on the selected widget before
    ''' reading or writing it.
    ''' </summary>
    Public ReadOnly Property HasAttribute(ByVal name As String) As Boolean Implements IBPlusBase.HasAttribute
        Get
            If name.StartsWith("*") Then
                Return WidgetSharedLibrary.HasAttribute(Me, name.Remove(0, 1))
            End If

            If m_currentWidget IsNot Nothing Then
                Return WidgetSharedLibrary.HasAttribute(m_currentWidget, name)
            End If

            Return WidgetSharedLibrary.HasAttribute(Me, name)
        End Get
    End Property

    ''' <summary>
    ''' Returns the same array that FilterProperties uses. Editing VisibleProperties changes both
    ''' the reported names and what the property window shows.
    ''' </summary>
    Public ReadOnly Property PropertyNames() As String() Implements IWidget.PropertyNames
        Get
            Return VisibleProperties
        End Get
    End Property

    ''' <summary>
    ''' Every name here must match a public property of this class exactly, because FilterProperties
    ''' compares these names with descriptor names using exact matching.
    ''' </summary>
    Private VisibleProperties() As String = New String() {"Create", "EventNamefilter", "EventWidgetfilter", "FlushQueuedEvents", "Load", "Name", "QueueEvents", "QueuedEvent", "QueuedEvents", "WidgetNames", "Widgets"}

    ''' <summary>
    ''' Accepts any non-null parent object and stores it for later use as the default parent of new
    ''' widgets. A null parent leaves the stored parent unchanged and returns
    ''' ParentWidgetDoesNotSupportChild.
    ''' </summary>
    Public Function AddToParent(ByVal parent As Object) As Errors Implements IWidget.AddToParent
        Dim ret As Errors = Errors.ParentWidgetDoesNotSupportChild

        If parent IsNot Nothing Then
            m_MyParent = parent
            ret = Errors.Success
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Shared, so it can be read from the type without an instance. The system widget itself has no
    ''' window of its own.
    ''' </summary>
    Public Shared ReadOnly Property CreatesWindow() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Shared type name, which is likewise readable without creating an instance.
    ''' </summary>
    Public Shared ReadOnly Property WidgetName() As String
        Get
            Return "SYSTEM"
        End Get
    End Property

#Region "Enable Property Window"


    ''' <summary>
    ''' Filter the widget properties 
    ''' to hide properties that should
    ''' not appear in the widget dialog
    ''' box.
    ''' </summary>
    ''' <param name="pdc"></param>
    ''' <returns></returns>
    Private Function FilterProperties(ByVal pdc As PropertyDescriptorCollection) As PropertyDescriptorCollection
        Dim ret As PropertyDescriptorCollection

        ' A new list is built on each call, so later changes to VisibleProperties take effect on
        ' the next property query.
        Dim list As New List(Of String)

        For Each name As String In VisibleProperties
            list.Add(name)
        Next

        ret = New PropertyDescriptorCollection(New PropertyDescriptor() {})
        ' Keeps the order of the incoming collection, not the order of VisibleProperties. A
        ' descriptor whose name is not in the list is left out.
        For Each pd As PropertyDescriptor In pdc
            If list.Contains(pd.Name) Then
                ret.Add(pd)
            End If
        Next

        Return ret
    End Function

    Public Function GetAttributes() As System.ComponentModel.AttributeCollection Implements ICustomTypeDescriptor.GetAttributes
        ' Each ICustomTypeDescriptor member passes True for noCustomTypeDesc. Without it,
        ' TypeDescriptor would call back into this class's own descriptor methods and recurse
        ' without end.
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
        ' Both GetProperties overloads filter the default descriptors, so only the
        ' VisibleProperties entries reach a property grid.
        Return FilterProperties(TypeDescriptor.GetProperties(Me, attributes, True))
    End Function

    Public Function GetProperties() As System.ComponentModel.PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
        Return FilterProperties(TypeDescriptor.GetProperties(Me, True))
    End Function

    ''' <summary>
    ''' Every descriptor is owned by this object itself, because the filtered properties are all
    ''' declared on this class.
    ''' </summary>
    Public Function GetPropertyOwner(ByVal pd As System.ComponentModel.PropertyDescriptor) As Object Implements ICustomTypeDescriptor.GetPropertyOwner
        Return Me
    End Function

#End Region

    ''' <summary>
    ''' Given the parent name, find the parent widget 
    ''' and return its BP/4 ID number.
    ''' </summary>
    ''' <param name="parentName"></param>
    ''' <returns></returns>
    ''' <remarks>If a parent name not specified, assume the parent widget ID
    ''' is in m_MyParent.</remarks>
    Private Function GetParentWidgetID(ByVal parentName As String) As Short
        ' Returns 0 when no parent is named and the stored parent is absent or is not an IWidget.
        ' Create and ProcessWidget then treat the widget as top-level and give it a new form.
        Dim ret As Short = 0
        Dim parentWidget As IWidget

        'Find the parent window...
        If String.IsNullOrEmpty(parentName) Then
            'Parent widget is defined by xx.Create command
            If m_MyParent IsNot Nothing Then
                parentWidget = TryCast(m_MyParent, IWidget)
                If parentWidget IsNot Nothing Then
                    ret = WidgetManagement.GetWidgetID(parentWidget)
                End If
            End If
        Else
            ' A named parent must already be in m_myWidgets under its full path. A missing key
            ' raises KeyNotFoundException here, and Create does not catch it.
            ret = m_myWidgets(parentName).ID
        End If

        Return ret
    End Function

    ''' <summary>
    ''' BP/4 statement to generate WSystemWidget::Create("....")
    ''' </summary>
    ''' <remarks></remarks>
    Public WriteOnly Property Create() As String
        Set(ByVal value As String)
            ' The order of these checks sets the reported error: first an empty creation
            ' expression, then an unset Name, then a path that is already used.
            If String.IsNullOrEmpty(value) Then
                WidgetManagement.Report_Error(Errors.CannotLoadObjectFile)
                Return
            End If

            If String.IsNullOrEmpty(m_Name) Then
                'Widget name must be set before the create can proceed.
                WidgetManagement.Report_Error(Errors.UndefinedWidget)
                Return
            End If

            ' Compares the full path, so the same leaf name may be used under different parents,
            ' as in "A/ok" and "B/ok".
            If m_myWidgets.ContainsKey(m_Name) Then
                'already exists; return with error
                WidgetManagement.Report_Error(Errors.InvalidValue)
                Return
            End If

            Dim newWidget As IWidget = Nothing
            ' For Name "Main/Panel/ok", the parent path is "Main/Panel" and the leaf is "ok". For
            ' "Main", the parent path is empty and the widget is top-level.
            Dim parentName As String = ParseParentName(m_Name)
            Dim name As String = ParseWidgetName(m_Name)
            ' The creation expression is passed to the native call as well as to createWidget,
            ' which uses it to find the .NET widget type.
            Dim efn As New StringBuilder(value)
            Dim parentSysID As Int16 = 0
            Dim eventFilter As Int32 = 0
            Dim newWidgetID As Int16 = 0
            ' The ID of this system widget. Each child created through it stores this ID as its
            ' SysID.
            Dim sysID As Int16 = WidgetManagement.GetWidgetID(Me)

            Dim myPForm As ContainedForm = Nothing

            ' The new entry's index in m_myWidgetList and its key in m_Forms. A create that failed
            ' added no list entry, so its number is taken again by the next create.
            m_widgetCreateCount = m_myWidgetList.Count

            'Find parent widget ID...
            parentSysID = GetParentWidgetID(parentName)

            'Create window in BP/4 ... This needs to be handled here so that the parent is correctly tracked
            newWidgetID = BPWSysCreateWidget(efn, parentSysID)
            ' A top-level widget gets its form before the .NET widget exists. The form is stored
            ' under the same number that createWidget will use, and that lets GetParentWidget pick
            ' it as the parent.
            If parentSysID = 0 Then
                'the new widget has win_id as it's parent... i.e. a new window
                myPForm = WidgetManagement.SysCreateDialog(newWidgetID)
                WidgetManagement.ShowDialog(myPForm, False)
                m_Forms(m_widgetCreateCount) = myPForm
                m_currentForm = myPForm
            End If

            'Create widget
            newWidget = createWidget(name, parentName, m_widgetCreateCount, value)
            If newWidget IsNot Nothing Then
                ' createWidget appended the full path at index Count, which equals
                ' m_widgetCreateCount. Reading it back gives the full path "Main/ok" instead of
                ' the leaf "ok".
                name = m_myWidgetList(m_widgetCreateCount)
                'Set BP/4 IDs and such...
                newWidget.SysID = sysID
                newWidget.ID = newWidgetID
                eventFilter = BPWSysSetEvents(sysID, newWidgetID)
                WidgetManagement.AddNamedWidget(name, newWidgetID, newWidget)

                ' The new form is brought forward only after its widget is created and registered.
                ' If createWidget failed, the form is not brought forward or made visible here.
                If parentSysID = 0 Then
                    myPForm.BringToFront()
                    myPForm.Visible = True
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Takes the text after the last slash. "Main/Panel/ok" gives "ok", "ok" gives "ok", and a
    ''' trailing slash as in "Main/" gives an empty string.
    ''' </summary>
    Private Function ParseWidgetName(ByVal name As String) As String
        Dim index As Integer = name.LastIndexOf("/")
        Dim ret As String

        If index <> -1 Then
            index += 1
            ret = name.Substring(index)
        Else
            ret = name
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Takes the text before the last slash. "Main/Panel/ok" gives "Main/Panel", and a name without
    ''' a slash gives an empty string.
    ''' </summary>
    Private Function ParseParentName(ByVal name As String) As String
        Dim ret As String = String.Empty

        If name.IndexOf("/") <> -1 Then
            ret = name.Substring(0, name.LastIndexOf("/"))
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Chooses the object the new widget attaches to. A named parent comes from m_myWidgets. With
    ''' no name, the stored AddToParent object is used while no forms exist; otherwise the form
    ''' registered under widgNo is used.
    ''' </summary>
    Private Function GetParentWidget(ByVal parentName As String, ByVal widgNo As Integer) As Object
        Dim parent As Object

        If String.IsNullOrEmpty(parentName) Then
            If m_Forms.Count = 0 Then
                parent = m_MyParent
            Else
                ' Precondition: once any form exists, a parentless widget needs a form stored
                ' under its own creation number. A missing key raises KeyNotFoundException.
                ' Picking the form also makes it the current form.
                m_currentForm = m_Forms(widgNo)
                parent = m_currentForm
            End If
        Else
            parent = m_myWidgets(parentName)
        End If

        Return parent
    End Function

    ''' <summary>
    ''' Create a new widget and link it in to the existing widget hierarchy by attach it to the correct
    ''' parent. NOTE: types that cannot be controls themselves *must* be able to find their conrol within
    ''' the parent container and embed themselves in that control.
    ''' </summary>
    ''' <param name="name">Name of the widget without the parent prefix</param>
    ''' <param name="parentName">Name of the parent to attach (possibly prefixed with hierarcical prefixes). </param>
    ''' <param name="type">Creation expression naming the type of the widget to create</param>
    ''' <returns></returns>
    Private Function createWidget(ByVal name As String, ByVal parentName As String, ByVal widgNo As Integer, ByVal type As String) As IWidget
        ' Creates an instance of the resolved type, names it with its full path, and registers it.
        ' It then asks the widget to attach itself, falls back to plain control embedding, and
        ' finally calls Initialize. On each failure it reports one error: unknown type, no parent,
        ' a type that is not an IWidget, or an attach that was refused.
        Dim newWidgetType As System.Type
        Dim control As Control = Nothing
        Dim myWidget As IWidget = Nothing

        'Given a module name as type, 
        'create the corresponding widget type.
        newWidgetType = WidgetManagement.GetWidgetType(type)
        If newWidgetType IsNot Nothing Then
            'Determine parent object...
            Dim parent As Object = GetParentWidget(parentName, widgNo)

            If parent IsNot Nothing Then
                Dim fullyQualifiedName As String = parentName
                If Not String.IsNullOrEmpty(parentName) Then
                    fullyQualifiedName &= "/"
                End If
                fullyQualifiedName &= name

                'Create instance of widget 
                myWidget = TryCast(newWidgetType.Assembly.CreateInstance(newWidgetType.FullName), IWidget)
                If myWidget IsNot Nothing Then
                    control = TryCast(myWidget, Control)

                    ' Only Control and ToolStripMenuItem widgets are given the full path as their
                    ' Name. Other widget types are found only through this object's collections.
                    If control Is Nothing Then
                        Dim mi As ToolStripMenuItem = TryCast(myWidget, ToolStripMenuItem)
                        If mi IsNot Nothing Then
                            mi.Name = fullyQualifiedName
                        End If
                    Else
                        control.Name = fullyQualifiedName
                    End If

                    ' The widget is registered before AddToParent is called. Dictionary.Add throws
                    ' ArgumentException on a path that is already used. ProcessWidget's catch
                    ' reports that case as ImproperFileType, while Create rejects duplicates
                    ' before it gets here.
                    m_myWidgets.Add(fullyQualifiedName, myWidget)

                    m_myWidgetList.Add(fullyQualifiedName)

                    ' PARENT_NOT_SET means the widget did not attach itself, so it is embedded as
                    ' a plain control. CType throws if the parent is not a Control. Any other
                    ' answer but Success is a parent the widget refuses: the host hears it, and
                    ' the widget is left out.
                    Dim attached As Errors = myWidget.AddToParent(parent)
                    If attached <> Errors.Success AndAlso attached <> Errors.ParentWidgetDoesNotSupportChild Then
                        WidgetManagement.Report_Error(attached)
                        m_myWidgets.Remove(fullyQualifiedName)
                        m_myWidgetList.Remove(fullyQualifiedName)
                        Return Nothing
                    End If
                    ' Here the parent cast to Control throws InvalidCastException when the parent
                    ' is a plain object instead of a control.
                    If attached = Errors.ParentWidgetDoesNotSupportChild Then
                        Dim cntParent As Control = CType(parent, Control)

                        'Simple control embedding ... just add the parent to the child control's Controls collection
                        control.Parent = cntParent
                        cntParent.Controls.Add(control)
                        'Widgets owned by the ContainedForm object or a client window
                        'are docked to fill their container.
                        If parent.GetType() Is GetType(ContainedForm) OrElse parent.GetType() Is GetType(WidgetClientWindow) Then
                            control.Dock = DockStyle.Fill
                        Else
                            'Because the Widget class sets the size and position of the
                            'widget, the widget must be raised to the top of the window
                            'processing queue so that it will paint last...
                            control.BringToFront()
                        End If
                    End If
                    ' Runs only after the widget is named, registered and attached, so Initialize
                    ' can rely on having its parent.
                    myWidget.Initialize()
                Else
                    ' Reached when the created object is not an IWidget. The widget is not
                    ' registered in this case.
                    WidgetManagement.Report_Error(Errors.MemoryOverflow)
                End If
            Else
                WidgetManagement.Report_Error(Errors.WidgetMustHaveAParent)
            End If
        Else
            WidgetManagement.Report_Error(Errors.CannotLoadObjectFile)
        End If

        Return myWidget
    End Function

    ''' <summary>
    ''' Set only by the Name setter. It is the widget that unstarred attribute names are routed to.
    ''' </summary>
    Private m_currentWidget As IWidget
    ''' <summary>
    ''' The form that later children from a definition file inherit. Each top-level widget replaces
    ''' it, and GetParentWidget also changes it.
    ''' </summary>
    Private m_currentForm As ContainedForm = Nothing
    ''' <summary>
    ''' Set by AddToParent. It is the fallback parent for parentless widgets when no form exists,
    ''' and its ID is the fallback parent ID.
    ''' </summary>
    Private m_MyParent As Object = Nothing
    ''' <summary>
    ''' The current creation number. Create sets it to the list length; ReadFile resets it to -1 and
    ''' adds one for each WIDGET line.
    ''' </summary>
    Private m_widgetCreateCount As Integer = -1

    ''' <summary>
    ''' Keyed by creation number, not by native ID, so a lookup must use the same number that was
    ''' used when the form was stored.
    ''' </summary>
    Private m_Forms As Dictionary(Of Integer, ContainedForm)
    Private m_myWidgets As Dictionary(Of String, WidgetControl.IWidget)
    ' LibraryBPSYSTEM.OCX in BP/4 ...
    Public Property EventNamefilter() As String
        Get
            ' This property and the other event queue properties read and write state held by
            ' WidgetManagement, not by this instance.
            Return WidgetManagement.SysEventNamefilter
        End Get
        Set(ByVal value As String)
            WidgetManagement.SysEventNamefilter = value
        End Set
    End Property

    ' LibraryBPSYSTEM.OCX in BP/4 ...
    Public Property EventWidgetfilter() As String
        Get
            Return WidgetManagement.SysEventWidgetfilter
        End Get
        Set(ByVal value As String)
            WidgetManagement.SysEventWidgetfilter = value
        End Set
    End Property

    ' LibraryBPSYSTEM.OCX in BP/4 ...
    Public ReadOnly Property FlushQueuedEvents() As Long
        Get
            Return WidgetManagement.SysFlushQueuedEvents
        End Get
    End Property

    ''' <summary>
    ''' The height of the most recent pulldown menu's owner strip in the current window. It is reset
    ''' to 0 for each new top-level window.
    ''' </summary>
    Private m_pdmAdjust As Integer = 0

    Public WriteOnly Property Load() As String
        Set(ByVal value As String)
            ' A missing file is reported before reading starts. ReadFile reports open and read
            ' failures itself.
            If File.Exists(value) Then
                ReadFile(value)
            Else
                WidgetManagement.Report_Error(Errors.FileOrPathNotFound)
            End If
        End Set
    End Property

    Private m_Name As String = String.Empty
    Private m_myWidgetList As List(Of String)
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            ' Assigning Name also selects the widget that unstarred attributes are routed to, when
            ' a widget with that full path exists. A path not yet created, as before Create,
            ' leaves no widget selected.
            m_Name = value

            ' If the widget map is absent, all three collections are created together before the
            ' lookup.
            If m_myWidgets Is Nothing Then
                m_Forms = New Dictionary(Of Integer, ContainedForm)()
                m_myWidgets = New Dictionary(Of String, WidgetControl.IWidget)()
                m_myWidgetList = New List(Of String)()
            End If

            If m_myWidgets.ContainsKey(m_Name) Then
                m_currentWidget = m_myWidgets(m_Name)
            Else
                m_currentWidget = Nothing
            End If
        End Set
    End Property


    ' LibraryBPSYSTEM.OCX in BP/4 ...
    Public Property QueueEvents() As Boolean
        Get
            Return WidgetManagement.SysQueueEvents
        End Get
        Set(ByVal value As Boolean)
            WidgetManagement.SysQueueEvents = value
        End Set
    End Property

    ' LibraryBPSYSTEM.OCX in BP/4 ...
    Public ReadOnly Property QueuedEvent() As String()
        Get
            Return WidgetManagement.SysQueuedEvent()
        End Get
    End Property

    ' LibraryBPSYSTEM.OCX in BP/4 ...
    Public ReadOnly Property QueuedEvents() As Long
        Get
            Return WidgetManagement.SysQueuedEvents
        End Get
    End Property

    ' LibraryBPSYSTEM.OCX in BP/4 ...
    Public ReadOnly Property WidgetNames() As String()
        Get
            Dim count As Integer = 0
            ' Copies the full paths in dictionary enumeration order, sized exactly to the map. An
            ' empty map gives an empty array, not Nothing.
            Dim ret As String() = CType(System.Array.CreateInstance(GetType(String), m_myWidgets.Count), String())

            For Each name As String In m_myWidgets.Keys
                ret(count) = name
                count += 1
            Next

            Return ret
        End Get
    End Property

    ' LibraryBPSYSTEM.OCX in BP/4 ...
    Public ReadOnly Property Widgets() As Integer
        Get
            ' Counts registered widgets only. Placeholder entries that ReadFile adds to
            ' m_myWidgetList are not counted.
            Return m_myWidgets.Count
        End Get
    End Property

    ''' <summary>
    ''' Open only while ReadFile runs. The array parsers pull continuation lines through it, so they
    ''' can read more lines only during a load.
    ''' </summary>
    Private sr As TextReader = Nothing

    ''' <summary>
    ''' Expected file format: a line starting "WIDGET" opens a block, and the lines after it set
    ''' that widget's attributes until a line starting "4::END" closes it. Empty lines are skipped
    ''' everywhere. The collections are replaced first, so widgets from earlier creates are no
    ''' longer listed here.
    ''' </summary>
    Private Function ReadFile(ByVal fileName As String) As Boolean
        Dim nextValueToRead As String = Nothing
        Dim parent As Integer = 0
        Dim processingWidget As IWidget = Nothing

        'Clear all the relevant collections.
        m_Forms = New Dictionary(Of Integer, ContainedForm)()
        m_myWidgets = New Dictionary(Of String, WidgetControl.IWidget)()
        m_myWidgetList = New List(Of String)()
        ' Starts at -1 so that the first WIDGET line gets number 0, which is the index that parent
        ' numbers in the file refer to.
        m_widgetCreateCount = -1

        Try
            'create a new stream reader
            sr = New StreamReader(fileName)

            Do
                'Read the next line from the file
                nextValueToRead = sr.ReadLine()

                ' ReadLine returns Nothing at end of file. That skips this body and then ends the
                ' loop at the Until test.
                If Not String.IsNullOrEmpty(nextValueToRead) Then
                    'Continue With The Initialization
                    If processingWidget IsNot Nothing Then
                        ' Inside a block, every line except the end marker is treated as an
                        ' attribute line for the widget being built.
                        If nextValueToRead.StartsWith("4::END") Then
                            processingWidget = Nothing
                        Else
                            ProcessAttributes(processingWidget, nextValueToRead)
                        End If
                    Else
                        If nextValueToRead.StartsWith("WIDGET") Then
                            ' The number is given before ProcessWidget runs, because ProcessWidget
                            ' uses it as the form key and as the list index of the new widget's
                            ' path.
                            m_widgetCreateCount += 1
                            processingWidget = ProcessWidget(nextValueToRead, m_widgetCreateCount)
                            ' A line that made no widget keeps its number, so the parent numbers of
                            ' later lines still match their list entries.
                            If m_myWidgetList.Count = m_widgetCreateCount Then m_myWidgetList.Add(String.Empty)
                        Else
                            Dim pVal As Integer = 0
                            If Integer.TryParse(nextValueToRead, pVal) Then
                                parent = pVal
                            End If
                        End If
                    End If
                End If
            Loop Until nextValueToRead Is Nothing
        Catch ae As ArgumentException
            WidgetManagement.Report_Error(Errors.FileOrPathNotFound)
        Catch fn As FileNotFoundException
            WidgetManagement.Report_Error(Errors.FileOrPathNotFound)
        Catch io As System.IO.IOException
            WidgetManagement.Report_Error(Errors.IOOperationNotAllowed)
        Catch oom As OutOfMemoryException
            WidgetManagement.Report_Error(Errors.MemoryOverflow)
        Catch ex As Exception
            ' A value that does not parse for its attribute's type stops the load here.
            WidgetManagement.Report_Error(Errors.ImproperFileType)
        Finally
            ' Runs on success and on every caught error. Clearing sr makes ReadAnotherLine return
            ' empty text once the load is over.
            If sr IsNot Nothing Then
                sr.Close()
                sr = Nothing
            End If
        End Try
    End Function

    ' LibraryBPSYSTEM.OCX in BP/4 ...
    Private Function ReadAnotherLine() As String
        ' Returns a trimmed line when a load is in progress and String.Empty otherwise.
        Dim ret As String = String.Empty

        If sr IsNot Nothing Then
            ret = sr.ReadLine().Trim()
        End If

        Return ret
    End Function

    ' LibraryBPSYSTEM.OCX in BP/4 ...
    Private Function ProcessWidget(ByVal definition As String, ByVal widgNumber As Integer) As IWidget
        ' Parses a line such as "WIDGET 13:PULLDOWN MENU4:File 0 0 0 100 20 1". The prefix 13
        ' gives the length of the creation expression "PULLDOWN MENU", then 4 gives the length of
        ' the name "File". The remaining fields are parent number 0, X 0, Y 0, width 100, height
        ' 20 and visible 1.
        Dim startCharCount As Integer = 7 'skip the leading "WIDGET" keyword and its separator
        Dim nextColon As Integer = definition.IndexOf(":"c)
        Dim nextByteCount As Integer = 0
        Dim newWidget As IWidget = Nothing
        Dim ctlNewWidget As Control = Nothing

        Try
            ' The length prefixes let the creation expression and the name contain spaces. If
            ' either prefix is not a number, nothing is created and Nothing is returned without an
            ' error report.
            If Integer.TryParse(definition.Substring(startCharCount, nextColon - startCharCount), nextByteCount) Then
                startCharCount = nextColon + 1
                Dim CreationExpression As String = definition.Substring(startCharCount, nextByteCount)
                Dim name As String = ""
                startCharCount += nextByteCount
                nextColon = definition.IndexOf(":"c, startCharCount)
                If Integer.TryParse(definition.Substring(startCharCount, nextColon - startCharCount), nextByteCount) Then
                    startCharCount = nextColon + 1
                    'Get the next part of the string...
                    name = definition.Substring(startCharCount, nextByteCount)
                    startCharCount += nextByteCount
                    'Now all that's left needs to be parsed...

                    Dim bits As String() = definition.Substring(startCharCount).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)

                    Dim parentSysID As Int16
                    Dim eventFilter As Int32 = 0
                    Dim newWidgetID As Int16 = 0
                    Dim sysID As Int16 = WidgetManagement.GetWidgetID(Me)

                    ' Exactly six space-separated integers must follow the name. Fewer, or text
                    ' that is not a number, throws; the catch below reports ImproperFileType.
                    Dim parentid As Integer = Integer.Parse(bits(0))
                    Dim widgetX As Integer = Integer.Parse(bits(1))
                    Dim widgetY As Integer = Integer.Parse(bits(2))
                    Dim widgetWidth As Integer = Integer.Parse(bits(3))
                    Dim widgetHeight As Integer = Integer.Parse(bits(4))
                    Dim widgetVisible As Integer = Integer.Parse(bits(5))

                    'Create the attributes as StringBuilder objects
                    Dim efn As New StringBuilder(CreationExpression) 'eventfilename for BPWSysCreateWidget
                    Dim widgetName As String = ""
                    Dim parentWidgetName As String = ""

                    parentSysID = 0
                    Dim containerForm As ContainedForm = Nothing
                    ' Any non-zero visible field counts as visible.
                    Dim vis As Boolean = widgetVisible <> 0

                    ' Parent number -1 starts a new window. The window's form is placed at X and
                    ' Y, stored under this widget's number, and becomes the form that later
                    ' children use.
                    If (parentid = -1) Then 'No parent... a new window is created for this widget
                        newWidgetID = BPWSysCreateWidget(efn, parentSysID)
                        containerForm = WidgetManagement.SysCreateDialog(newWidgetID)
                        containerForm.Location = New Point(widgetX, widgetY)
                        m_Forms.Add(widgNumber, containerForm)
                        m_currentForm = containerForm
                        m_pdmAdjust = 0
                    Else
                        containerForm = m_currentForm
                        ' Otherwise the parent number is an index into m_myWidgetList. It resolves
                        ' to the parent's full path, which supplies both the native parent ID and
                        ' the .NET parent.
                        parentWidgetName = m_myWidgetList(parentid)
                        parentSysID = GetParentWidgetID(parentWidgetName)
                        newWidgetID = BPWSysCreateWidget(efn, parentSysID)
                    End If

                    ' A top-level widget passes an empty parent name, so GetParentWidget picks the
                    ' form just stored under widgNumber.
                    newWidget = createWidget(name, parentWidgetName, widgNumber, CreationExpression)
                    ' createWidget has reported why it made no widget.
                    If newWidget Is Nothing Then Return Nothing

                    'Set the font from the Window's font definition
                    Dim font As Font = WidgetManagement.GetSystemFont()

                    ' Use HasAttribute here to break unneeded dependency.
                    If font IsNot Nothing AndAlso DirectCast(newWidget, IBPlusBase).HasAttribute("Font") Then
                        DirectCast(newWidget, IBPlusBase).Attribute("Font") = font
                    End If
                    'A pulldown menu moves the following widgets down by the height of the menu
                    If (CreationExpression = "PULLDOWN MENU") Then
                        ' The pulldown's height is remembered and subtracted from Y for every
                        ' child positioned after it in its window, not only for this one.
                        Dim pdm As ToolStripMenuItem = TryCast(newWidget, ToolStripMenuItem)
                        ' For example, if the menu strip is 24 pixels high, a later child in this
                        ' window read at Y 50 is placed at the converted Y minus 24.
                        m_pdmAdjust = pdm.Owner.Height
                    End If

                    'Set the widget size and position
                    ctlNewWidget = TryCast(newWidget, Control)
                    ' Only Control widgets get size, visibility and position from the WIDGET line.
                    ' A top-level widget's position is carried by its form's Location instead.
                    If ctlNewWidget IsNot Nothing Then
                        WidgetSharedLibrary.Attribute(newWidget, "Width") = widgetWidth
                        WidgetSharedLibrary.Attribute(newWidget, "Height") = widgetHeight
                        WidgetSharedLibrary.Attribute(newWidget, "Visible") = vis

                        If (parentid > -1) Then
                            Dim locationPoint As New Point(widgetX, widgetY)
                            ' The file's coordinates are converted relative to the new control
                            ' before the pulldown height is subtracted from Y.
                            Dim targetLoc As Point = WidgetSharedLibrary.ClientPointToControl(locationPoint, ctlNewWidget)
                            WidgetSharedLibrary.Attribute(newWidget, "X") = targetLoc.X
                            WidgetSharedLibrary.Attribute(newWidget, "Y") = targetLoc.Y - m_pdmAdjust
                        End If
                    End If

                    ' Same identification and registration order as in Create. The list entry at
                    ' widgNumber holds the full path that createWidget appended.
                    newWidget.SysID = sysID
                    newWidget.ID = newWidgetID
                    eventFilter = BPWSysSetEvents(sysID, newWidgetID)
                    widgetName = m_myWidgetList(widgNumber)
                    WidgetManagement.AddNamedWidget(widgetName, newWidgetID, newWidget)
                End If
            End If
        Catch ex As Exception
            WidgetManagement.Report_Error(Errors.ImproperFileType)
        End Try

        Return newWidget
    End Function

    ' LibraryBPSYSTEM.OCX in BP/4 ...
    ' NOTE: The font attribute is a special case and is parsed by ParseFontDefinition.
    Private Sub ProcessAttributes(ByVal widget As IWidget, ByVal definition As String)
        ' Parses a line such as "5:Width 120": the prefix 5 gives the length of the name "Width",
        ' and the trimmed rest, "120", is the value. Spaces inside the name are removed. The value
        ' is converted to the runtime type of the widget's current value.
        Dim startCharCount As Integer = 0
        Dim nextColon As Integer = definition.IndexOf(":"c)
        Dim nextByteCount As Integer = 0
        Dim name As String = Nothing
        Dim value As String = Nothing

        If Integer.TryParse(definition.Substring(startCharCount, nextColon - startCharCount), nextByteCount) Then
            startCharCount = nextColon + 1

            ' The name length counts the spaces inside the name, and those spaces are removed
            ' afterwards. "8:Back Col ..." therefore reads the name "BackCol".
            name = definition.Substring(startCharCount, nextByteCount).Replace(" ", "")
            startCharCount += nextByteCount

            value = definition.Substring(startCharCount).Trim()
        End If

        If Not String.IsNullOrEmpty(name) AndAlso Not String.IsNullOrEmpty(value) Then
            ' The attribute is read first only to learn its type. An attribute whose current value
            ' is Nothing gets no value from the file.
            Dim iValue As Object = WidgetSharedLibrary.Attribute(widget, name)
            If iValue IsNot Nothing Then
                Dim vType As Type = iValue.GetType()

                ' Enum values are written from their integer form, for example "2".
                If vType.BaseType Is GetType([Enum]) Then
                    WidgetSharedLibrary.Attribute(widget, name) = Int32.Parse(value)
                ElseIf vType Is GetType([Boolean]) Then
                    Dim bval As Boolean = False

                    ' Only the exact text "1" means True; "0", "true" and any other text give
                    ' False.
                    If value = "1" Then
                        bval = True
                    End If

                    WidgetSharedLibrary.Attribute(widget, name) = bval
                ElseIf vType Is GetType([Double]) Then
                    Dim dval As Double = [Double].Parse(value)
                    WidgetSharedLibrary.Attribute(widget, name) = dval
                ElseIf vType Is GetType([Int32]) Then
                    WidgetSharedLibrary.Attribute(widget, name) = Int32.Parse(value)
                ElseIf vType Is GetType([Int64]) Then
                    WidgetSharedLibrary.Attribute(widget, name) = Int64.Parse(value)
                ElseIf vType Is GetType([Complex_Number]) Then
                    Dim bits As String() = value.Split(New [Char]() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                    Dim cnum As New Complex_Number()
                    cnum.r = [Double].Parse(bits(0))
                    cnum.i = [Double].Parse(bits(1))
                    WidgetSharedLibrary.Attribute(widget, name) = cnum
                ElseIf vType Is GetType([String]) Then
                    'Parse out first ":" and rest is part of the value
                    WidgetSharedLibrary.Attribute(widget, name) = value.Substring(value.IndexOf(":") + 1)
                ElseIf vType Is GetType(Int32()) Then
                    Dim arrayValue As Int32() = ParseIntegerArray(value)
                    WidgetSharedLibrary.Attribute(widget, name) = arrayValue
                ElseIf vType Is GetType(String()) Then
                    Dim arrayValue As String() = ParseStringArray(value)
                    ' An empty result keeps the widget's existing array instead of replacing it.
                    If arrayValue.Length > 0 Then
                        WidgetSharedLibrary.Attribute(widget, name) = arrayValue
                    End If
                ElseIf vType Is GetType([Double]()) Then
                    Dim arrayValue As [Double]() = ParseDoubleArray(value)
                    WidgetSharedLibrary.Attribute(widget, name) = arrayValue
                ElseIf vType Is GetType(Font) Then
                    Dim fontRef As Font = ParseFontDefinition(value)
                    WidgetSharedLibrary.Attribute(widget, name) = fontRef
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Parses "2 3:abc 2:de" into {"abc", "de"}. The first number is the count, and each entry is a
    ''' length, a colon and exactly that many characters, so values may contain spaces. When the
    ''' current line runs out before the count is reached, the next trimmed file line is read.
    ''' </summary>
    Private Function ParseStringArray(ByVal attributeLine As String) As String()
        Dim ret As New List(Of String)()
        Dim valuesExpected As Integer
        Dim nextColon As Integer
        Dim startCharCount As Integer = 0
        Dim nextByteCount As Integer = 0

        nextColon = attributeLine.IndexOf(" "c)
        valuesExpected = Integer.Parse(attributeLine.Substring(startCharCount, nextColon))
        Dim countOfEntriesReturned As Integer = 0
        Dim valuesReturned As Integer = 0
        Dim rest As String = attributeLine.Substring(nextColon + 1)

        While (valuesReturned < valuesExpected)
            If valuesReturned > 0 Then
                ' Each new line after the first value starts with a fresh "length:value" entry.
                rest = ReadAnotherLine()

                If rest Is Nothing Then
                    Exit While
                End If
            End If

            startCharCount = 0

            While valuesReturned < valuesExpected
                nextColon = rest.IndexOf(":"c)

                If nextColon < 0 Then
                    Exit While
                End If

                nextByteCount = Integer.Parse(rest.Substring(0, nextColon))
                startCharCount = nextColon + 1
                Dim value As String = rest.Substring(startCharCount, nextByteCount)
                ret.Add(value)

                valuesReturned += 1
                ' Moves past the value and the single space that separates entries. For "3:abc
                ' 2:de" this gives 2 + 3 + 1 = 6, leaving "2:de".
                startCharCount = startCharCount + nextByteCount + 1

                If startCharCount >= rest.Length Then
                    Exit While
                End If

                rest = rest.Substring(startCharCount)
            End While
        End While

        Return ret.ToArray()
    End Function

    ''' <summary>
    ''' Parses "3 1:5 2:10 1:7" into {5, 10, 7}. The leading count sets how many values are read,
    ''' and each space-separated token holds its value after the colon. When a line ends before the
    ''' count is reached, all tokens of the next file line are read.
    ''' </summary>
    Private Function ParseIntegerArray(ByVal attributeLine As String) As Int32()
        Dim ret As New List(Of Int32)

        Dim valuesExpected As Integer
        Dim nextColon As Integer
        Dim startCharCount As Integer = 0
        Dim nextByteCount As Integer = 0

        nextColon = attributeLine.IndexOf(" "c)
        valuesExpected = Integer.Parse(attributeLine.Substring(startCharCount, nextColon))
        Dim countOfEntriesReturned As Integer = 0
        Dim valuesReturned As Integer = 0
        Dim rest As String = attributeLine.Substring(nextColon + 1)
        Dim tmp() As String = rest.Split(New [Char]() {" "c}, StringSplitOptions.RemoveEmptyEntries)

        countOfEntriesReturned = tmp.Length
        While valuesReturned < valuesExpected
            If valuesReturned > 0 Then
                ' Every token on a continuation line is added, so the result can hold more values
                ' than the count if a line carries extra tokens.
                rest = ReadAnotherLine()

                If rest IsNot Nothing Then
                    tmp = rest.Split(New [Char]() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                    countOfEntriesReturned = tmp.Length
                End If
            End If

            ' The text before each colon must parse as an integer, or Integer.Parse throws and the
            ' load stops.
            For i As Integer = 0 To countOfEntriesReturned - 1
                nextColon = tmp(i).IndexOf(":"c)
                nextByteCount = Integer.Parse(tmp(i).Substring(0, nextColon))

                Dim numValue As Int32 = Int32.Parse(tmp(i).Substring(nextColon + 1))
                ret.Add(numValue)
                valuesReturned += 1
            Next
        End While

        Return ret.ToArray()
    End Function

    ''' <summary>
    ''' Uses the same layout and line continuation as ParseIntegerArray, for example "2 3:1.5
    ''' 4:2.25" gives {1.5, 2.25}, with values parsed in the current culture.
    ''' </summary>
    Private Function ParseDoubleArray(ByVal attributeLine As String) As [Double]()
        Dim ret As New List(Of [Double])

        Dim valuesExpected As Integer
        Dim nextColon As Integer
        Dim startCharCount As Integer = 0
        Dim nextByteCount As Integer = 0

        nextColon = attributeLine.IndexOf(" "c)
        valuesExpected = Integer.Parse(attributeLine.Substring(startCharCount, nextColon))
        Dim countOfEntriesReturned As Integer = 0
        Dim valuesReturned As Integer = 0
        Dim rest As String = attributeLine.Substring(nextColon + 1)
        Dim tmp() As String = rest.Split(New [Char]() {" "c}, StringSplitOptions.RemoveEmptyEntries)

        countOfEntriesReturned = tmp.Length

        While valuesReturned < valuesExpected
            If valuesReturned > 0 Then
                rest = ReadAnotherLine()
                If rest IsNot Nothing Then
                    tmp = rest.Split(New [Char]() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                    countOfEntriesReturned = tmp.Length
                End If
            End If

            For i As Integer = 0 To countOfEntriesReturned - 1
                nextColon = tmp(i).IndexOf(":"c)
                nextByteCount = Integer.Parse(tmp(i).Substring(0, nextColon))

                Dim numValue As Double = [Double].Parse(tmp(i).Substring(nextColon + 1))
                ret.Add(numValue)
                valuesReturned += 1
            Next
        End While

        Return ret.ToArray()
    End Function

    ''' <summary>
    ''' Parses a line such as "9:12 BY 16,BOLD ITALIC": 12 comes before " BY ", 16 is the pixel
    ''' height used for the font, and the style words follow the comma. The result is a 16 pixel
    ''' bold italic font. It is always built from the generic sans-serif family.
    ''' </summary>
    Private Function ParseFontDefinition(ByVal attributeLine As String) As Font
        Dim pointSize As Integer = 0
        Dim sizeY As Integer = 0
        Dim weight As Integer = 400
        Dim underline As Boolean = False
        Dim bold As Boolean = False
        Dim italic As Boolean = False
        Dim katakana As Boolean = False
        Dim fontFace As String = [String].Empty
        Dim pos As Integer = 0
        Dim nextColon As Integer = attributeLine.IndexOf(":"c)
        Dim nextByteCount As Integer = Integer.Parse(attributeLine.Substring(0, nextColon))
        fontFace = attributeLine.Substring(nextColon + 1)
        nextColon = fontFace.IndexOf(" BY ")
        ' The text before " BY " must be an integer, or the parse throws and the load stops.
        pointSize = Integer.Parse(fontFace.Substring(0, nextColon))
        pos = nextColon + 4

        ' Without a comma, everything after " BY " is the height and no style words are read.
        nextColon = fontFace.IndexOf(",")
        If nextColon < 0 Then
            sizeY = Integer.Parse(fontFace.Substring(pos))
        Else
            sizeY = Integer.Parse(fontFace.Substring(pos, nextColon - pos))
            fontFace = fontFace.Substring(nextColon + 1)

            underline = fontFace.Contains("UNDERLINE")
            bold = fontFace.Contains("BOLD")
            italic = fontFace.Contains("ITALIC")
            katakana = fontFace.Contains("KATAKANA")
        End If

        ' FontStyle.Regular is zero (0); the other styles are added as flags.
        Dim fStyle As FontStyle = FontStyle.Regular
        If bold Then
            fStyle = fStyle Or FontStyle.Bold
        End If
        If underline Then
            fStyle = fStyle Or FontStyle.Underline
        End If
        If italic Then
            fStyle = fStyle Or FontStyle.Italic
        End If
        Dim charSet As Byte = 0
        If katakana Then
            ' KATAKANA sets the GDI character set passed to the Font constructor to 128; otherwise
            ' it stays 0.
            charSet = 128
        End If
        Dim familyFont As New FontFamily(GenericFontFamilies.SansSerif)
        Dim myFont As New Font(familyFont, sizeY, fStyle, GraphicsUnit.Pixel, charSet)

        Return myFont
    End Function

    ''' <summary>
    ''' createWidget calls this on each widget it creates. This widget needs no setup beyond its
    ''' constructor.
    ''' </summary>
    Public Sub Initialize() Implements IWidget.Initialize

    End Sub
End Class
