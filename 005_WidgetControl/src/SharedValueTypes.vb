''' <summary>
''' Value holders that several widgets and dialogs share. Callers write their fields directly,
''' so they are Structures.
''' </summary>
Public Structure Complex_Number
   Public r As Double
   Public i As Double
End Structure

''' <summary>
''' A number that may have been given as text (t tells which): n holds the number, s the text.
''' </summary>
Public Structure NumberOrString
   Public n As Double
   Public s As String
   Public t As Type

   Public Sub New(ByVal value As Double)
      n = value
      s = value.ToString()
      t = GetType(Double)
   End Sub

   ''' <summary>
   ''' n is set only when the text is a number; otherwise it stays 0.
   ''' </summary>
   Public Sub New(ByVal value As String)
      s = value
      t = GetType(String)
      Double.TryParse(value, n)
   End Sub

   Public Shared Operator >(ByVal a As NumberOrString, ByVal b As NumberOrString) As Boolean
      Return a.n > b.n
   End Operator

   Public Shared Operator <(ByVal a As NumberOrString, ByVal b As NumberOrString) As Boolean
      Return a.n < b.n
   End Operator
End Structure

''' <summary>
''' A number in each of the forms the number widgets read; t is the type it was given as.
''' </summary>
Public Structure Number
   Public t As Type
   Public s As String
   Public d As Double
   Public n As Single
   Public i16 As Short
   Public i32 As Integer
   Public i64 As Long

   ''' <summary>
   ''' A value that does not convert to a number is reported as InvalidValue (callers read
   ''' GetLastError right after); the fields then stay 0.
   ''' </summary>
   Public Sub New(ByVal value As Object)
      If value Is Nothing Then value = String.Empty
      t = value.GetType()
      s = value.ToString()
      Try
         d = Convert.ToDouble(value)
      Catch ex As Exception
         WidgetManagement.Report_Error(Errors.InvalidValue)
         Return
      End Try
      n = CSng(d)
      If d >= Short.MinValue AndAlso d <= Short.MaxValue Then i16 = CShort(d)
      If d >= Integer.MinValue AndAlso d <= Integer.MaxValue Then i32 = CInt(d)
      If d >= Long.MinValue AndAlso d <= Long.MaxValue Then i64 = CLng(d)
   End Sub
End Structure

''' <summary>
''' One string (t is String, in s) or an array of strings (t is String(), in a).
''' </summary>
Public Structure StringOrStringArray
   Public t As Type
   Public s As String
   Public a() As String

   Public Sub New(ByVal value As String)
      t = GetType(String)
      s = value
   End Sub

   Public Sub New(ByVal value() As String)
      t = GetType(String())
      a = value
   End Sub
End Structure
