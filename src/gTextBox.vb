' Creates a TextBox whose constructors set a maximum length and, optionally, a width. The third
' constructor also fills an auto-complete list from the given array and appends the suggested text
' as the user types.
Imports System.Windows.Forms

Public Class gTextBox

    Inherits TextBox

    Public Sub New(ByVal aLength As Integer)
        Me.MaxLength = aLength
    End Sub

    Public Sub New(ByVal aLength As Integer, ByVal aWidth As Integer)
        Me.MaxLength = aLength
        Me.Width = aWidth
    End Sub

    Public Sub New(ByVal aLength As Integer, ByVal aWidth As Integer, ByVal someAcData As Array)
        Me.New(aLength, aWidth)
        Dim acSource As New AutoCompleteStringCollection
        acSource.AddRange(someAcData)
        Me.AutoCompleteCustomSource = acSource
        Me.AutoCompleteMode = AutoCompleteMode.Append
        Me.AutoCompleteSource = AutoCompleteSource.CustomSource

    End Sub


End Class
