' Draws a panel that looks like a titled inner window. The gradient title strip, light gray border
' and title text are painted onto the panel itself, while content goes into an inner panel
' obtained through getPanel. One constructor fixes the size and position and places the inner
' panel below the title by hand. The other docks to fill and keeps the title strip clear through
' its top padding.
Imports System.Windows.Forms

Public Class gInsideWindow
    Inherits Panel

    Private PLMain As New Panel
    Private title As String = ""
    Private titleHeight As Integer = 22

    Public Sub New(ByVal aTitle As String, ByVal aSize As Size, ByVal aLoc As Point)

        title = aTitle

        Me.Size = aSize
        Me.Location = aLoc

        ' The inner panel starts 2 pixels below the 22-pixel title bar; a 200x100 window gives it
        ' a size of 194x73.
        PLMain.Location = New Point(4, titleHeight + 2)
        PLMain.Size = New Size(aSize.Width - 6, aSize.Height - titleHeight - 5)

        Me.Controls.Add(PLMain)

    End Sub

    Public Sub New(ByVal aTitle As String)

        title = aTitle

        Me.AutoSize = True
        Me.Dock = DockStyle.Fill
        Me.Margin = New Padding(0, 0, 0, 0)
        ' A top padding of titleHeight + 2 keeps the docked inner panel clear of the painted title
        ' strip.
        Me.Padding = New Padding(3, titleHeight + 2, 3, 3)

        PLMain.AutoSize = True
        PLMain.Dock = DockStyle.Fill

        Me.Controls.Add(PLMain)

    End Sub

    Public Function getPanel() As Panel
        Return PLMain
    End Function

    Protected Overrides Sub OnPaint(ByVal e As Windows.Forms.PaintEventArgs)
        ' Call the OnPaint method of the base class.
        MyBase.OnPaint(e)

        Me.drawGraphics(e.Graphics)


    End Sub

    Protected Sub drawGraphics(ByVal g As Graphics)

        ' The whole surface is cleared first, so repeated draws, including those triggered by
        ' OnResize, do not leave stale lines behind.
        g.Clear(Me.BackColor)


        Dim borderPen As New Pen(Color.LightGray)

        Dim titleGradientBrush As New Drawing2D.LinearGradientBrush(New Point(0, 0), New Point(0, titleHeight), Color.White, Color.LightGray)

        g.FillRectangle(titleGradientBrush, 2, 2, Me.Width - 2, titleHeight)
        g.DrawRectangle(borderPen, New Rectangle(2, 2, Me.Width - 3, Me.Height - 4))
        g.DrawLine(borderPen, New Point(2, titleHeight), New Point(Me.Width - 2, titleHeight))

        g.DrawString(title, Me.Font, System.Drawing.Brushes.Black, New Point(6, 5))
        borderPen.Dispose()
        titleGradientBrush.Dispose()


    End Sub

    Protected Overrides Sub OnResize(ByVal eventargs As System.EventArgs)
        MyBase.OnResize(eventargs)

        ' Redraws right away on resize through a temporary Graphics object, which Using disposes.
        Using g As Graphics = Me.CreateGraphics()
            drawGraphics(g)
        End Using

    End Sub

End Class
