#Region "Import Statements"

Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

'******************************************************************************
' File:                 WidgetSharedLibrary.vb
'
' Summary:              This file implements a library of shared widget
'                       subroutines to apply widget properties. 
'
' Version:              1.0.0.0
'
'******************************************************************************


#End Region

''' <summary>
''' These are shared helpers that apply dialog properties to a widget's form when the widget is
''' level-0, and to the control otherwise. Every form access is marshalled to the form's own thread.
''' </summary>
Public NotInheritable Class WidgetSharedLibrary
#Region "Private Delegates"

    ''' <summary>
    ''' Each delegate matches one getter or setter, so that member can call itself again through
    ''' Control.Invoke on the thread that owns the handle. Invoke blocks the caller until that
    ''' thread runs the call.
    ''' </summary>
    Private Delegate Function GetBorderWidthDelegate(ByVal f As Form) As Integer
    Public Delegate Function GetCloseableDelegate(ByVal f As WidgetForm) As Boolean
    Private Delegate Function GetHeightDelegate(ByVal WidgetForm As WidgetForm) As Integer
    Private Delegate Function GetMaximizableDelegate(ByVal form As WidgetForm) As Boolean
    Private Delegate Function GetMinimizableDelegate(ByVal form As WidgetForm) As Boolean
    Private Delegate Function GetMovableDelegate(ByVal form As WidgetForm) As Boolean
    Private Delegate Function GetResizableDelegate(ByVal form As WidgetForm) As Boolean
    Private Delegate Function GetRowsDelegate(ByVal WidgetForm As WidgetForm, ByVal widgCont As Control) As Integer
    Private Delegate Function GetSystemMenuCountDelegate(ByVal form As WidgetForm) As Integer
    Private Delegate Function GetSystemMenuDelegate(ByVal form As WidgetForm) As String()
    Private Delegate Function GetSystemMenuEventDelegate(ByVal form As WidgetForm) As Integer
    Private Delegate Function GetTitleDelegate(ByVal form As WidgetForm) As String
    Private Delegate Function GetTitlebarHeightDelegate(ByVal f As Form) As Integer
    Private Delegate Function GetWidthDelegate(ByVal form As WidgetForm) As Integer
    Private Delegate Function GetXDelegate(ByVal form As Form) As Integer
    Private Delegate Function GetYDelegate(ByVal form As Form) As Integer
    Private Delegate Function IsLevel0WidgetDelegate(ByVal widg As Object) As Boolean
    Private Delegate Sub SetCloseableDelegate(ByVal f As WidgetForm, ByVal value As Boolean)
    Private Delegate Sub SetColumnsDelegate(ByVal form As WidgetForm, ByVal value As Integer, ByVal widgetWidth As Integer)
    Private Delegate Sub SetHeightDelegate(ByVal form As WidgetForm, ByVal value As Integer)
    Private Delegate Sub SetMaximizableDelegate(ByVal form As WidgetForm, ByVal value As Boolean)
    Private Delegate Sub SetMinimizableDelegate(ByVal form As WidgetForm, ByVal value As Boolean)
    Private Delegate Sub SetMovableDelegate(ByVal form As WidgetForm, ByVal value As Boolean)
    Private Delegate Sub SetResizableDelegate(ByVal form As WidgetForm, ByVal value As Boolean)
    Private Delegate Sub SetRowsDelegate(ByVal form As WidgetForm, ByVal value As Integer, ByVal widgetHeight As Integer)
    Private Delegate Sub SetSystemMenuDelegate(ByVal form As WidgetForm, ByVal value() As String)
    Private Delegate Sub SetTitleDelegate(ByVal form As WidgetForm, ByVal value As String)
    Private Delegate Sub SetWidgetVisibleDelegate(ByVal cont As Control, ByVal value As Boolean)
    Private Delegate Sub SetWidthDelegate(ByVal form As WidgetForm, ByVal value As Integer)
    Private Delegate Sub SetXDelegate(ByVal form As Form, ByVal value As Integer)
    Private Delegate Sub SetYDelegate(ByVal form As Form, ByVal value As Integer)

#End Region

#Region "Member Variables"

    ' Added the following line of code to fix a threading issue that was
    ' causing the display screen to access violation program errors.
    Private Shared recursionStack As Integer

    ''' <summary>
    ''' This padding is added to form width and height. It is tripled to 6 when the form has no
    ''' control box.
    ''' </summary>
    Private Const m_WHPad As Integer = 2

#End Region

    ' Dictionary for a quick lookup from a lower case attribute name to a property member name.
    ' TYPE -> (Lower Case Name -> Member Name)
    Private Shared s_attributeLookup As New Dictionary(Of Type, Dictionary(Of String, String))

    ''' <summary>
    ''' This prevents instances, since every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

#Region "Property Lookup"

    ''' <summary>
    ''' Gets the lookup value for the specified widget type.
    ''' </summary>
    ''' <param name="type">Type used to lookup an attribute name.</param>
    ''' <param name="name">Name of the attribute to look up.</param>
    ''' <returns>The attribute lookup value for this type.</returns>
    Private Shared ReadOnly Property Lookup(ByVal type As Type, ByVal name As String) As String
        Get
            ' Strip out the "*" if it's there (from procedure overload).
            Dim iname As String = name
            ' A leading "*" is removed for the lookup only. When nothing matches, the name comes
            ' back unchanged, "*" included.
            If iname.StartsWith("*", StringComparison.Ordinal) Then
                iname = iname.Remove(0, 1)
            End If

            ' Check to see if the dictionary for this type exists in the master dictionary.
            If s_attributeLookup.ContainsKey(type) Then
                ' It does exist, so check to see if the name exists in the sub dictionary.
                ' The sub dictionary ignores case.
                If s_attributeLookup(type).ContainsKey(iname) Then
                    ' It exists, so we have a match.
                    Return s_attributeLookup(type)(iname)
                End If
            Else
                ' It doesn't exist, so create it.
                Dim dic As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

                ' Insert this dictionary into the master.
                s_attributeLookup.Add(type, dic)

                ' Walk through all properties for the type and fill in the dictionary.
                Dim tname As String
                ' The per-type table is built once, on the first lookup for that type, from the
                ' public instance and static properties. Properties added to the type later are
                ' never picked up.
                For Each p As PropertyInfo In type.GetProperties()
                    tname = p.Name

                    ' The value is always the original name.
                    If Not dic.ContainsKey(tname) Then dic.Add(tname, tname)
                Next

                ' Now that the dictionary has been built up with the properties,
                ' check to see if this key now works.
                If s_attributeLookup(type).ContainsKey(iname) Then
                    ' It exists, so we have a match.
                    Return s_attributeLookup(type)(iname)
                End If
            End If

            ' Couldn't find anything.
            Return name
        End Get
    End Property

    ''' <summary>
    ''' Tries to retrieve 'meta-data' from the widget widg for the property with the name name.
    ''' </summary>
    ''' <param name="widg">The widget to retrieve the attribute from.</param>
    ''' <param name="name">Name of the attribute.</param>
    ''' <returns>A PropertyInfo object.  If this value is 
    '''     <c>Nothing</c>, the property could not be found.</returns>
    Public Shared ReadOnly Property GetProp(ByVal widg As Object, ByVal name As String) As PropertyInfo
        Get
            ' No property found by default.
            Dim prop As PropertyInfo = Nothing
            ' widg and name must not be Nothing. widg.GetType() and name.Replace are called
            ' without a check, and callers such as HasAttribute add no guard.
            Dim t As Type = widg.GetType()

            ' Spaces are removed before the lookup, so "HELP FILE" becomes "HELPFILE" and matches
            ' a property such as HelpFile in any case. When a derived class shadows a property,
            ' GetProperty by name throws AmbiguousMatchException. The retry with DeclaredOnly then
            ' returns the copy declared on the runtime type itself, or Nothing if only a base
            ' class declares it.
            Try
                ' Look for the property.
                prop = t.GetProperty(Lookup(t, name.Replace(" ", "")))
            Catch e As Reflection.AmbiguousMatchException
                ' If this occurs, then we have multiple definitions of the same
                ' property (overload) and that is the best check to make.
                prop = t.GetProperty(Lookup(t, name.Replace(" ", "")), Reflection.BindingFlags.[Public] Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.DeclaredOnly)
            End Try

            Return prop
        End Get
    End Property

