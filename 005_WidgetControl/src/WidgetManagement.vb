Imports System.IO
Imports System.Reflection

''' <summary>
''' The widget manager between the widgets and the interpreter host: errors and events for the
''' host, fonts, pens, help preferences, the host's client window and the level-0 windows.
''' </summary>
Public NotInheritable Class WidgetManagement

   Private Shared ReadOnly s_lock As New Object()
   Private Shared s_lastError As Errors = Errors.Success
   Private Shared s_clientWindow As WidgetClientWindow
   Private Shared ReadOnly s_names As New Dictionary(Of Object, String)()
   Private Shared ReadOnly s_queue As New Queue(Of String())()
   Private Shared s_widgetTypes As Dictionary(Of String, Type)
   Private Shared ReadOnly s_fontSpecs As New Dictionary(Of IntPtr, String)()
   Private Shared s_nextFont As Integer = 0
   Private Shared s_preferences As Dictionary(Of String, String)

   ''' <summary>
   ''' The host hears each error and each event that is not queued through these.
   ''' </summary>
   Public Shared Event ErrorReported(ByVal errorNumber As Errors)
   Public Shared Event EventLogged(ByVal widgetName As String, ByVal eventNo As Integer, ByVal eventName As String)

   Private Sub New()
   End Sub

#Region "Errors"

   ''' <summary>
   ''' Keeps the error number for the host, which reads it with GetLastError and clears it.
   ''' </summary>
   Public Shared Sub Report_Error(ByVal errorNumber As Errors)
      s_lastError = errorNumber
      RaiseEvent ErrorReported(errorNumber)
   End Sub

   Public Shared Function GetLastError() As Errors
      Return s_lastError
   End Function

   Public Shared Sub ClearLastError()
      s_lastError = Errors.Success
   End Sub

#End Region

#Region "Events"

   Public Shared SysQueueEvents As Boolean = False
   ''' <summary>
   ''' When not empty, only events of this name, or of the widget of this name, are queued.
   ''' </summary>
   Public Shared SysEventNamefilter As String = String.Empty
   Public Shared SysEventWidgetfilter As String = String.Empty

   ''' <summary>
   ''' Hands a widget's event to the host: queued for the system widget while SysQueueEvents is on,
   ''' raised as EventLogged otherwise. Timer threads call it too.
   ''' </summary>
   Public Shared Sub BPW_log_event(ByVal widget As Object, ByVal eventNo As Integer, ByVal name As String)
      Dim widgetName As String = GetWidgetName(widget)
      If SysQueueEvents Then
         If (String.IsNullOrEmpty(SysEventNamefilter) OrElse String.Equals(SysEventNamefilter, name, StringComparison.OrdinalIgnoreCase)) AndAlso
            (String.IsNullOrEmpty(SysEventWidgetfilter) OrElse String.Equals(SysEventWidgetfilter, widgetName, StringComparison.OrdinalIgnoreCase)) Then
            SyncLock s_lock
               s_queue.Enqueue(New String() {widgetName, name})
            End SyncLock
         End If
      Else
         RaiseEvent EventLogged(widgetName, eventNo, name)
      End If
   End Sub

   ''' <summary>
   ''' The oldest queued event as {widget name, event name}, removed from the queue; an empty
   ''' array when none is queued.
   ''' </summary>
   Public Shared Function SysQueuedEvent() As String()
      SyncLock s_lock
         If s_queue.Count = 0 Then Return New String() {}
         Return s_queue.Dequeue()
      End SyncLock
   End Function

   Public Shared ReadOnly Property SysQueuedEvents() As Long
      Get
         SyncLock s_lock
            Return s_queue.Count
         End SyncLock
      End Get
   End Property

   ''' <summary>
   ''' Empties the queue and gives the number of events removed.
   ''' </summary>
   Public Shared ReadOnly Property SysFlushQueuedEvents() As Long
      Get
         SyncLock s_lock
            Dim count As Long = s_queue.Count
            s_queue.Clear()
            Return count
         End SyncLock
      End Get
   End Property

   ''' <summary>
   ''' The user closed a Closeable level-0 window: the host hears it as a CLOSE event of that
   ''' window's widget.
   ''' </summary>
   Public Shared Sub SystemCloseEvent(ByVal form As WidgetForm)
      If form.Controls.Count > 0 Then BPW_log_event(form.Controls(0), 0, "CLOSE")
   End Sub

   ''' <summary>
   ''' The user chose an item of a level-0 window's system menu: the host hears it as a SYSTEM MENU
   ''' event of that window's widget and reads the item from SystemMenuEvent.
   ''' </summary>
   Public Shared Sub SystemMenuEvent(ByVal widget As IWidget)
      BPW_log_event(widget, 0, "SYSTEM MENU")
   End Sub

