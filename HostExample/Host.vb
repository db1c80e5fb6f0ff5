Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Threading

''' <summary>
''' A short example of the interpreter host's part: it opens the host's client window, creates
''' and attaches the system widget, loads the layout file named on the command line, and then
''' drives the widgets by lines read from standard input:
'''   attr=value   sets an attribute through the system widget ("*" addresses the system widget)
'''   attr?        prints the attribute's value
'''   dialog TYPE attr=value ...   shows a common dialog and prints its result
'''   quit         closes the program (as does the end of input)
''' Each logged event is printed as "EVENT widget event", each reported error as
''' "ERROR number name".
''' </summary>
Public Module Host

    Private s_window As WidgetClientWindow
    Private s_system As WSystemWidget.WSystemWidget

    Public Sub Main(ByVal args() As String)
        AddHandler WidgetManagement.EventLogged, Sub(widget, number, name) Console.WriteLine("EVENT " & widget & " " & name)
        AddHandler WidgetManagement.ErrorReported, Sub(errorNumber) Console.WriteLine("ERROR " & CInt(errorNumber) & " " & errorNumber.ToString())
        s_window = WidgetManagement.GetClientWindow()
        s_system = New WSystemWidget.WSystemWidget()
        s_system.ID = WSystemWidget.WSystemWidget.BPWSysCreateWidget(New StringBuilder(WSystemWidget.WSystemWidget.WidgetName), 0)
        s_system.AddToParent(s_window)
        AddHandler s_window.Shown, Sub()
                                       If args.Length > 0 Then Command("*Load=" & args(0))
                                       Dim reader As New Thread(AddressOf ReadInput) With {.IsBackground = True}
                                       reader.Start()
                                   End Sub
        Application.Run(s_window)
    End Sub

    Private Sub ReadInput()
        Dim line As String = Console.ReadLine()
        While line IsNot Nothing AndAlso line.Trim() <> "quit"
            Dim command As String = line.Trim()
            If command <> "" Then s_window.Invoke(New Action(Sub() Host.Command(command)))
            line = Console.ReadLine()
        End While
        s_window.Invoke(New Action(AddressOf s_window.Close))
    End Sub

    ''' <summary>
    ''' Carries out one typed command on the window's thread.
    ''' </summary>
    Public Sub Command(ByVal text As String)
        WidgetManagement.ClearLastError()
        Try
            If text.StartsWith("dialog ") Then
                ShowCommonDialog(text.Substring(7))
            ElseIf text.EndsWith("?") Then
                Dim name As String = text.Substring(0, text.Length - 1).Trim()
                If Not s_system.HasAttribute(name) Then
                    WidgetManagement.Report_Error(Errors.UndefinedWidgetAttribute)
                Else
                    Console.WriteLine(Show(s_system(name)))
                End If
            ElseIf text.Contains("=") Then
                Dim name As String = text.Substring(0, text.IndexOf("="c)).Trim()
                Dim value As String = text.Substring(text.IndexOf("="c) + 1)
                Dim t As Type = s_system.AttributeType(name)
                If t Is Nothing Then
                    WidgetManagement.Report_Error(Errors.UndefinedWidgetAttribute)
                Else
                    s_system(name) = ToType(value, t)
                End If
            Else
                Console.Error.WriteLine("unknown command: " & text)
            End If
        Catch ex As Exception
            While ex.InnerException IsNot Nothing
                ex = ex.InnerException
            End While
            Console.Error.WriteLine("failed: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the common dialog whose WidgetName is TYPE, in the order the dialogs require: the
    ''' dialog, its WidgetDialog, the buttons, the given attributes, FinalizeLayout, ShowDialog. Then
    ''' prints the button chosen and the dialog's result attributes.
    ''' </summary>
    Private Sub ShowCommonDialog(ByVal text As String)
        Dim words() As String = text.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        Dim dialogType As Type = GetType(CommonDialogs.DError).Assembly.GetTypes().FirstOrDefault(
            Function(t) GetType(IDialog).IsAssignableFrom(t) AndAlso
                String.Equals(CStr(t.GetProperty("WidgetName").GetValue(Nothing, Nothing)), words(0), StringComparison.OrdinalIgnoreCase))
        If dialogType Is Nothing Then
            WidgetManagement.Report_Error(Errors.UndefinedDialogType)
            Return
        End If
        Dim given As New List(Of KeyValuePair(Of String, String))
        For Each word As String In words.Skip(1)
            If word.Contains("=") OrElse given.Count = 0 Then
                given.Add(New KeyValuePair(Of String, String)(word.Substring(0, Math.Max(0, word.IndexOf("="c))), word.Substring(word.IndexOf("="c) + 1)))
            Else
                given(given.Count - 1) = New KeyValuePair(Of String, String)(given(given.Count - 1).Key, given(given.Count - 1).Value & " " & word)
            End If
        Next
        Dim d As IDialog = CType(Activator.CreateInstance(dialogType), IDialog)
        Using frame As New WidgetDialog()
            frame.AddDDialogControl(CType(d, Control))
            d.DialogButtons = d.DefaultButtons
            d.DefaultButton = d.DefaultButton
            For Each attr As KeyValuePair(Of String, String) In given
                Dim t As Type = d.AttributeType(attr.Key)
                If t Is Nothing Then
                    WidgetManagement.Report_Error(Errors.UndefinedWidgetAttribute)
                Else
                    d(attr.Key) = ToType(attr.Value, t)
                End If
            Next
            d.FinalizeLayout()
            frame.ShowDialog()
            Console.WriteLine(frame.GetSelectedButton())
            Dim results() As String = {"Value"}
            Select Case words(0).ToUpperInvariant()
                Case "COMBO" : results = {"Selection", "Text"}
                Case "FILE" : results = {"Selection"}
                Case "LIST" : results = {"Selection", If(CBool(d("MultiSelect")), "SELECTEDITEMS", "SELECTEDITEM")}
                Case "NUMBER", "KEYPAD", "STRING"
                Case Else : results = {}
            End Select
            For Each name As String In results
                Console.WriteLine(name & " " & Show(d(name)))
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Typed text as a value of the attribute's type: numbers, Boolean, colour names, enum
    ''' members by name or number, comma-separated arrays, and the shared value holders.
    ''' </summary>
    Public Function ToType(ByVal text As String, ByVal t As Type) As Object
        Dim inv As CultureInfo = CultureInfo.InvariantCulture
        If t Is GetType(String) OrElse t Is GetType(Object) Then Return text
        If t.IsArray Then
            Dim parts() As String = If(text = "", New String() {}, text.Split(","c))
            Dim arr As Array = Array.CreateInstance(t.GetElementType(), parts.Length)
            For i As Integer = 0 To parts.Length - 1
                arr.SetValue(ToType(parts(i).Trim(), t.GetElementType()), i)
            Next
            Return arr
        End If
        If t Is GetType(Boolean) Then Return text.Trim() = "1" OrElse text.Trim().Equals("true", StringComparison.OrdinalIgnoreCase)
        If t.IsEnum Then Return [Enum].Parse(t, text.Trim(), True)
        If t Is GetType(Color) Then Return ColorTranslator.FromHtml(text.Trim())
        If t.IsPrimitive OrElse t Is GetType(Decimal) Then Return Convert.ChangeType(text.Trim(), t, inv)
        If t Is GetType(Complex_Number) Then
            Dim parts() As String = text.Split(New Char() {" "c, ","c}, StringSplitOptions.RemoveEmptyEntries)
            Return New Complex_Number() With {.r = Double.Parse(parts(0), inv), .i = Double.Parse(parts(1), inv)}
        End If
        If t Is GetType(IntegerOrIntegerArray) Then
            If text.Contains(",") Then Return New IntegerOrIntegerArray() With {.t = GetType(Integer()), .a = CType(ToType(text, GetType(Integer())), Integer())}
            Return New IntegerOrIntegerArray() With {.t = GetType(Integer), .n = Integer.Parse(text.Trim(), inv)}
        End If
        If t Is GetType(StringOrStringArray) AndAlso text.Contains(",") Then Return New StringOrStringArray(text.Split(","c))
        Dim fromText As ConstructorInfo = t.GetConstructor(New Type() {GetType(String)})
        If fromText Is Nothing Then fromText = t.GetConstructor(New Type() {GetType(Object)})
        If fromText IsNot Nothing Then Return fromText.Invoke(New Object() {text})
        Return System.ComponentModel.TypeDescriptor.GetConverter(t).ConvertFromInvariantString(text)
    End Function

    ''' <summary>
    ''' A value as text: arrays joined with ",", colours by name, value holders as their set fields.
    ''' </summary>
    Public Function Show(ByVal value As Object) As String
        If value Is Nothing Then Return ""
        If TypeOf value Is String Then Return CStr(value)
        If TypeOf value Is Array Then Return String.Join(",", CType(value, Array).Cast(Of Object)().Select(Function(v) Show(v)))
        If TypeOf value Is Color Then Return ColorTranslator.ToHtml(CType(value, Color))
        Dim t As Type = value.GetType()
        If t.IsValueType AndAlso Not t.IsPrimitive AndAlso Not t.IsEnum AndAlso t.Namespace = "WidgetControl" Then
            Dim fields As New List(Of String)
            For Each f As FieldInfo In t.GetFields()
                If f.Name <> "t" AndAlso f.GetValue(value) IsNot Nothing Then fields.Add(f.Name & "=" & Show(f.GetValue(value)))
            Next
            Return String.Join(" ", fields)
        End If
        Return Convert.ToString(value, CultureInfo.InvariantCulture)
    End Function

End Module
