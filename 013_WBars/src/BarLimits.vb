''' <summary>
''' Draws the Max and Min limit texts of a bar display, each centred on its own raised panel.
''' ShowLimits and LimitsPen are views of the control's own Visible and ForeColor, and the remaining
''' properties are plain stored values. Each OnPaint first measures both limit texts and resizes the
''' control along the text axis. It then places the Max panel at one end and the Min panel one slot
''' in from the other end. The Min panel moves one further slot inward for each of ShowValues and
''' ShowLabels, and Orientation decides whether the texts run vertically.
''' </summary>
Public Class BarLimits

    Public Property ShowLimits() As Boolean
        Get
            Return Me.Visible
        End Get
        Set(ByVal value As Boolean)
            Me.Visible = value
        End Set
    End Property

    Public Property LimitsPen() As Color
        Get
            Return Me.ForeColor
        End Get
        Set(ByVal value As Color)
            Me.ForeColor = value
        End Set
    End Property

    ''' <summary>
    ''' Fill colour passed to RenderButton for both limit panels.
    ''' </summary>
    Private m_limitsBackground As Color
    Public Property LimitsBackground() As Color
        Get
            Return m_limitsBackground
        End Get
        Set(ByVal value As Color)
            m_limitsBackground = value
        End Set
    End Property

    Private m_showLabels As Boolean
    ''' <summary>
    ''' Read only by OnPaint, where it moves the Min panel one slot further inward; the same holds
    ''' for ShowValues.
    ''' </summary>
    Public Property ShowLabels() As Boolean
        Get
            Return m_showLabels
        End Get
        Set(ByVal value As Boolean)
            m_showLabels = value
        End Set
    End Property

    Private m_showValues As Boolean
    Public Property ShowValues() As Boolean
        Get
            Return m_showValues
        End Get
        Set(ByVal value As Boolean)
            m_showValues = value
        End Set
    End Property

    Private m_max As WidgetControl.NumberOrString
    ''' <summary>
    ''' Only the s text of Max and Min is read here, for measuring and drawing.
    ''' </summary>
    Public Property Max() As WidgetControl.NumberOrString
        Get
            Return m_max
        End Get
        Set(ByVal value As WidgetControl.NumberOrString)
            m_max = value
        End Set
    End Property

    Private m_min As WidgetControl.NumberOrString
    Public Property Min() As WidgetControl.NumberOrString
        Get
            Return m_min
        End Get
        Set(ByVal value As WidgetControl.NumberOrString)
            m_min = value
        End Set
    End Property

    Private m_orientation As WidgetControl.BarOrientation
    ''' <summary>
    ''' Selects the layout branch and text direction in OnPaint; setting it does not repaint by
    ''' itself.
    ''' </summary>
    Public Property Orientation() As WidgetControl.BarOrientation
        Get
            Return m_orientation
        End Get
        Set(ByVal value As WidgetControl.BarOrientation)
            m_orientation = value
        End Set
    End Property

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)

        'if label sind selected then the size of the control must be bigger as well

        Dim rectMax As Rectangle
        Dim rectMin As Rectangle
        Dim controlLength As Integer
        ' The 300 is the layout width passed to MeasureString, and the width is rounded up to
        ' whole pixels.
        Dim maxLenght As Integer = Math.Ceiling(e.Graphics.MeasureString(Max.s, Me.Font, 300).Width)
        Dim minLenght As Integer = Math.Ceiling(e.Graphics.MeasureString(Min.s, Me.Font, 300).Width)
        ' 1.5 times the longer text gives some margin. With Max measuring 40 and Min 28, the
        ' length is 60. The Double product is converted back to Integer on assignment.
        controlLength = CInt(IIf(maxLenght > minLenght, maxLenght, minLenght)) * 1.5
        ' Thickness of one panel slot across the text axis. A font height of 13 gives 19.5,
        ' rounded up to 20.
        Dim limitLength As Integer = Math.Ceiling(Me.Font.Height * 1.5)

        'layout the labels and the bar
        If Me.Orientation = WidgetControl.BarOrientation.Vertical Then
            ' Vertical text runs along the height, so the fitted length goes to Height here and to
            ' Width otherwise. rectMax holds the Max text and rectMin the Min text.
            Me.Height = controlLength
            ' The Max panel hugs the right edge with a 2-pixel margin and spans the height minus
            ' 4.
            rectMax = New Rectangle(Me.ClientRectangle.Right - (limitLength + 2), 2, limitLength, Me.ClientRectangle.Height - 4)
            Dim extraSpace As Integer
            extraSpace = Me.ClientRectangle.Left
            If Me.ShowValues Then extraSpace += (limitLength + 2)
            If Me.ShowLabels Then extraSpace += (limitLength + 2)
            ' With left edge 0, limitLength 20 and both flags set, the Min panel starts at x = 44,
            ' which is two 22-pixel slots in.
            rectMin = New Rectangle(extraSpace, 2, limitLength, Me.ClientRectangle.Height - 4)
        Else
            Me.Width = controlLength
            rectMax = New Rectangle(2, 2, Me.ClientRectangle.Width - 4, limitLength)
            Dim extraSpace As Integer
            ' The Min panel starts one slot above the bottom and moves up for each flag. With
            ' bottom 100 and limitLength 20 it starts at 78, or at 34 when both flags are set.
            extraSpace = Me.ClientRectangle.Bottom - (limitLength + 2)
            If Me.ShowValues Then extraSpace -= (limitLength + 2)
            If Me.ShowLabels Then extraSpace -= (limitLength + 2)
            rectMin = New Rectangle(2, extraSpace, Me.ClientRectangle.Width - 4, limitLength)
        End If

        'Render the textpanels
        WidgetControl.CustomDrawing.RenderButton(e.Graphics, rectMax, m_limitsBackground, ButtonState.Normal, True)
        WidgetControl.CustomDrawing.RenderButton(e.Graphics, rectMin, m_limitsBackground, ButtonState.Normal, True)

        'text drawing
        Using sf As New StringFormat(System.Drawing.StringFormatFlags.NoWrap)
            sf.Alignment = StringAlignment.Center
            sf.LineAlignment = StringAlignment.Center
            If Me.Orientation = WidgetControl.BarOrientation.Vertical Then
                ' Turns the text to run along the vertical panels.
                sf.FormatFlags = sf.FormatFlags Or StringFormatFlags.DirectionVertical
            End If
            Using brush As New SolidBrush(Me.ForeColor)
                e.Graphics.DrawString(Max.s, Me.Font, brush, rectMax, sf)
                e.Graphics.DrawString(Min.s, Me.Font, brush, rectMin, sf)
            End Using
        End Using
    End Sub

End Class