#End Region

#Region "Widgets"

   Public Shared Sub AddNamedWidget(ByVal name As String, ByVal id As Short, ByVal widget As Object)
      SyncLock s_lock
         s_names(widget) = name
      End SyncLock
   End Sub

   Private Shared Function GetWidgetName(ByVal widget As Object) As String
      SyncLock s_lock
         If widget IsNot Nothing AndAlso s_names.ContainsKey(widget) Then Return s_names(widget)
      End SyncLock
      If TypeOf widget Is Control Then Return CType(widget, Control).Name
      If TypeOf widget Is ToolStripItem Then Return CType(widget, ToolStripItem).Name
      Return String.Empty
   End Function

   Public Shared Function GetWidgetID(ByVal widget As Object) As Short
      Dim w As IWidget = TryCast(widget, IWidget)
      If w Is Nothing Then Return 0
      Return w.ID
   End Function

   ''' <summary>
   ''' The IWidget class whose Shared WidgetName matches the creation expression, case and spaces
   ''' aside, among the assemblies beside the program; Nothing when none does.
   ''' </summary>
   Public Shared Function GetWidgetType(ByVal creationExpression As String) As Type
      SyncLock s_lock
         If s_widgetTypes Is Nothing Then
            s_widgetTypes = New Dictionary(Of String, Type)()
            Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
            For Each file As String In Directory.GetFiles(dir, "*.dll").Concat(Directory.GetFiles(dir, "*.exe"))
               Try
                  For Each t As Type In Assembly.LoadFrom(file).GetExportedTypes()
                     If t.IsClass AndAlso Not t.IsAbstract AndAlso GetType(IWidget).IsAssignableFrom(t) Then
                        Dim p As PropertyInfo = t.GetProperty("WidgetName", BindingFlags.Public Or BindingFlags.Static)
                        If p IsNot Nothing Then s_widgetTypes(NormalizeName(CStr(p.GetValue(Nothing, Nothing)))) = t
                     End If
                  Next
               Catch ex As Exception
                  ' Not a .NET assembly, or one whose types can't be loaded here.
               End Try
            Next
         End If
         Dim found As Type = Nothing
         If creationExpression IsNot Nothing Then s_widgetTypes.TryGetValue(NormalizeName(creationExpression), found)
         Return found
      End SyncLock
   End Function

   Private Shared Function NormalizeName(ByVal name As String) As String
      Return name.Replace(" ", "").ToUpperInvariant()
   End Function

#End Region

