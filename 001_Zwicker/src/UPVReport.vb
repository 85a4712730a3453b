Imports System.Drawing.Printing

''' <summary>
''' The report's print job. PrintPage is raised once a page; its handler fills the page with the
''' Append methods, each of which moves CurrentYLocation down. An item that does not fit above
''' PageBottom is not drawn and returns PageFull. Positions are in hundredths of an inch.
''' </summary>
Public Class UPVReport

    Public Enum PrintResult
        Success
        PageFull
        Failed
    End Enum

    Public Event PrintPage()
    Public Event EndPrint()

    Private WithEvents Document As New PrintDocument
    Private PageGraphics As Graphics
    Private PageBounds As Rectangle
    Private TextScale As Single = 1
    Private ReadOnly HeadlineFont As New Font(FontFamily.GenericSansSerif, 16, FontStyle.Bold)
    Private ReadOnly SubHeadlineFont As New Font(FontFamily.GenericSansSerif, 12, FontStyle.Bold)
    Private ReadOnly TextFont As New Font(FontFamily.GenericSansSerif, 10)

    ''' <summary>Set by the PrintPage handler when the report goes on after this page.</summary>
    Public Property HasMorePages As Boolean
    Public ReadOnly Property CurrentYLocation As Single
    Public ReadOnly Property PreSubHeadlineSpace As Single = 15
    Public ReadOnly Property SubHeadlineSpace As Single = 25
    Public ReadOnly Property LineSpace As Single = 20

    Public ReadOnly Property PageBottom As Single
        Get
            Return PageBounds.Bottom
        End Get
    End Property

    Public ReadOnly Property PrintWidth As Integer
        Get
            Return PageBounds.Width
        End Get
    End Property

    Public Sub PageSetup()
        Using dialog As New PageSetupDialog
            dialog.Document = Document
            dialog.ShowDialog()
        End Using
    End Sub

    Public Sub PrintPreview()
        Using dialog As New PrintPreviewDialog
            dialog.Document = Document
            dialog.ShowDialog()
        End Using
        ' Mono's preview leaves its own controller on the document: later prints and previews
        ' would go into that closed preview.
        Document.PrintController = New StandardPrintController
    End Sub

    Public Sub Print()
        Document.Print()
    End Sub

    Private Sub Document_PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs) Handles Document.PrintPage
        PageGraphics = e.Graphics
        PageBounds = e.MarginBounds
        _CurrentYLocation = PageBounds.Top
        ' On a printer page Mono places text in points, while lines and images follow the page
        ' unit (hundredths of an inch).
        TextScale = If(Type.GetType("Mono.Runtime") IsNot Nothing AndAlso Not Document.PrintController.IsPreview, 0.72F, 1.0F)
        HasMorePages = False
        RaiseEvent PrintPage()
        e.HasMorePages = HasMorePages
    End Sub

    Private Sub Document_EndPrint(ByVal sender As Object, ByVal e As PrintEventArgs) Handles Document.EndPrint
        RaiseEvent EndPrint()
    End Sub

    Public Function AppendHeadline(ByVal Text As String) As PrintResult
        Return Append(HeadlineFont.GetHeight(PageGraphics) + LineSpace,
            Sub(y) DrawText(Text, HeadlineFont, PageBounds.Left, y))
    End Function

    Public Function AppendSubHeadline(ByVal Text As String) As PrintResult
        Return Append(PreSubHeadlineSpace + SubHeadlineSpace,
            Sub(y) DrawText(Text, SubHeadlineFont, PageBounds.Left, y + PreSubHeadlineSpace))
    End Function

    ''' <summary>The label, and its value in a second column.</summary>
    Public Function AppendValueLine(ByVal Label As String, ByVal Value As String) As PrintResult
        Return Append(LineSpace,
            Sub(y)
                DrawText(Label, TextFont, PageBounds.Left, y)
                DrawText(Value, TextFont, PageBounds.Left + 150, y)
            End Sub)
    End Function

    Public Function HorizontalLine() As PrintResult
        Return Append(LineSpace / 2,
            Sub(y) PageGraphics.DrawLine(Pens.Black, PageBounds.Left, y + LineSpace / 4, PageBounds.Right, y + LineSpace / 4))
    End Function

    ''' <summary>The image at one hundredth of an inch a pixel.</summary>
    Public Function AppendImage(ByVal Picture As Image) As PrintResult
        Return Append(Picture.Height,
            Sub(y) PageGraphics.DrawImage(Picture, New RectangleF(PageBounds.Left, y, Picture.Width, Picture.Height)))
    End Function

    Private Sub DrawText(ByVal Text As String, ByVal PrintFont As Font, ByVal X As Single, ByVal Y As Single)
        PageGraphics.DrawString(Text, PrintFont, Brushes.Black, X * TextScale, Y * TextScale)
    End Sub

    Private Function Append(ByVal Height As Single, ByVal Draw As Action(Of Single)) As PrintResult
        Try
            If CurrentYLocation + Height > PageBottom Then Return PrintResult.PageFull
            Draw(CurrentYLocation)
            _CurrentYLocation += Height
            Return PrintResult.Success
        Catch ex As Exception
            Return PrintResult.Failed
        End Try
    End Function

End Class
