Public Class WStripChartDesigner
    Inherits WidgetControl.CustomWidgetDesigner

    'Right to rotate control properly by setting its dock style property
    Public Overrides ReadOnly Property SelectionRules As System.Windows.Forms.Design.SelectionRules
        Get
            ' AllSizeable adds grab handles on every side.
            Return MyBase.SelectionRules Or Windows.Forms.Design.SelectionRules.AllSizeable
        End Get
    End Property

    ''' <summary>
    ''' Set designer default to match runtime default
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub PostFilterProperties(ByVal properties As System.Collections.IDictionary)
        MyBase.PostFilterProperties(properties)

        ' Cleared after the base filter so the designer's grid leaves out these dialog-library
        ' properties.
        properties.Remove("X")
        properties.Remove("Height")
        properties.Remove("Width")
        properties.Remove("Y")
    End Sub

End Class