#Region "Windows"

   ''' <summary>
   ''' The host's client window, created on the first call.
   ''' </summary>
   Public Shared Function GetClientWindow() As WidgetClientWindow
      If s_clientWindow Is Nothing OrElse s_clientWindow.IsDisposed Then s_clientWindow = New WidgetClientWindow()
      Return s_clientWindow
   End Function

   ''' <summary>
   ''' The client window's client area in screen coordinates; empty while there is none.
   ''' </summary>
   Public Shared ReadOnly Property ClientRectangle() As Rectangle
      Get
         If s_clientWindow Is Nothing OrElse s_clientWindow.IsDisposed Then Return Rectangle.Empty
         Return s_clientWindow.RectangleToScreen(s_clientWindow.ClientRectangle)
      End Get
   End Property

   ''' <summary>
   ''' Brings the host's main window to the front.
   ''' </summary>
   Public Shared Sub BPW_FocusHTBasicWindow()
      If s_clientWindow IsNot Nothing AndAlso Not s_clientWindow.IsDisposed Then s_clientWindow.Activate()
   End Sub

   ''' <summary>
   ''' A new top-level window for the widget with this ID, not yet shown; its system menu choices
   ''' reach the host (SystemMenuEvent).
   ''' </summary>
   Public Shared Function SysCreateDialog(ByVal id As Short) As ContainedForm
      Dim form As New ContainedForm()
      AddHandler form.SystemMenuClicked, AddressOf SystemMenuEvent
      Return form
   End Function

   Private Delegate Sub ShowDialogDelegate(ByVal form As WidgetForm, ByVal visible As Boolean)

   Public Shared Sub ShowDialog(ByVal form As WidgetForm, ByVal visible As Boolean)
      If form.InvokeRequired Then
         form.Invoke(New ShowDialogDelegate(AddressOf ShowDialog), New Object() {form, visible})
      Else
         form.Visible = visible
      End If
   End Sub

   Public Shared Function GetSystemFont() As Font
      If s_clientWindow Is Nothing Then Return Nothing
      Return s_clientWindow.Font
   End Function

#End Region

#Region "Pens and fonts"

   Private Shared ReadOnly s_palette() As Color = {Color.Black, Color.White, Color.Red, Color.Yellow, Color.Green,
      Color.Cyan, Color.Blue, Color.Magenta, Color.Gray, Color.Orange, Color.DarkGreen, Color.Teal, Color.Navy,
      Color.Purple, Color.Brown, Color.Silver}

   ''' <summary>
   ''' The colour of a pen number; the palette repeats past its last pen.
   ''' </summary>
   Public Shared Function pen_color(ByVal pen As Integer) As Color
      Return s_palette(Math.Abs(pen) Mod s_palette.Length)
   End Function

   ''' <summary>
   ''' A FONTS spec is "family,size[,BOLD][,ITALIC][,UNDERLINE][,STRIKEOUT]", size in points.
   ''' hFont receives a handle from which WidgetGetFontSpec reads the spec back. A spec that can't
   ''' be read is reported as InvalidFont and gives Nothing.
   ''' </summary>
   Public Shared Function WidgetCreateFont(ByVal spec As String, ByRef hFont As IntPtr) As Font
      hFont = IntPtr.Zero
      Dim parts() As String = If(spec, "").Split(","c)
      Dim size As Single
      If parts.Length < 2 OrElse parts(0).Trim() = "" OrElse Not Single.TryParse(parts(1).Trim(), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, size) OrElse size <= 0 Then
         Report_Error(Errors.InvalidFont)
         Return Nothing
      End If
      Dim style As FontStyle = FontStyle.Regular
      Dim names() As String = {"BOLD", "ITALIC", "UNDERLINE", "STRIKEOUT"}
      Dim styles() As FontStyle = {FontStyle.Bold, FontStyle.Italic, FontStyle.Underline, FontStyle.Strikeout}
      For i As Integer = 2 To parts.Length - 1
         Dim k As Integer = Array.IndexOf(names, parts(i).Trim().ToUpperInvariant())
         If k < 0 Then
            Report_Error(Errors.InvalidFont)
            Return Nothing
         End If
         style = style Or styles(k)
      Next
      Dim canonical As String = parts(0).Trim() & "," & size.ToString(Globalization.CultureInfo.InvariantCulture)
      For k As Integer = 0 To names.Length - 1
         If (style And styles(k)) <> 0 Then canonical &= "," & names(k)
      Next
      SyncLock s_lock
         s_nextFont += 1
         hFont = New IntPtr(s_nextFont)
         s_fontSpecs(hFont) = canonical
      End SyncLock
      Return New Font(parts(0).Trim(), size, style)
   End Function

   Public Shared Function WidgetGetFontSpec(ByVal hFont As IntPtr) As String
      SyncLock s_lock
         If s_fontSpecs.ContainsKey(hFont) Then Return s_fontSpecs(hFont)
      End SyncLock
      Return String.Empty
   End Function

#End Region

#Region "Help preferences"

   ''' <summary>
   ''' The host's help preferences, from the lines "ContextHelpOnF1=1" and
   ''' "ContextHelpOnRightClick=1" of the wb.ini file beside the program.
   ''' </summary>
   Public Shared Function ShowContextHelpOnF1() As Boolean
      Return Preference("ContextHelpOnF1") = "1"
   End Function

   Public Shared Function ShowContextHelpOnRightClick() As Boolean
      Return Preference("ContextHelpOnRightClick") = "1"
   End Function

   Private Shared Function Preference(ByVal key As String) As String
      SyncLock s_lock
         If s_preferences Is Nothing Then
            s_preferences = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            Dim ini As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "wb.ini")
            If File.Exists(ini) Then
               For Each line As String In File.ReadAllLines(ini)
                  Dim eq As Integer = line.IndexOf("="c)
                  If eq > 0 Then s_preferences(line.Substring(0, eq).Trim()) = line.Substring(eq + 1).Trim()
               Next
            End If
         End If
         Dim value As String = Nothing
         s_preferences.TryGetValue(key, value)
         Return value
      End SyncLock
   End Function

#End Region

End Class
