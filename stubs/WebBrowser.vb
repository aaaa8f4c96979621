' Stands in for System.Windows.Forms.WebBrowser, which has no HTML engine under Mono: the
' report written to it is previewed as plain text pages.
Imports System.Drawing.Printing
Imports System.Text.RegularExpressions

Public Class WebBrowser
    Inherits Control

    Public Class HtmlDocument
        Public Html As String = ""
        Public Sub Write(text As String)
            Html &= text
        End Sub
    End Class

    Public ReadOnly Property Document As HtmlDocument

    Public Sub Navigate(url As String)
        _Document = New HtmlDocument
    End Sub

    ''' <summary>The text that is printed: the body without tags, entities decoded.</summary>
    Public ReadOnly Property PrintText As String
        Get
            Dim s = Regex.Replace(Document.Html, "^.*</head>", "", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "\s+", " ")
            s = Regex.Replace(s, "<br\s*/?>|</(p|tr|div|h\d)>", vbLf, RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "</td>", vbTab, RegexOptions.IgnoreCase)
            s = Regex.Replace(Regex.Replace(s, "<[^>]*>", ""), "[ \t]*\n *", vbLf).Trim(" "c, ControlChars.Lf)
            Return Net.WebUtility.HtmlDecode(Regex.Replace(s, "&nbsp;?", " "))
        End Get
    End Property

    ''' <summary>Shows the text pages modally; the dialog's Tag holds the text (PrintText).</summary>
    Public Sub ShowPrintPreviewDialog()
        Dim text = PrintText, rest = text, more = True
        Dim fnt As New Font(FontFamily.GenericSansSerif, 10), f As New StringFormat(StringFormatFlags.LineLimit)
        f.SetTabStops(0, {150})
        ' Draws as much of rest as fits in r and tells whether some is left.
        Dim page = Function(g As Graphics, r As Rectangle)
                       Dim n, l As Integer
                       g.MeasureString(rest, fnt, r.Size, f, n, l)
                       g.DrawString(rest.Substring(0, n), fnt, Brushes.Black, r, f)
                       rest = If(n > 0, rest.Substring(n), "")
                       Return rest <> ""
                   End Function
        Dim pd As New PrintDocument
        AddHandler pd.BeginPrint, Sub() rest = text
        AddHandler pd.PrintPage, Sub(s, e) e.HasMorePages = page(e.Graphics, e.MarginBounds)
        ' Mono's preview prints only to an installed CUPS printer, so its A4 pages (1/100 inch,
        ' 1 inch margins) are drawn here and handed to the preview control.
        Dim pages As New List(Of PreviewPageInfo)
        While more
            Dim b As New Bitmap(827, 1169)
            b.SetResolution(100, 100)
            Using g = Graphics.FromImage(b)
                g.Clear(Color.White)
                more = page(g, New Rectangle(100, 100, 627, 969))
            End Using
            pages.Add(New PreviewPageInfo(b, b.Size))
        End While
        Using d As New PrintPreviewDialog With {.Document = pd, .Tag = text}
            GetType(PrintPreviewControl).GetField("page_infos", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.SetValue(d.PrintPreviewControl, pages.ToArray)
            d.ShowDialog()
        End Using
    End Sub
End Class