#End Region

#Region "Attributes"

    ''' <summary>
    ''' Retrieves an Attribute value for the widget widg.
    ''' </summary>
    ''' <param name="widg">Widget to get the attribute.</param>
    ''' <param name="name">Name of the attribute.</param>
    ''' <returns>The value of widget[name].  
    ''' If this value is null, the property could not be found.</returns>
    Public Shared Property Attribute(ByVal widg As Object, ByVal name As String) As Object
        Get
            Dim p As PropertyInfo = GetProp(widg, name)

            If p IsNot Nothing Then
                ' An unknown name gives Nothing, the same result as a property whose value is
                ' Nothing. Use HasAttribute to tell the two apart.
                Return (p.GetValue(widg, Nothing))
            End If
            Return Nothing
        End Get
        Set(ByVal value As Object)
            Dim p As PropertyInfo = GetProp(widg, name)

            If p IsNot Nothing Then
                ' An unknown name is ignored without error. SetValue does no type conversion, so a
                ' value of the wrong type throws ArgumentException.
                p.SetValue(widg, value, BindingFlags.Default, Nothing, Nothing, Nothing)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns the type of the widget's attribute based on the name value.
    ''' </summary>
    ''' <param name="widg">Widget to get the attribute.</param>
    ''' <param name="name">Name of the attribute.</param>
    ''' <returns>The type if the attribute exists, Nothing otherwise.</returns>
    Public Shared ReadOnly Property AttributeType(ByVal widg As Object, ByVal name As String) As Type
        Get
            Dim p As PropertyInfo = GetProp(widg, name)

            If p IsNot Nothing Then
                Return p.PropertyType
            End If

            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Determines if the widget has an attribute.
    ''' </summary>
    ''' <param name="widg">Widget to get the attribute.</param>
    ''' <param name="name">Name of the attribute.</param>
    ''' <returns>True if the property exists, False otherwise.</returns>
    Public Shared ReadOnly Property HasAttribute(ByVal widg As Object, ByVal name As String) As Boolean
        Get
            Return GetProp(widg, name) IsNot Nothing
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Returns whether the widget is a level-0 dialog.
    ''' </summary>
    ''' <param name="widg">The widget to check against.</param>
    ''' <returns>True if it is a level-0 dialog, False otherwise.</returns>
    Public Shared Function IsLevel0Widget(ByVal widg As Object) As Boolean
        If widg IsNot Nothing AndAlso TypeOf (widg) Is Control Then
            Dim cont As Control = CType(widg, Control)
            ' The check is marshalled to the control's thread only while recursionStack is zero.
            ' The marshalled call re-enters this function on that thread, where InvokeRequired is
            ' False, so it goes straight to the parent test and takes the count back to zero.
            If cont.InvokeRequired AndAlso recursionStack = 0 Then
                recursionStack += 1
                Return CType(cont.Invoke(New IsLevel0WidgetDelegate(AddressOf IsLevel0Widget), New Object() {widg}), Boolean)
            Else
                If recursionStack > 0 Then recursionStack -= 1
                ' A widget counts as level-0 only when its parent's exact runtime type is
                ' ContainedForm or WidgetForm, so subclasses do not match. It must also be the
                ' only control on that parent. Adding a second control to the form makes the
                ' Dialog* members act on the control alone or return their defaults.
                If cont.Parent IsNot Nothing AndAlso (cont.Parent.GetType() Is GetType(WidgetControl.ContainedForm) OrElse _
                    cont.Parent.GetType() Is GetType(WidgetForm)) AndAlso cont.Parent.Controls.Count = 1 Then
                    Return True
                Else
                    Return False
                End If
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Gets and sets the Widget Title via the dialog.
    ''' </summary>
    ''' <param name="widg">The widget to act upon.</param>
    ''' <value>New title value.</value>
    ''' <returns>Widget Title value.</returns>
    Public Shared Property DialogTitle(ByVal widg As Object) As String
        Get
            If widg IsNot Nothing Then
                ' widg must be Nothing or a Control. Any other object makes CType throw
                ' InvalidCastException before the level-0 test. The same holds for every Dialog*
                ' member.
                Dim cont As Control = CType(widg, Control)
                If IsLevel0Widget(widg) Then
                    Return GetTitle(CType(cont.Parent, WidgetForm))
                End If
            End If

            Return String.Empty
        End Get
        Set(ByVal value As String)
            If widg IsNot Nothing Then
                Dim cont As Control = CType(widg, Control)
                If IsLevel0Widget(widg) Then
                    SetTitle(CType(cont.Parent, WidgetForm), value)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets the title of the specificed WidgetForm.
    ''' </summary>
    ''' <param name="form">The WidgetForm to act upon.</param>
    ''' <returns>Form Title value.</returns>
    Public Shared Function GetTitle(ByVal form As WidgetForm) As String
        If form.InvokeRequired Then
            Return CType(form.Invoke(New GetTitleDelegate(AddressOf GetTitle), New Object() {form}), String)
        Else
            Return form.Title
        End If
    End Function

    ''' <summary>
    ''' Sets the title of the specificed WidgetForm.
    ''' </summary>
    ''' <param name="form">The WidgetForm to act upon.</param>
    ''' <param name="value">New title value.</param>
    Public Shared Sub SetTitle(ByVal form As WidgetForm, ByVal value As String)
        If form.InvokeRequired Then
            form.Invoke(New SetTitleDelegate(AddressOf SetTitle), New Object() {form, value})
        Else

            ' An empty title also turns the control box off, and that switches the padding added
            ' by SetWidth and SetHeight from 2 to 6 pixels. The current size is read minus 6
            ' before the switch and written back afterwards, so the outer size stays the same. For
            ' example, a form 206 wide gives w = 200, and SetWidth then adds 6 to return it to
            ' 206. A non-empty title does no resizing. VB's = treats Nothing as equal to "", so
            ' Nothing takes this branch too.
            If value = "" Then

                Dim w As Integer = GetWidth(form) - 6
                Dim h As Integer = GetHeight(form) - 6

                form.ControlBox = False
                form.Title = value

                SetWidth(form, w)
                SetHeight(form, h)

            Else

                form.ControlBox = True
                form.Title = value

            End If


        End If
    End Sub

    ''' <summary>
    ''' Gets and sets the widget width via the dialog.
    ''' </summary>
    ''' <param name="widg">The widget to act upon.</param> 
    ''' <value>New width value.</value>
    ''' <returns>Width value.</returns>
    Public Shared Property DialogWidth(ByVal widg As Object) As Integer
        Get
            If widg IsNot Nothing Then
                Dim cont As Control = CType(widg, Control)
                If IsLevel0Widget(widg) Then
                    Return GetWidth(CType(cont.Parent, WidgetForm))
                Else
                    ' Everything else does not have a form as a parent.
                    Return cont.Width
                End If
            End If

            Return 0
        End Get
        Set(ByVal value As Integer)
            If widg IsNot Nothing Then
                Dim cont As Control = CType(widg, Control)
                If IsLevel0Widget(widg) Then
                    ' The control is resized even when the form is too. The form is sized first,
                    ' with the 2 or 6 pixel padding.
                    SetWidth(CType(cont.Parent, WidgetForm), value)
                End If


                ' set the Width 

                cont.Width = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets the widget width via the dialog.
    ''' </summary>
    ''' <param name="form">The WidgetForm to act upon.</param>
    ''' <param name="value">New width value.</param>
    Public Shared Sub SetWidth(ByVal form As WidgetForm, ByVal value As Integer)

        If form.InvokeRequired Then
            form.Invoke(New SetWidthDelegate(AddressOf SetWidth), New Object() {form, value})
        Else

            ' Without a control box, the padding is 6 pixels instead of 2. A value of 300 makes
            ' the form 302 wide with a control box and 306 without. SetTitle relies on this to
            ' keep the outer size when it toggles the box.
            Dim w As Integer = m_WHPad
            If Not form.ControlBox Then
                w *= 3
            End If
            form.Width = value + w
        End If

    End Sub

    ''' <summary>
    ''' Retrieves the widget width via the dialog.
    ''' </summary>
    ''' <param name="form">The WidgetForm to act upon.</param>
    ''' <returns>Width value.</returns>
    Public Shared Function GetWidth(ByVal form As WidgetForm) As Integer
        If form.InvokeRequired Then
            Return CType(form.Invoke(New GetWidthDelegate(AddressOf GetWidth), New Object() {form}), Integer)
        Else
            Return form.Width
        End If
    End Function

    ''' <summary>
    ''' Gets and sets the height property via the dialog.
    ''' </summary>
    ''' <param name="widg">The widget to act upon.</param>
    ''' <value>New height value.</value>
    ''' <returns>Height value.</returns>
    Public Shared Property DialogHeight(ByVal widg As Object) As Integer
        Get
            If widg IsNot Nothing Then
                Dim cont As Control = CType(widg, Control)
                If IsLevel0Widget(widg) Then
                    Return GetHeight(CType(cont.Parent, WidgetForm))
                Else
                    ' Everything else does not have a form as a parent.
                    Return cont.Height
                End If
            End If

            Return 0
        End Get
        Set(ByVal value As Integer)
            If widg IsNot Nothing Then
                Dim cont As Control = CType(widg, Control)
                If IsLevel0Widget(widg) Then
                    SetHeight(CType(cont.Parent, WidgetForm), value)
                End If

                ' set the height 
                cont.Height = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets the widget height via the widget dialog.
    ''' </summary>
    ''' <param name="form">The WidgetForm to act upon.</param>
    ''' <param name="value">New height value.</param>
    Public Shared Sub SetHeight(ByVal form As WidgetForm, ByVal value As Integer)

        If form.InvokeRequired Then
            form.Invoke(New SetHeightDelegate(AddressOf SetHeight), New Object() {form, value})
        Else
            Dim h As Integer = m_WHPad
            If Not form.ControlBox Then
                h *= 3
            End If

            form.Height = value + h
        End If

    End Sub

    ''' <summary>
    ''' Retrieves the widget height via the widget dialog.
    ''' </summary>
    ''' <param name="form">The WidgetForm to act upon.</param>
    ''' <returns>Height value.</returns>
    Public Shared Function GetHeight(ByVal form As WidgetForm) As Integer
        If form.InvokeRequired Then
            Return CType(form.Invoke(New GetHeightDelegate(AddressOf GetHeight), New Object() {form}), Integer)
        Else
            Return form.Height
        End If
    End Function

    ''' <summary>
    ''' Gets and sets the widget row count directly through the dialog.
    ''' </summary>
    ''' <param name="widg">The widget to act upon.</param>
    ''' <value>New row value.</value>
    ''' <returns>Row value.</returns>
    Public Shared Property DialogRows(ByVal widg As Object) As Integer
        Get
            If widg IsNot Nothing Then
                Dim cont As Control = CType(widg, Control)
                If IsLevel0Widget(widg) Then
                    Return WidgetSharedLibrary.GetRows(CType(cont.Parent, WidgetForm), cont)
                Else
                    ' Everything else does not have a form as a parent.
                    ' now get the number of rows

                    Dim leading As Integer = CustomDrawing.FontHeight(cont, cont.Font) _
                                            + CustomDrawing.FontExternalLeading(cont, cont.Font)

                    ' VB's / is floating-point division, and Convert.ToInt32 rounds halves to
                    ' even, whereas GetRows uses Math.Floor. With a leading of 16, a height of 136
                    ' gives 7.5, which is 8 here and 7 in GetRows.
                    Return Convert.ToInt32(((cont.Height - leading) / leading))

                End If
            End If

            Return 0
        End Get
        Set(ByVal value As Integer)
            If widg IsNot Nothing Then
                Dim cont As Control = CType(widg, Control)

                ' get the height of the widget based on the height
                ' of each row of text

                Dim height As Integer = (value + 1) * (CustomDrawing.FontHeight(cont, cont.Font) _
                                                     + CustomDrawing.FontExternalLeading(cont, cont.Font))

                ' set the height 
                If IsLevel0Widget(widg) Then
                    ' The height is value + 1 rows, where one row is the font height plus external
                    ' leading. For example, 5 rows of 16 pixels gives 96, and the getter maps that
                    ' back as (96 - 16) / 16 = 5. The form is sized before the control.
                    SetRows(CType(cont.Parent, WidgetForm), value, height)
                End If

                ' set the height 
                cont.Height = height

            End If
        End Set
    End Property

    ''' <summary>
    ''' Computes the formula to set the the size of the level-0 dialog based off the row count.
    ''' </summary>
    ''' <param name="form">The WidgetForm to act upon.</param>
    ''' <param name="value">New row value.</param>
    ''' <param name="widgetHeight">New widget height associated with this row count.</param>
    Public Shared Sub SetRows(ByVal form As WidgetForm, ByVal value As Integer, ByVal widgetHeight As Integer)


        If form.InvokeRequired Then
            form.Invoke(New SetRowsDelegate(AddressOf SetRows), New Object() {form, value, widgetHeight})
        Else

            ' With a title, the form height is the widget height plus the current non-client
            ' height. For example, a form 300 high with a client height of 270 gives t = 30, so a
            ' widgetHeight of 96 makes the form 126. Without a title, the same 2 or 6 pixel
            ' padding as SetHeight is used.
            If form.Title.Length > 0 Then

                ' In order to set the height based on the number of rows
                ' we need to take the offset created by the title bar, etc.
                Dim ch As Integer = form.ClientSize.Height
                Dim fh As Integer = form.Height
                Dim t As Integer = fh - ch
                Dim height As Integer = widgetHeight + t

                form.Height = height

            Else
                Dim h As Integer = m_WHPad
                If Not form.ControlBox Then
                    h *= 3
                End If

                form.Height = widgetHeight + h

            End If

        End If

    End Sub

    ''' <summary>
    ''' Computes the formula to determine the how many rows can fit within
    ''' a a widget on the level-0 dialog.
    ''' </summary>
    ''' <param name="form">The WidgetForm to act upon.</param>
    ''' <param name="widgCont">The widget to act upon.</param>
    ''' <returns>Row value.</returns>
    Public Shared Function GetRows(ByVal form As WidgetForm, ByVal widgCont As Control) As Integer
        If form.InvokeRequired Then
            Return CType(form.Invoke(New GetRowsDelegate(AddressOf GetRows), New Object() {form, widgCont}), Integer)
        Else

            ' now get the number of rows

            Dim leading As Integer = CustomDrawing.FontHeight(widgCont, widgCont.Font) _
                                    + CustomDrawing.FontExternalLeading(widgCont, widgCont.Font)

            ' Math.Floor never reports a partial row. A control shorter than one leading gives a
            ' negative count, because one row's worth is subtracted first.
            Dim r As Integer = Convert.ToInt32(Math.Floor((widgCont.Height - leading) / leading))

            Return r

        End If
    End Function

    ''' <summary>
    ''' Gets and sets the widget column count directly through the dialog.
    ''' </summary>
    ''' <param name="widg">The widget to act upon.</param>
    ''' <value>New column value.</value>
    ''' <returns>Column value.</returns>
    Public Shared Property DialogColumns(ByVal widg As Object) As Integer
        Get
            If widg IsNot Nothing Then
                Dim cont As Control = CType(widg, Control)

                ' Average character width of the widget's font. One extra
                ' column is reserved for the cursor.
                Dim ave As Integer = CustomDrawing.FontWidth(cont, cont.Font)

                ' Calculate the number of columns based on the ave width of
                ' characters as determined by the font family and font size.
                Dim c As Integer = Convert.ToInt32((((cont.Width - ave) / ave)))

                ' This reads the control's own width even for a level-0 widget. One average
                ' character width is held back for the cursor, and the result is rounded, so 92
                ' pixels at 8 per character gives 10.5, which becomes 10.
                Return c

            End If

            Return 0
        End Get
        Set(ByVal value As Integer)
            If widg IsNot Nothing Then
                Dim cont As Control = CType(widg, Control)

                ' Determine the width based on the number of columns of data
                ' passed in as a value from the VB code.
                ' Take the action of adding a column, to the value passed in
                ' to compensate for the extra width needed when the cursor
                ' position moves through the control by the width of a character

                Dim width As Integer = (value + 1) * CustomDrawing.FontWidth(cont, cont.Font)


                ' set the width 

                If IsLevel0Widget(widg) Then
                    ' The width is value + 1 average characters, so 10 columns at 8 pixels each is
                    ' 88. The getter maps that back as (88 - 8) / 8 = 10. SetColumns sizes the
                    ' form from widgetWidth alone.
                    SetColumns(CType(cont.Parent, WidgetForm), value, width)
                End If

                cont.Width = width

            End If
        End Set
    End Property


    ''' <summary>
    ''' Computes the formula to set the the size of the level-0 dialog based off the column count.
    ''' </summary>
    ''' <param name="form">The WidgetForm to act upon.</param>
    ''' <param name="value">New column value.</param>
    ''' <param name="widgetWidth">New widget width associated with this column count.</param>
    Public Shared Sub SetColumns(ByVal form As WidgetForm, ByVal value As Integer, ByVal widgetWidth As Integer)

        If form.InvokeRequired Then
            form.Invoke(New SetColumnsDelegate(AddressOf SetColumns), New Object() {form, value, widgetWidth})
        Else
            ' In order to set the width based on the number of Columns
            ' we need to take the offset created by the title bar, etc.
            Dim w As Integer = m_WHPad
            If Not form.ControlBox Then
                w *= 3
            End If

            form.Width = widgetWidth + w

        End If

    End Sub

    ''' <summary>
    ''' Reconciles coordinates relative to the top-left of the form/widget.
    ''' </summary>
    ''' <param name="X">The X coordinate.</param>
    ''' <param name="Y">The Y coordinate.</param>
    ''' <returns>A <c>Point</c> relative to the top-left of the form/widget.</returns>
    Public Shared Function ReconcileCoordinates(ByVal X As Integer, ByVal Y As Integer) As Point
        ' This adds the origin of WidgetManagement.ClientRectangle. With that origin at (4, 30),
        ' the point (10, 20) becomes (14, 50).
        Return New Point() With {.X = X + WidgetManagement.ClientRectangle.X, .Y = Y + WidgetManagement.ClientRectangle.Y}
    End Function

    ''' <summary>
    ''' Converts a point in client coordinates for the form into the same coordinates relative to the control.
    ''' </summary>
    ''' <param name="clientPoint">The point to convert.</param>
    ''' <param name="ctrl">The control to convert into.</param>
    ''' <returns>A <c>Point</c> relative to the control.</returns>
    Public Shared Function ClientPointToControl(ByVal clientPoint As Point, ByVal ctrl As Control) As Point
        ' ctrl must have a parent, and that parent must have a parent, or this throws. The point
        ' goes through screen coordinates from the widget client window. The result is relative to
        ' ctrl.Parent, not to ctrl.
        Dim cont As Control = ctrl.Parent
        Dim contParLoc As Point = cont.Parent.PointToScreen(cont.Bounds.Location)
        Dim wcw As WidgetClientWindow = WidgetManagement.GetClientWindow()
        Dim ptOnFormOnScr As Point = wcw.PointToScreen(clientPoint)
        Dim ptOnContPar As Point = cont.PointToClient(ptOnFormOnScr)

        ' For example, a client point that lands 5 pixels right of and 3 pixels below the parent's
        ' client origin comes back as (5, 3).
        Return ptOnContPar
    End Function

#Region " Get/Set Dialog - X & Y "

    ''' <summary>
    ''' Gets and sets the widget's X-coordinate.
    ''' </summary>
    ''' <param name="widg">The widget to act upon.</param> 
    ''' <value>New X-coordinate value.</value>
    ''' <returns>X-coordinate attribute.</returns>
    Public Shared Property DialogX(ByVal widg As Object) As Integer
        Get
            If widg IsNot Nothing Then
                Dim cont As Control = CType(widg, Control)
                If IsLevel0Widget(widg) Then
                    Return WidgetSharedLibrary.GetX(CType(cont.Parent, Form))
                Else
                    Return cont.Location.X
                End If
            End If

            Return 0
        End Get
        Set(ByVal value As Integer)
            If widg IsNot Nothing Then
                Dim cont As Control = CType(widg, Control)
                If IsLevel0Widget(widg) Then
                    WidgetSharedLibrary.SetX(CType(cont.Parent, Form), value)
                Else
                    cont.Location = New Point((value), cont.Location.Y)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets the form's X-coordinate.
    ''' </summary>
    ''' <param name="form">The form to act upon.</param>
    ''' <param name="value">New X-coordinate value.</param>
    Public Shared Sub SetX(ByVal form As Form, ByVal value As Integer)

        If form.InvokeRequired Then
            form.Invoke(New SetXDelegate(AddressOf SetX), New Object() {form, value})
        Else
            form.Location = New Point((value), form.Location.Y)
        End If

    End Sub

    ''' <summary>
    ''' Retrieves the form's X-coordinate.
    ''' </summary>
    ''' <param name="form">The form to act upon.</param>
    ''' <returns>X-coordinate attribute.</returns>
    Public Shared Function GetX(ByVal form As Form) As Integer
        If form.InvokeRequired Then
            Return CType(form.Invoke(New GetXDelegate(AddressOf GetX), New Object() {form}), Integer)
        Else
            Return form.Location.X
        End If
    End Function

    ''' <summary>
    ''' Gets and sets the widget's Y-coordinate.
    ''' </summary>
    ''' <param name="widg">The widget to act upon.</param>
    ''' <value>New Y-coordinate value.</value>
    ''' <returns>Y-coordinate value.</returns>
    Public Shared Property DialogY(ByVal widg As Object) As Integer
        Get
            If widg IsNot Nothing Then
                Dim cont As Control = CType(widg, Control)
                If IsLevel0Widget(widg) Then
                    Return WidgetSharedLibrary.GetY(CType(cont.Parent, Form))
                Else

                    Dim y As Integer = cont.Location.Y

                    If Not cont.Parent Is Nothing Then

                        For Each ctrl As Control In cont.Parent.Controls

                            ' If the form has a menubar, take off the MenuHeight value
                            If ctrl.GetType() Is GetType(MenuStrip) Then

                                ' The height of the first sibling whose exact type is MenuStrip,
                                ' which the setter added, is taken off the reported Y. A control on
                                ' a form without one reports its Location.Y as is.
                                Return y - ctrl.Height

                            End If

                        Next

                    End If

                    Return y

                End If
            End If

            Return 0
        End Get
        Set(ByVal value As Integer)
            If widg IsNot Nothing Then
                Dim cont As Control = CType(widg, Control)
                If IsLevel0Widget(widg) Then

                    ' Set the value directly.
                    WidgetSharedLibrary.SetY(CType(cont.Parent, Form), _
                        value)

                Else

                    Dim y As Integer = value

                    If Not cont.Parent Is Nothing Then

                        For Each ctrl As Control In cont.Parent.Controls

                            ' If the form has a menubar, add the MenuHeight value
                            If ctrl.GetType() Is GetType(MenuStrip) Then

                                ' The height of the first sibling MenuStrip is added to the
                                ' requested value before it is stored. Only the first MenuStrip is
                                ' counted.
                                y = y + ctrl.Height
                                Exit For

                            End If

                        Next

                    End If

                    cont.Location = New Point(cont.Location.X, y)

                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets the level-0 dialog's Y-coordinate.
    ''' </summary>
    ''' <param name="form">The WidgetForm to act upon.</param>
    ''' <param name="value">New Y-coordinate value.</param>
    Public Shared Sub SetY(ByVal form As Form, ByVal value As Integer)
        If form.InvokeRequired Then
            form.Invoke(New SetYDelegate(AddressOf SetY), New Object() {form, value})
        Else
            form.Location = New Point(form.Location.X, value)
        End If
    End Sub

    ''' <summary>
    ''' Gets the Y-coordinate of the title bar of the form.
    ''' </summary>
    ''' <param name="form">Form to get the Y-coordinate from.</param>
    ''' <returns>The Y-coordinate.</returns>
    Public Shared Function GetY(ByVal form As Form) As Integer
        If form.InvokeRequired Then
            Return CType(form.Invoke(New GetYDelegate(AddressOf GetY), New Object() {form}), Integer)
        Else
            Return form.Location.Y
        End If
    End Function

#End Region

    ''' <summary>
    ''' Retrieves the maximizable attribute directly from the dialog.
    ''' </summary>
    ''' <param name="widg">The widget to act upon.</param>
    ''' <value><c>True</c> allows the dialog to be maximized, <c>False</c> does not.</value>
    ''' <returns>Maximizable attribute.</returns>
    Public Shared Property Maximizable(ByVal widg As Object) As Boolean
        Get
            If widg IsNot Nothing Then
                Dim cont As Control = CType(widg, Control)
                If IsLevel0Widget(widg) Then
                    Return WidgetSharedLibrary.GetMaximizable(CType(cont.Parent, WidgetForm))
                End If

            End If

            Return False
        End Get
        Set(ByVal value As Boolean)
            If widg IsNot Nothing Then
                Dim cont As Control = CType(widg, Control)
                If IsLevel0Widget(widg) Then
                    WidgetSharedLibrary.SetMaximizable(CType(cont.Parent, WidgetForm), value)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets the maximizable property directly from the level-0 dialog.
    ''' </summary>
    ''' <param name="form">The WidgetForm to act upon.</param>
    ''' <param name="value"><c>True</c> allows the dialog to be maximized, <c>False</c> does not.</param>
    Public Shared Sub SetMaximizable(ByVal form As WidgetForm, ByVal value As Boolean)
        If form.InvokeRequired Then
            form.Invoke(New SetMaximizableDelegate(AddressOf SetMaximizable), New Object() {form, value})
        Else
            form.Maximizable = value
        End If
    End Sub

    ''' <summary>
    ''' Retrieves the Maximizable property directly from the level-0 dialog.
    ''' </summary>
    ''' <param name="form">The WidgetForm to act upon.</param>
    ''' <returns><c>True</c> allows the dialog to be maximized, <c>False</c> does not.</returns>
    Public Shared Function GetMaximizable(ByVal form As WidgetForm) As Boolean
        If form.InvokeRequired Then
            Return CType(form.Invoke(New GetMaximizableDelegate(AddressOf GetMaximizable), New Object() {form}), Boolean)
        Else
            Return form.Maximizable
        End If
    End Function

    ''' <summary>
    ''' Retrieves the minimizable attribute directly from the dialog.
    ''' </summary>
    ''' <param name="widg">The widget to act upon.</param>
    ''' <value><c>True</c> allows the dialog to be minimized, <c>False</c> does not.</value>
    ''' <returns>Minimizable attribute.</returns>
    Public Shared Property Minimizable(ByVal widg As Object) As Boolean
        Get
            If widg IsNot Nothing Then
                Dim cont As Control = CType(widg, Control)
                If IsLevel0Widget(widg) Then
                    Return WidgetSharedLibrary.GetMinimizable(CType(cont.Parent, WidgetForm))
                End If

            End If

            Return False
        End Get
        Set(ByVal value As Boolean)
            If widg IsNot Nothing Then
                Dim cont As Control = CType(widg, Control)
                If IsLevel0Widget(widg) Then
                    WidgetSharedLibrary.SetMinimizable(CType(cont.Parent, WidgetForm), value)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets the minimizable property directly from the level-0 dialog.
    ''' </summary>
    ''' <param name="form">The WidgetForm to act upon.</param>
    ''' <param name="value"><c>True</c> allows the dialog to be minimized, <c>False</c> does not.</param>
    Public Shared Sub SetMinimizable(ByVal form As WidgetForm, ByVal value As Boolean)
        If form.InvokeRequired Then
            form.Invoke(New SetMinimizableDelegate(AddressOf SetMinimizable), New Object() {form, value})
        Else
            form.Minimizable = value
        End If
    End Sub

    ''' <summary>
    ''' Retrieves the Minimizable property directly from the level-0 dialog.
    ''' </summary>
    ''' <param name="form">The WidgetForm to act upon.</param>
    ''' <returns><c>True</c> allows the dialog to be minimized, <c>False</c> does not.</returns>
    Public Shared Function GetMinimizable(ByVal form As WidgetForm) As Boolean
        If form.InvokeRequired Then
            Return CType(form.Invoke(New GetMinimizableDelegate(AddressOf GetMinimizable), New Object() {form}), Boolean)
        Else
            Return form.Minimizable
        End If
    End Function

    ''' <summary>
    ''' Retrieves the movable attribute directly from the dialog.
    ''' </summary>
    ''' <param name="widg">The widget to act upon.</param>
    ''' <value><c>True</c> allows the dialog to be moved, <c>False</c> does not.</value>
    ''' <returns>Movable attribute.</returns>
    Public Shared Property Movable(ByVal widg As Object) As Boolean
        Get
            If widg IsNot Nothing Then
                Dim cont As Control = CType(widg, Control)
                If IsLevel0Widget(widg) Then
                    Return WidgetSharedLibrary.GetMovable(CType(cont.Parent, WidgetForm))
                End If

            End If

            Return False
        End Get
        Set(ByVal value As Boolean)
            If widg IsNot Nothing Then
                Dim cont As Control = CType(widg, Control)
                If IsLevel0Widget(widg) Then
                    WidgetSharedLibrary.SetMovable(CType(cont.Parent, WidgetForm), value)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets the movable property directly from the level-0 dialog.
    ''' </summary>
    ''' <param name="form">The WidgetForm to act upon.</param>
    ''' <param name="value"><c>True</c> allows the dialog to be moved, <c>False</c> does not.</param>
    Public Shared Sub SetMovable(ByVal form As WidgetForm, ByVal value As Boolean)
        If form.InvokeRequired Then
            form.Invoke(New SetMovableDelegate(AddressOf SetMovable), New Object() {form, value})
        Else
            form.Movable = value
        End If
    End Sub

    ''' <summary>
    ''' Retrieves the Movable property directly from the level-0 dialog.
    ''' </summary>
    ''' <param name="form">The WidgetForm to act upon.</param>
    ''' <returns><c>True</c> allows the dialog to be moved, <c>False</c> does not.</returns>
    Public Shared Function GetMovable(ByVal form As WidgetForm) As Boolean
        If form.InvokeRequired Then
            Return CType(form.Invoke(New GetMovableDelegate(AddressOf GetMovable), New Object() {form}), Boolean)
        Else
            Return form.Movable
        End If
    End Function

    ''' <summary>
    ''' Retrieves the resizable attribute directly from the dialog.
    ''' </summary>
    ''' <param name="widg">The widget to act upon.</param>
    ''' <value><c>True</c> allows the dialog to be resized, <c>False</c> does not.</value>
    ''' <returns>Resizable attribute.</returns>
    Public Shared Property Resizable(ByVal widg As Object) As Boolean
        Get
            If widg IsNot Nothing Then
                Dim cont As Control = CType(widg, Control)
                If IsLevel0Widget(widg) Then
                    Return WidgetSharedLibrary.GetResizable(CType(cont.Parent, WidgetForm))
                End If

            End If

            Return False
        End Get
        Set(ByVal value As Boolean)
            If widg IsNot Nothing Then
                Dim cont As Control = CType(widg, Control)
                If IsLevel0Widget(widg) Then
                    WidgetSharedLibrary.SetResizable(CType(cont.Parent, WidgetForm), value)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets the resizeable property directly from the level-0 dialog.
    ''' </summary>
    ''' <param name="form">The WidgetForm to act upon.</param>
    ''' <param name="value"><c>True</c> allows the dialog to be resized, <c>False</c> does not.</param>
    Public Shared Sub SetResizable(ByVal form As WidgetForm, ByVal value As Boolean)
        If form.InvokeRequired Then
            form.Invoke(New SetResizableDelegate(AddressOf SetResizable), New Object() {form, value})
        Else
            form.Resizable = value
        End If
    End Sub

    ''' <summary>
    ''' Retrieves the Resizeable property directly from the level-0 dialog.
    ''' </summary>
    ''' <param name="form">The WidgetForm to act upon.</param>
    ''' <returns><c>True</c> allows the dialog to be resized, <c>False</c> does not.</returns>
    Public Shared Function GetResizable(ByVal form As WidgetForm) As Boolean
        If form.InvokeRequired Then
            Return CType(form.Invoke(New GetResizableDelegate(AddressOf GetResizable), New Object() {form}), Boolean)
        Else
            Return form.Resizable
        End If
    End Function

    ''' <summary>
    ''' Gets and sets the widget visibility via the dialog.
    ''' </summary>
    ''' <param name="widg">The widget to act upon.</param> 
    ''' <value><c>Visible</c> Boolean value.</value>
    ''' <returns><c>True</c> if the widget is visible, <c>False</c> if hidden.</returns>
    Public Shared Property Visible(ByVal widg As Object) As Boolean
        Get
            If widg IsNot Nothing Then
                Dim cont As Control = CType(widg, Control)
                Return cont.Visible
            End If

            Return False
        End Get
        Set(ByVal value As Boolean)
            If widg IsNot Nothing Then
                Dim cont As Control = CType(widg, Control)
                ' A level-0 widget shows or hides its form first, then the control itself.
                If IsLevel0Widget(widg) Then

                    ' Show/Hide the widget in the level-0 dialog form.
                    SetVisible(CType(cont.Parent, WidgetForm), value)

                End If

                SetWidgetVisible(cont, value)

            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets the level-0 dialog visiblity.
    ''' </summary>
    ''' <param name="form">The WidgetForm to act upon.</param>
    ''' <param name="value"><c>True</c> makes the dialog visible, <c>False</c> hides the dialog.</param>
    Public Shared Sub SetVisible(ByVal form As WidgetForm, ByVal value As Boolean)
        WidgetManagement.ShowDialog(form, value)
    End Sub

    ''' <summary>
    ''' Sets the widget visiblity within level-0 dialog form.
    ''' </summary>
    ''' <param name="cont">The control to act upon.</param>
    ''' <param name="value"><c>True</c> makes the widget visible, <c>False</c> hides the widget.</param>
    Private Shared Sub SetWidgetVisible(ByVal cont As Control, ByVal value As Boolean)

        If cont.InvokeRequired Then
            cont.Invoke(New SetWidgetVisibleDelegate(AddressOf SetWidgetVisible), New Object() {cont, value})
        Else
            cont.Visible = value
        End If

    End Sub

    ''' <summary>
    ''' Gets and sets the system menu commands via the dialog.
    ''' </summary>
    ''' <param name="widg">The widget to act upon.</param>
    ''' <value>New array of system menu commands.</value>
    ''' <returns>Array of system menu commands.</returns>
    Public Shared Property SystemMenu(ByVal widg As Object) As String()
        Get
            If widg IsNot Nothing Then
                Dim cont As Control = CType(widg, Control)
                If IsLevel0Widget(widg) Then
                    Return WidgetSharedLibrary.GetSystemMenu(CType(cont.Parent, WidgetForm))
                End If
            End If

            ' An empty array, not Nothing, is returned when there is no level-0 form, so callers
            ' can loop over the result without a check.
            Return New String() {}
        End Get
        Set(ByVal value As String())
            If widg IsNot Nothing Then
                Dim cont As Control = CType(widg, Control)
                If IsLevel0Widget(widg) Then
                    WidgetSharedLibrary.SetSystemMenu(CType(cont.Parent, WidgetForm), value)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets the system menu commands directly from the level-0 dialog.
    ''' </summary>
    ''' <param name="form">The WidgetForm to act upon.</param>
    ''' <param name="value">Array of system menu commands.</param>
    Public Shared Sub SetSystemMenu(ByVal form As WidgetForm, ByVal value() As String)
        If form.InvokeRequired Then
            form.Invoke(New SetSystemMenuDelegate(AddressOf SetSystemMenu), New Object() {form, value})
        Else
            form.SystemMenu = value
        End If
    End Sub

    ''' <summary>
    ''' Retrieves into an array the system menu commands directly from the level-0 dialog.
    ''' </summary>
    ''' <param name="form">The WidgetForm to act upon.</param>
    ''' <returns>Array of system menu commands.</returns>
    Public Shared Function GetSystemMenu(ByVal form As WidgetForm) As String()
        If form.InvokeRequired Then
            Return CType(form.Invoke(New GetSystemMenuDelegate(AddressOf GetSystemMenu), New Object() {form}), String())
        Else
            Return form.SystemMenu
        End If
    End Function

    ''' <summary>
    ''' Retrieves directly from the level-0 dialog the maximum index of the system menu commands array.
    ''' </summary>
    ''' <param name="widg">The widget to act upon.</param>
    ''' <returns>Count of the system menu commands.</returns>
    Public Shared ReadOnly Property SystemMenuCount(ByVal widg As Object) As Integer
        Get
            If widg IsNot Nothing Then
                Dim cont As Control = CType(widg, Control)
                If IsLevel0Widget(widg) Then
                    Return WidgetSharedLibrary.GetSystemMenuCount(CType(cont.Parent, WidgetForm))
                End If
            End If

            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Retrieves directly from the level-0 dialog the maximum index of the system menu commands array.
    ''' </summary>
    ''' <param name="form">The WidgetForm to act upon.</param>
    ''' <returns>Count of the system menu commands.</returns>
    Public Shared Function GetSystemMenuCount(ByVal form As WidgetForm) As Integer

        If form.InvokeRequired Then
            Return CType(form.Invoke(New GetSystemMenuCountDelegate(AddressOf GetSystemMenuCount), New Object() {form}), Integer)
        Else
            Return form.SystemMenuCount
        End If

    End Function

    ''' <summary>
    ''' Retrieves the index of the system menu command that was chosen.
    ''' </summary>
    ''' <param name="widg">The widget to act upon.</param>
    ''' <returns>Index of the system menu command that was chosen.</returns>
    Public Shared ReadOnly Property SystemMenuEvent(ByVal widg As Object) As Integer
        Get
            If widg IsNot Nothing Then
                Dim cont As Control = CType(widg, Control)
                If IsLevel0Widget(widg) Then
                    Return WidgetSharedLibrary.GetSystemMenuEvent(CType(cont.Parent, WidgetForm))
                End If
            End If

            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Retrieves the index of the system menu command that was chosen.
    ''' </summary>
    ''' <param name="form">The WidgetForm to act upon.</param>
    ''' <returns>Index of the system menu command that was chosen.</returns>
    Public Shared Function GetSystemMenuEvent(ByVal form As WidgetForm) As Integer
        If form.InvokeRequired Then
            Return CType(form.Invoke(New GetSystemMenuEventDelegate(AddressOf GetSystemMenuEvent), New Object() {form}), Integer)
        Else
            Return form.SystemMenuEvent
        End If
    End Function

    ''' <summary>
    ''' Retrieves the closeable attribute directly from the dialog.
    ''' </summary>
    ''' <param name="widg">The widget to act upon.</param>
    ''' <value><c>True</c> allows the dialog to be closed, <c>False</c> does not.</value>
    ''' <returns>Closeable attribute.</returns>
    Public Shared Property Closable(ByVal widg As Object) As Boolean
        Get
            ' When widg is Nothing or not level-0, the getter ends without a Return and so gives
            ' False.
            If widg IsNot Nothing Then
                Dim cont As Control = CType(widg, Control)
                If IsLevel0Widget(widg) Then
                    Return WidgetSharedLibrary.GetCloseable(CType(cont.Parent, WidgetForm))
                End If
            End If
        End Get
        Set(ByVal value As Boolean)
            If widg IsNot Nothing Then
                Dim cont As Control = CType(widg, Control)
                If IsLevel0Widget(widg) Then
                    WidgetSharedLibrary.SetCloseable(CType(cont.Parent, WidgetForm), value)
                End If
            End If
        End Set
    End Property


    ''' <summary>
    ''' Gets the closeable attribute.
    ''' </summary>
    ''' <param name="f">The WidgetForm to act upon.</param>
    ''' <returns>closeable attribute.</returns>
    Public Shared Function GetCloseable(ByVal f As WidgetForm) As Boolean

        If f.InvokeRequired Then
            Return CType(f.Invoke(New GetCloseableDelegate(AddressOf GetCloseable), New Object() {f}), Boolean)
        Else
            Return f.Closeable
        End If

    End Function

    ''' <summary>
    ''' Sets the Closeable attribute. Sets whether the widget can be closed.
    ''' </summary>
    ''' <param name="f">The WidgetForm to act upon.</param>
    ''' <param name="value">Boolean value of the closeable attribute.</param>
    Public Shared Sub SetCloseable(ByVal f As WidgetForm, ByVal value As Boolean)

        If f.InvokeRequired Then
            f.Invoke(New SetCloseableDelegate(AddressOf SetCloseable), New Object() {f, value})

        Else
            f.Closeable = value
        End If

    End Sub

    ''' <summary>
    ''' Returns the width of the window border in pixels
    ''' </summary>
    ''' <param name="f">The form to act upon.</param>
    Public Shared Function GetBorderWidth(ByVal f As Form) As Integer

        If f.InvokeRequired Then
            Return CType(f.Invoke(New GetBorderWidthDelegate(AddressOf GetBorderWidth), New Object() {f}), Integer)
        Else
            ' The difference covers both side borders, hence the halving. A form 816 wide with a
            ' client width of 800 gives 8. CInt rounds halves to even, so 817 also gives 8.
            Return CInt((f.Width - f.ClientSize.Width) / 2)
        End If

    End Function

    ''' <summary>
    ''' Returns the height of the window title bar in pixels
    ''' </summary>
    ''' <param name="f">The form to act upon.</param>
    ''' <returns>The title bar height.</returns>
    Public Shared Function GetTitlebarHeight(ByVal f As Form) As Integer

        If f.InvokeRequired Then
            Return CType(f.Invoke(New GetTitlebarHeightDelegate(AddressOf GetTitlebarHeight), New Object() {f}), Integer)
        Else
            ' This is the whole non-client height, so it includes the bottom border as well as the
            ' caption. A form 300 high with a client height of 270 gives 30.
            Return f.Height - f.ClientSize.Height
        End If

    End Function

    ''' <summary>
    ''' Displays the help file corresponding to widget attributes using the
    ''' widget name as the Keyword.
    ''' </summary>
    ''' <param name="widg">Starting WidgetControl.</param>
    ''' <param name="widgetName">The name for which to use as the help topic.</param>
    Public Shared Sub ShowContextHelp(ByVal widg As Object, ByVal widgetName As String)
        Dim helpFile As String = "HTBasic Help.chm"
        Dim HelpTopic As String = widgetName
        Dim isUserDefinedFile As Boolean = False

        Try
            ' Help is shown only when the widget has both help properties. The default file and
            ' the widget name as topic are kept unless those properties hold values. Only a file
            ' taken from the widget counts as user-defined.
            If HasAttribute(widg, "HELP FILE") AndAlso HasAttribute(widg, "HELP TOPIC") Then
                If Attribute(widg, "HELP FILE") IsNot Nothing Then
                    helpFile = Attribute(widg, "HELP FILE").ToString
                    isUserDefinedFile = True
                End If

                If Attribute(widg, "HELP TOPIC") IsNot Nothing Then
                    HelpTopic = Attribute(widg, "HELP TOPIC").ToString
                End If

                ' A relative file name is resolved against the current working directory. When the
                ' default file is missing, nothing is shown and no message appears.
                If My.Computer.FileSystem.FileExists(helpFile) Then
                    Help.ShowHelp(CType(widg, Control).FindForm(), helpFile, HelpTopic)
                Else
                    If isUserDefinedFile = True Then
                        ' Display error message to user
                        MessageBox.Show(String.Format("Cannot find the {0} help file.", helpFile), _
                        "Help file not found.", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                End If
            End If

        Catch ae As ArgumentException

            ' The help file could not be shown through the help viewer,
            ' so fall back to displaying it through WinHelp.
            Try
                ' This builds a help macro string, for example JumpId("a.chm","Topic"). It is sent
                ' as a HELP_COMMAND after the HELP_POPUPID request.
                Dim helpMacro As String = String.Format("JumpId(""{0}"",""{1}"")", helpFile, HelpTopic)

                ' FindForm can return Nothing, which throws here. That exception is caught by the
                ' inner handler and ignored, as is every failure of this fallback.
                WinHelp(CType(widg, Control).FindForm().Handle, helpFile, HELP_POPUPID, HelpTopic)
                WinHelp(CType(widg, Control).FindForm().Handle, helpFile, HELP_COMMAND, helpMacro)
            Catch ee As Exception
            End Try

        Catch e As Exception

        End Try

    End Sub

    ''' <summary>
    ''' With the default character set, the strings are marshalled as ANSI and the ANSI export is
    ''' bound.
    ''' </summary>
    <DllImport("user32", EntryPoint:="WinHelp")> _
    Private Shared Function WinHelp(ByVal hWnd As System.IntPtr, _
                                    ByVal helpFile As String, _
                                    ByVal command As UInt32, ByVal data As String) As Boolean
    End Function

    ''' <summary>
    ''' These are WinHelp command codes passed as its command argument.
    ''' </summary>
    Private Const HELP_CONTENTS As UInt32 = &H3
    Private Const HELP_COMMAND As UInt32 = &H102
    Private Const HELP_POPUPID As UInt32 = &H104


    Public Shared Sub FormatDouble(ByVal value As Double, ByRef rstr As String)
        ' Magnitudes of 100000 or more, and non-zero magnitudes below 0.1, use exponent form with
        ' six decimals: 123456 gives "1.234560E+005" and 0.05 gives "5.000000E-002". Everything
        ' else, zero included, uses two decimals: 12.5 gives "12.50". Both formats follow the
        ' current culture's decimal separator.
        If Math.Abs(value) >= 100000 Or (Math.Abs(value) < 0.1 And value <> 0) Then
            rstr = value.ToString("E")
        Else
            rstr = value.ToString("F")
        End If

    End Sub
    Public Shared Sub FormatComplex(ByVal cvalue As Complex_Number, ByRef rstr As String)

        Dim rvalue As String = ""
        Dim ivalue As String = ""

        FormatDouble(cvalue.r, rvalue)
        FormatDouble(cvalue.i, ivalue)

        ' cvalue.r and cvalue.i are each formatted by FormatDouble and joined with a single space.
        ' For example, 12.5 and 0.05 give "12.50 5.000000E-002".
        rstr = rvalue & " " & ivalue

    End Sub

End Class
