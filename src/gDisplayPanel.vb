' Shows read-only data as rows of label pairs in a two-column table that scrolls and fills its
' parent. Each row has a caption on the left and its value on the right.
Imports System.Windows.Forms

Public Class gDisplayPanel
    Inherits Panel

    Protected formPanel As New TableLayoutPanel

    Public Sub New(ByVal formRows As Integer)


        Me.Dock = DockStyle.Fill

        formPanel.ColumnCount = 2
        formPanel.RowCount = formRows
        formPanel.Dock = DockStyle.Fill
        formPanel.AutoScroll = True

        Me.Controls.Add(formPanel)
    End Sub


    ''' <summary>
    ''' Both labels are added in a single call so the two-column table places title and value on the
    ''' same row; the order of calls sets the order of rows.
    ''' </summary>
    Public Sub smartAdd(ByVal aTitle As String, ByVal aText As String)

        Dim aElem1 = New gLabel(aTitle)
        Dim aElem2 = New gLabel(aText) With {.Width = 150, .TextAlign = Drawing.ContentAlignment.MiddleLeft}

        formPanel.Controls.AddRange(New Control() {aElem1, aElem2})

    End Sub


    ''' <summary>
    ''' With visibleIfEmpty False, a value that is Nothing, empty or only whitespace adds no row at
    ''' all, so "  " is skipped.
    ''' </summary>
    Public Sub smartAdd(ByVal aTitle As String, ByVal aText As String, ByVal visibleIfEmpty As Boolean)

        If visibleIfEmpty Then
            smartAdd(aTitle, aText)
        Else
            If Not IsNothing(aText) Then
                If Trim(aText) <> "" Then
                    smartAdd(aTitle, aText)
                End If
            End If
        End If

    End Sub


End Class
