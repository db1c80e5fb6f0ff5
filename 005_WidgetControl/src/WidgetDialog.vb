''' <summary>
''' Shows a dialog whose buttons are built from a string array in m_buttonPanel; clicking one stores
''' its index and closes the form, and m_autoTimeout can close it without a button. The sizing
''' methods keep the form at least as wide as the span of those buttons, measured after layout.
''' DefaultButton maps the form's AcceptButton to a button index. DialogButtons rebuilds every
''' button, lays them out, widens the form, and then restores the previous default index, so layout
''' must finish before the width is measured.
''' </summary>
Public Class WidgetDialog
    Inherits WidgetForm

    Private m_focusControl As Integer
    Private m_setFocusControl As Control
    ''' <summary>
    ''' Stays -1 until a button is clicked, so closing by timeout or by the window's close leaves it
    ''' at -1 or at an earlier click.
    ''' </summary>
    Private m_selectedButton As Short = -1
    Private m_dialogButtons() As String
    Private Sub WidgetDialog_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Runs backwards because disposing a child control removes it from its parent's
        ' collection, which would shift later indices in a forward loop.
        For iIndex As Integer = m_buttonPanel.Controls.Count - 1 To 0 Step -1
            RemoveHandler m_buttonPanel.Controls(iIndex).Click, AddressOf Button_Click
            m_buttonPanel.Controls(iIndex).Dispose()
        Next
    End Sub

    ''' <summary>
    ''' Docks the control to Fill after adding it, so it takes all of MainPanel.
    ''' </summary>
    Public Sub AddDDialogControl(ByVal DialogControl As Control)
        MainPanel.Controls.Add(DialogControl)
        DialogControl.Dock = DockStyle.Fill
    End Sub

    ''' <summary>
    ''' Only ever widens the client area; it never shrinks a form that is already wide enough.
    ''' </summary>
    Public Sub AdjustBPSize()
        Panel2.Width = 10
        Dim iMinWidth As Integer = MinBPWidth()
        If Me.ClientSize.Width < iMinWidth Then
            ' ClientSize is not one of WidgetForm's shadowed size properties, so this growth does
            ' not raise WidgetForm's width cap and can still be clipped by it when AutoSize is
            ' off.
            Me.ClientSize = New Size(iMinWidth, Me.ClientSize.Height)
            m_buttonPanel.Size = New Size(iMinWidth, m_buttonPanel.Height)
        End If
    End Sub

    ''' <summary>
    ''' Example: a 300x200 form inflated by (-100, 0) would become 200 wide, but if MinBPWidth is
    ''' 260 it becomes 260x200.
    ''' </summary>
    Public Sub AutoSizeInflate(ByVal ByWidth As Integer, ByVal ByHeight As Integer)
        Dim iNewWidth As Integer = Me.Size.Width + ByWidth
        Dim iNewHeight As Integer = Me.Size.Height + ByHeight
        'NOTE: Use a new width that will ensure that there is enough width to contain the buttons that were added to the dialog.
        Dim iMinWidth As Integer = MinBPWidth()
        If (iNewWidth) < iMinWidth Then iNewWidth = iMinWidth
        ' Goes through WidgetForm's shadowed Size, so the new size also becomes the limit applied
        ' on WM_WINDOWPOSCHANGING.
        Me.Size = New Size(iNewWidth, iNewHeight)
    End Sub

    ''' <summary>
    ''' Takes the first control's left edge and the last control's right edge, plus 20. Example:
    ''' left 5 and right 250 give 265. This assumes every child is a Button laid out in collection
    ''' order, and it returns 0 when there are no buttons.
    ''' </summary>
    Public Function MinBPWidth() As Integer
        If m_buttonPanel.Controls.Count = 0 Then Return 0
        Dim idx As Integer = m_buttonPanel.Controls.Count - 1
        Dim Btn1 As System.Windows.Forms.Button = CType(m_buttonPanel.Controls(0), System.Windows.Forms.Button)
        Dim Btn2 As System.Windows.Forms.Button = CType(m_buttonPanel.Controls(idx), System.Windows.Forms.Button)
        Dim iLeft As Integer = Btn1.Bounds.Left
        Dim iRight As Integer = Btn2.Bounds.Right
        Dim iStretchSize As Integer = 20
        Return (iRight - iLeft + iStretchSize)
    End Function

    Public Function GetSelectedButton() As Short
        Return m_selectedButton
    End Function

    Public Property DefaultButton() As Integer
        Get
            ' Returns -1 both when no AcceptButton is set and when it is not a Button.
            Dim Btn As Button = TryCast(Me.AcceptButton, Button)
            If Btn IsNot Nothing Then
                Return (m_buttonPanel.Controls.IndexOf(Btn))
            End If
            Return -1
        End Get
        Set(ByVal Value As Integer)
            ' Indices outside -1 to Count-1 are ignored and leave the AcceptButton unchanged,
            ' while -1 clears it.
            If Value >= -1 And Value < m_buttonPanel.Controls.Count Then
                If Value > -1 Then
                    Dim Btn As Button = CType(m_buttonPanel.Controls(Value), Button)
                    Me.AcceptButton = Btn
                    Btn.Select()
                Else
                    Me.AcceptButton = Nothing
                End If
            End If
        End Set
    End Property

    Public Property DialogButtons() As String()
        Get
            Return (m_dialogButtons)
        End Get
        Set(ByVal Value() As String)
            ' Read before the old buttons are disposed so the same position can be reapplied at
            ' the end. For example, index 1 selects the second new button, and it is ignored if
            ' the new list is shorter.
            Dim oldDefButton As Integer = DefaultButton
            m_dialogButtons = Value

            For iIndex As Integer = m_buttonPanel.Controls.Count - 1 To 0 Step -1
                RemoveHandler m_buttonPanel.Controls(iIndex).Click, AddressOf Button_Click
                m_buttonPanel.Controls(iIndex).Dispose()
            Next
            m_buttonPanel.Controls.Clear()
            m_buttonPanel.SuspendLayout()
            Dim iWidth As Integer = 5 ' the initial margin
            Dim btn As System.Windows.Forms.Button
            For Each str As String In m_dialogButtons
                btn = New Button
                btn.AutoSize = True
                btn.Margin = New Padding(5)
                btn.Text = str
                m_buttonPanel.Controls.Add(btn)
                ' A running estimate: 5 plus each button's width plus 10. Example: two 75-wide
                ' buttons give 5 + 85 + 85 = 175.
                iWidth += btn.Size.Width + 10
                AddHandler btn.Click, AddressOf Button_Click
            Next

            'Force the layout to update and put the buttons in the pane
            ' Layout must run before AdjustBPSize because MinBPWidth reads the button bounds.
            m_buttonPanel.ResumeLayout()
            m_buttonPanel.PerformLayout()
            AdjustBPSize()

            ' Compared with the panel width after AdjustBPSize; the client area only grows when
            ' the estimate is larger.
            If iWidth > m_buttonPanel.Size.Width Then
                Dim SetSize As New Size(iWidth, Me.ClientSize.Height)
                Me.ClientSize = SetSize
            End If

            DefaultButton = oldDefButton
        End Set
    End Property

    Private Sub Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The index within the panel equals the caption's position in DialogButtons, because the
        ' buttons were added in array order.
        m_selectedButton = Convert.ToInt16(m_buttonPanel.Controls.IndexOf(CType(sender, Control)))
        Close()
    End Sub

    Private Sub m_autoTimeout_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_autoTimeout.Tick
        ' Stopped first so the timer does not tick again while the form is closing.
        m_autoTimeout.Stop()
        Close()
    End Sub

    Private Sub WidgetDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.BringToFront()
        Me.Activate()
    End Sub
End Class
