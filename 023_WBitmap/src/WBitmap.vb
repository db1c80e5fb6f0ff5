#Region ".NET Namespace Imports"

Imports System.Drawing.Imaging
Imports System.Windows.Forms

#End Region

Partial Public Class WBitmap
#Region "Global Variables for Method Access"

#End Region

#Region "Public Methods"
#End Region

End Class
