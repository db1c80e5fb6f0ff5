' Wraps a horizontal or vertical WinForms scroll bar in a user control that offers Double Minimum,
' Maximum, Value, LargeChange and SmallChange and maps them onto the inner integer bar, whose
' track spans the control's pixel length. m_ratio converts Value units to inner units. When
' Minimum, Maximum, orientation or size changes, the code reads Value first, recomputes Ratio,
' then calls KeepValue to rescale the steps and restore that value. The inner bar's Scroll events
' are passed on unchanged, and its two subclasses can jump to the mouse position on one message
' when DirectMove is set.
Option Explicit On
Option Strict On

Public Class HVScrollBar
    Inherits System.Windows.Forms.UserControl

    Private m_orientation As Orientation = Orientation.Vertical
    Private m_largeChange As Double = 10.0
    Private m_maximum As Double = 100.0
    Private m_minimum As Double = 0.0
    Private m_smallChange As Double = 1.0
    ''' <summary>
    ''' Inner units per Value unit; it starts at 1.0 and is never left at 0.
    ''' </summary>
    Private m_ratio As Double = 1.0

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()
        ' With no inner bar yet, CreateScrollBar only creates and docks one; Ratio is not
        ' recomputed here, so the mapping stays 1:1 until Minimum, Maximum or a resize updates it.
        CreateScrollBar()


    End Sub
    ''' <summary>
    ''' Builds or swaps the inner bar to match m_orientation. A bar of the other kind is removed and
    ''' replaced, with its Value carried over through KeepValue; a bar of the right kind is kept.
    ''' Either way the bar ends up added to the control and docked to fill it.
    ''' </summary>
    Private Sub CreateScrollBar()
        If m_orientation = Orientation.Horizontal Then
            ' Check if scrollbar holds HScrollBar object
            If Not m_scrollbar Is Nothing AndAlso Not TypeOf m_scrollbar Is HScrollBar Then
                ' Read through the old bar and the old ratio, before that bar is removed.
                Dim oldValue As Double = Me.Value
                Me.Controls.Remove(Me.m_scrollbar)

                Dim scrollbarNew As ScrollBar

                ' The replacement bar takes over only LargeChange, SmallChange and Value, in Value
                ' units, so it starts with DirectMove False.
                scrollbarNew = New HorizontalScrollBar
                ' Sizes the track to the client width, so the stop Maximum - LargeChange + 1
                ' equals the width in pixels.
                scrollbarNew.Maximum = Me.ClientRectangle.Width + scrollbarNew.LargeChange - 1
                scrollbarNew.Minimum = 0

                Me.m_scrollbar = Nothing
                ' Assigning the WithEvents field moves the Scroll handler to the new bar.
                Me.m_scrollbar = scrollbarNew
                ' Ratio now uses the new bar's stop, so KeepValue maps the old value onto the new
                ' pixel length.
                Me.Ratio = 2
                Me.KeepValue(oldValue)
            

            ElseIf m_scrollbar Is Nothing Then

                m_scrollbar = New HorizontalScrollBar


            End If
        Else
            If Not m_scrollbar Is Nothing AndAlso Not TypeOf m_scrollbar Is VScrollBar Then
                Dim oldValue As Double = Me.Value
                Me.Controls.Remove(Me.m_scrollbar)

                Dim scrollbarNew As ScrollBar

                scrollbarNew = New VerticalScrollBar
                ' Same sizing as the horizontal branch, but from the client height.
                scrollbarNew.Maximum = Me.ClientRectangle.Height + scrollbarNew.LargeChange - 1
                scrollbarNew.Minimum = 0

                Me.m_scrollbar = Nothing
                Me.m_scrollbar = scrollbarNew
                Me.Ratio = 2
                Me.KeepValue(oldValue)


            ElseIf m_scrollbar Is Nothing Then

                m_scrollbar = New VerticalScrollBar

            End If
        End If
        Me.Controls.Add(Me.m_scrollbar)
        Me.m_scrollbar.Dock = DockStyle.Fill

    End Sub

    ''' <summary>
    ''' Declared WithEvents so m_scrollbar_Scroll follows whichever bar the field holds.
    ''' </summary>
    Private WithEvents m_scrollbar As ScrollBar

    Private Property SBar() As ScrollBar
        Get
            Return Me.m_scrollbar
        End Get

        Set(ByVal scrollbar As ScrollBar)
            Me.m_scrollbar = scrollbar

        End Set

    End Property

    Public Property Orientation() As Orientation
        Get
            Return Me.m_orientation
        End Get

        Set(ByVal orientationSet As Orientation)
            m_orientation = orientationSet
            ' Rebuilds the inner bar only when its kind no longer matches; setting the same
            ' orientation again keeps the current bar.
            CreateScrollBar()

        End Set

    End Property

    Public Property LargeChange() As Double

        Get
            Return Me.m_largeChange

        End Get

        Set(ByVal LargeChangeSet As Double)
            Me.m_largeChange = LargeChangeSet
            ' A scroll bar stops at Maximum - LargeChange + 1, so the inner Maximum moves with the
            ' step and that stop stays where the Value Maximum maps to.
            Dim reach As Integer = Me.m_scrollbar.Maximum - Me.m_scrollbar.LargeChange + 1
            ' CInt rounds to the nearest integer, ties to even.
            Dim largeChange As Integer = CInt(LargeChangeSet * Me.Ratio())
            Me.m_scrollbar.Maximum = reach + largeChange - 1
            Me.m_scrollbar.LargeChange = largeChange

        End Set

    End Property

    Public Property Maximum() As Double
        Get

            Return Me.m_maximum

        End Get

        Set(ByVal MaximumSet As Double)
            ' Value is read under the old ratio so KeepValue can place the same value afterwards.
            Dim oldValue As Double = Me.Value
            Me.m_maximum = MaximumSet
            ' Assigning to Ratio recomputes it from the inner bar's stop and Range; the number
            ' assigned plays no part.
            Me.Ratio = 2
            Me.KeepValue(oldValue)

        End Set

    End Property

    Public Property Minimum() As Double
        Get

            Return Me.m_minimum

        End Get

        Set(ByVal MinimumSet As Double)
            Dim oldValue As Double = Me.Value
            Me.m_minimum = MinimumSet
            Me.Ratio = 2
            Me.KeepValue(oldValue)

        End Set

    End Property

    Public Property SmallChange() As Double
        Get

            Return Me.m_smallChange

        End Get

        Set(ByVal SmallChangeSet As Double)
            Me.m_smallChange = SmallChangeSet

            Dim smallChange As Integer

            smallChange = CInt(SmallChangeSet * Me.Ratio())
            ' A positive step too small to survive rounding, such as 0.3 at ratio 1, becomes one
            ' pixel instead of zero.
            If smallChange = 0 AndAlso SmallChangeSet > 0 Then
                smallChange = 1
            End If
            Me.m_scrollbar.SmallChange = smallChange

        End Set

    End Property

    Public Property Value() As Double
        Get

            ' The inner value is divided back by the ratio and offset by m_minimum, so an inner
            ' 50 at ratio 2 reads as Minimum + 25.
            Return Me.m_minimum + Me.m_scrollbar.Value / Me.Ratio()

        End Get

        Set(ByVal ValueSet As Double)
            ' Nothing clamps here: an inner value outside the inner bar's Minimum to Maximum makes
            ' the ScrollBar setter throw ArgumentOutOfRangeException. Example: Minimum 0, ratio 2
            ' and Value 25 set inner 50.
            Me.m_scrollbar.Value = CInt((ValueSet - Me.m_minimum) * Me.Ratio())

        End Set

    End Property

    Public Property TrueValue() As Integer
        Get

            ' Reports the inner bar's integer value in pixel units, without the ratio mapping.
            Return Me.m_scrollbar.Value

        End Get

        Set(ByVal TrueValueSet As Integer)

        End Set

    End Property

    Public Property TrueMaximum() As Integer
        Get

            ' The inner Maximum lies LargeChange - 1 past the reachable stop.
            Return Me.m_scrollbar.Maximum

        End Get

        Set(ByVal TrueMaximumSet As Integer)

        End Set

    End Property

    Public Property TrueMinimum() As Integer
        Get

            Return Me.m_scrollbar.Minimum

        End Get

        Set(ByVal TrueMinimumSet As Integer)

        End Set

    End Property

    ''' <summary>
    ''' Negative when Minimum lies above Maximum, which makes Ratio negative too.
    ''' </summary>
    Private ReadOnly Property Range() As Double
        Get

            Return Me.m_maximum - Me.m_minimum

        End Get

    End Property

    Private Property Ratio() As Double
        Get

            Return Me.m_ratio

        End Get

        Set(ByVal RatioSet As Double)

            If Me.Range <> 0 Then
                ' Example: stop 100 and Range 50 give ratio 2, so one Value unit is two pixels.
                Me.m_ratio = (Me.m_scrollbar.Maximum - Me.m_scrollbar.LargeChange + 1) / Me.Range
            Else
                ' An empty Range would divide by zero, so the mapping falls back to 1:1.
                Me.m_ratio = 1
            End If

            ' A zero stop would map every Value to Minimum; 1.0 keeps the division in Value's
            ' getter defined.
            If Me.m_ratio = 0 Then
                Me.m_ratio = 1.0
            End If
        End Set

    End Property

    Public Property DirectMove() As Boolean
        Get
            Dim directMoveValue As Boolean = False

            If Not Me.m_scrollbar Is Nothing Then
                ' The cast chooses the subclass by m_orientation and relies on CreateScrollBar
                ' having built the matching kind.
                If Me.m_orientation = Orientation.Horizontal Then
                    directMoveValue = CType(Me.m_scrollbar, HorizontalScrollBar).DirectMove
                Else
                    directMoveValue = CType(Me.m_scrollbar, VerticalScrollBar).DirectMove
                End If
            End If

            Return directMoveValue
        End Get


        Set(ByVal Value As Boolean)
            ' Without an inner bar the setting is dropped, and a bar made by an orientation change
            ' starts with DirectMove False.
            If Not Me.m_scrollbar Is Nothing Then
                If Me.m_orientation = Orientation.Horizontal Then
                    CType(Me.m_scrollbar, HorizontalScrollBar).DirectMove = Value
                Else
                    CType(Me.m_scrollbar, VerticalScrollBar).DirectMove = Value
                End If
            End If

        End Set

    End Property

    ' Scroll Event Handling
    Public Event Scroll(ByVal sender As Object, ByVal e As ScrollEventArgs)

    Private Sub m_scrollbar_Scroll(ByVal sender As Object, ByVal e As ScrollEventArgs) Handles m_scrollbar.Scroll
        ' sender is the inner bar, and e carries inner pixel values, not Value units.
        RaiseEvent Scroll(sender, e)
    End Sub

    ''' <summary>
    ''' The inner bar's stop (see LargeChange) follows the pixel length along the current
    ''' orientation. Ratio must be recomputed after it changes, or Value maps to the old length.
    ''' </summary>
    Private Sub HVScrollBar_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
        ' Taken with the old ratio, before the track is resized.
        Dim oldValue As Double = Me.Value
        If Me.m_orientation = Orientation.Horizontal AndAlso Not Me.m_scrollbar Is Nothing Then
            Me.m_scrollbar.Maximum = Me.ClientRectangle.Width + Me.m_scrollbar.LargeChange - 1
            Me.m_scrollbar.Minimum = 0
        ElseIf Not Me.m_scrollbar Is Nothing Then
            Me.m_scrollbar.Maximum = Me.ClientRectangle.Height + Me.m_scrollbar.LargeChange - 1
            Me.m_scrollbar.Minimum = 0
        End If
        Me.Ratio = 2
        Me.KeepValue(oldValue)
    End Sub

    ''' <summary>
    ''' After the ratio changes, maps Value, LargeChange and SmallChange onto the inner bar's pixels
    ''' again, so they keep their meaning in Value units. Value is held inside the inner range. The
    ''' steps wait while Minimum lies above Maximum, as pixel steps cannot be negative.
    ''' </summary>
    Private Sub KeepValue(ByVal oldValue As Double)
        If Me.Ratio() > 0 Then
            Me.LargeChange = Me.m_largeChange
            Me.SmallChange = Me.m_smallChange
        End If
        ' Example: oldValue 30, Minimum 0 and ratio 2 give 60 pixels, which is then clamped into
        ' the inner Minimum to Maximum so the assignment cannot throw.
        Dim pixels As Double = (oldValue - Me.m_minimum) * Me.Ratio()
        Me.m_scrollbar.Value = CInt(Math.Max(Me.m_scrollbar.Minimum, Math.Min(Me.m_scrollbar.Maximum, pixels)))
    End Sub


End Class


Public Class VerticalScrollBar
    Inherits VScrollBar

    ''' <summary>
    ''' When True, the handled codes set Value from the mouse position instead of passing the
    ''' message to the base bar.
    ''' </summary>
    Private m_directMove As Boolean

    Public Property DirectMove() As Boolean
        Get
            Return m_directMove
        End Get
        Set(ByVal Value As Boolean)
            m_directMove = Value
        End Set
    End Property


    Sub New()
        Me.m_directMove = False

    End Sub

    Protected Overrides Sub WndProc(ByRef m As Message)
        ' Only message &H2115 is intercepted; with DirectMove False it, like every other message,
        ' goes to the base handler unchanged.
        If m.Msg.Equals(&H2115) AndAlso Not DirectMove Then
            MyBase.WndProc(m)

        ElseIf m.Msg.Equals(&H2115) AndAlso DirectMove Then
            ' WParam 2 and 3 run the same code; any other code keeps the default handling.
            Select Case m.WParam.ToInt32
                Case 2
                    Dim posmouse As Point = System.Windows.Forms.Control.MousePosition
                    Dim posclient As Point

                    posclient = Me.PointToClient(posmouse)
                    Dim scale As Double

                    ' Example: Maximum 109, Minimum 0 and height 100 give scale 1.09; a click at Y
                    ' 50 gives 54.5, which Convert.ToInt32 rounds to even as 54. The result is not
                    ' offset by Minimum.
                    scale = (Me.Maximum - Me.Minimum) / Me.Height
                    Me.Value = Convert.ToInt32(scale * posclient.Y)


                Case 3
                    Dim posmouse As Point = System.Windows.Forms.Control.MousePosition
                    Dim posclient As Point

                    posclient = Me.PointToClient(posmouse)
                    Dim scale As Double

                    scale = (Me.Maximum - Me.Minimum) / Me.Height
                    Me.Value = Convert.ToInt32(scale * posclient.Y)

                Case Else
                    MyBase.WndProc(m)

            End Select
        Else
            MyBase.WndProc(m)
        End If
            

    End Sub

End Class


Public Class HorizontalScrollBar
    Inherits HScrollBar

    Private m_directMove As Boolean

    Public Property DirectMove() As Boolean
        Get
            Return m_directMove
        End Get
        Set(ByVal Value As Boolean)
            m_directMove = Value
        End Set
    End Property

    Sub New()
        Me.m_directMove = False

    End Sub

    Protected Overrides Sub WndProc(ByRef m As Message)
        ' Mirrors VerticalScrollBar, with message &H2114, the width and the X coordinate.
        If m.Msg.Equals(&H2114) AndAlso Not DirectMove Then
            MyBase.WndProc(m)

        ElseIf m.Msg.Equals(&H2114) AndAlso DirectMove Then
            Select Case m.WParam.ToInt32
                Case 2
                    Dim posmouse As Point = System.Windows.Forms.Control.MousePosition
                    Dim posclient As Point

                    posclient = Me.PointToClient(posmouse)
                    Dim scale As Double

                    ' Example: Maximum 209, Minimum 0, width 200 and X 100 give 104.5, rounded to
                    ' even as 104.
                    scale = (Me.Maximum - Me.Minimum) / Me.Width
                    Me.Value = Convert.ToInt32(scale * posclient.X)


                Case 3
                    Dim posmouse As Point = System.Windows.Forms.Control.MousePosition
                    Dim posclient As Point

                    posclient = Me.PointToClient(posmouse)
                    Dim scale As Double

                    scale = (Me.Maximum - Me.Minimum) / Me.Width
                    Me.Value = Convert.ToInt32(scale * posclient.X)

                Case Else
                    MyBase.WndProc(m)

            End Select
        Else
            MyBase.WndProc(m)
        End If

    End Sub

End Class
