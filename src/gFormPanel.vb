' Serves as the base for editing panels. It stacks a title panel, a scrolling two-column form
' table and a bottom toolbar holding commit, delete and cancel buttons, and turns the button
' clicks into commitClicked, deleteClicked and cancelClicked events. Derived panels add their rows
' through smartAdd, whose control overload also hooks each control's change event to a dirty flag.
' Cancel checks that flag and asks for confirmation. Commit and delete are raised without any
' check, so subscribers decide what happens.
Imports System.Windows.Forms

Public MustInherit Class gFormPanel

    Inherits Panel

    Public MustOverride Sub gFocus()

    Protected formPanel As New TableLayoutPanel
    Protected toolsPanel As New TableLayoutPanel
    ''' <summary>
    ''' The title panel is assigned from the constructor rather than created here, so several panels
    ''' can share it.
    ''' </summary>
    Protected labelPanel As gTitlePanel
    Private WithEvents commitButton As gButton
    Private WithEvents deleteButton As gButton
    Private WithEvents cancelButton As gButton

    Protected forUpdate As Boolean = False
    ''' <summary>
    ''' The control overload of smartAdd wires controls so that they set this flag; nothing in this
    ''' class clears it.
    ''' </summary>
    Private hasChanged As Boolean = False

    Public Event commitClicked()
    Public Event deleteClicked()
    Public Event cancelClicked()


    Public Sub New(ByRef aLabelPanel As gTitlePanel, ByVal isForUpdate As Boolean, ByVal formRows As Integer)
        Me.forUpdate = isForUpdate
        Me.labelPanel = aLabelPanel

        Me.BackColor = Color.FromArgb(237, 246, 247)
        Me.Dock = DockStyle.Fill

        formPanel.ColumnCount = 2
        formPanel.RowCount = formRows
        formPanel.Dock = DockStyle.Fill
        formPanel.AutoScroll = True

        toolsPanel.ColumnCount = 5
        toolsPanel.RowCount = 1
        toolsPanel.AutoSize = True
        toolsPanel.Dock = DockStyle.Bottom

        commitButton = New gButton("Καταχώρηση")
        deleteButton = New gButton("Διαγραφή")
        cancelButton = New gButton("Επιστροφή")

        ' The delete button is only added in update mode; in new mode it is created but never
        ' placed, so showDelete has no visible effect there.
        If (forUpdate) Then
            toolsPanel.Controls.AddRange(New Control() {commitButton, deleteButton, cancelButton})
        Else
            toolsPanel.Controls.AddRange(New Control() {commitButton, cancelButton})
        End If

        ' Add order matters for docking. WinForms docks the last-added control first, so the
        ' bottom toolbar takes its strip before the fill table gets the remaining space.
        Me.Controls.Add(formPanel)
        ' Adding labelPanel here moves it out of any panel it belonged to before, because a
        ' control can have only one parent.
        Me.Controls.Add(labelPanel)
        Me.Controls.Add(toolsPanel)

    End Sub

    ''' <summary>
    ''' This overload is for read-only text rows; the value label sizes itself to its text.
    ''' </summary>
    Protected Sub smartAdd(ByVal aTitle As String, ByVal aText As String)

        Dim aElem1 = New gLabel(aTitle)
        Dim aElem2 = New gLabel(aText) With {.AutoSize = True, .TextAlign = Drawing.ContentAlignment.MiddleLeft}

        formPanel.Controls.AddRange(New Control() {aElem1, aElem2})

    End Sub


    ''' <summary>
    ''' This overload is for editable rows. Besides placing the control, it subscribes setChanged to
    ''' the change event that suits the control's type. A control of any type not listed is still
    ''' placed but never marks the panel as changed.
    ''' </summary>
    Protected Sub smartAdd(ByVal aTitle As String, ByRef aControl As Control)

        Dim aElem1 = New gLabel(aTitle)

        formPanel.Controls.AddRange(New Control() {aElem1, aControl})

        If TypeOf aControl Is gTextArea Then
            AddHandler CType(aControl, gTextArea).TextChanged, AddressOf Me.setChanged
        ElseIf TypeOf aControl Is gTimeControl Then
            AddHandler CType(aControl, gTimeControl).valueChanged, AddressOf Me.setChanged
        ElseIf TypeOf aControl Is DateTimePicker Then
            AddHandler CType(aControl, DateTimePicker).ValueChanged, AddressOf Me.setChanged
        ElseIf TypeOf aControl Is NumericUpDown Then
            AddHandler CType(aControl, NumericUpDown).ValueChanged, AddressOf Me.setChanged
        ElseIf TypeOf aControl Is gTextBox Then
            AddHandler CType(aControl, gTextBox).TextChanged, AddressOf Me.setChanged
        ElseIf TypeOf aControl Is CheckBox Then
            AddHandler CType(aControl, CheckBox).CheckedChanged, AddressOf Me.setChanged
        ElseIf TypeOf aControl Is ComboBox Then
            AddHandler CType(aControl, ComboBox).TextChanged, AddressOf Me.setChanged
            AddHandler CType(aControl, ComboBox).SelectedValueChanged, AddressOf Me.setChanged
        ElseIf TypeOf aControl Is MaskedTextBox Then
            AddHandler CType(aControl, MaskedTextBox).TextChanged, AddressOf Me.setChanged
        ElseIf TypeOf aControl Is DataGridView Then
            AddHandler CType(aControl, DataGridView).CellValueChanged, AddressOf Me.setChanged
        End If

    End Sub

    Private Sub setChanged()
        hasChanged = True
    End Sub

    Protected Sub showDelete(ByVal aStatus As Boolean)
        deleteButton.Visible = aStatus
    End Sub

    Protected Overridable Sub commitButtonClicked() Handles commitButton.Click
        RaiseEvent commitClicked()
    End Sub


    Protected Overridable Sub deleteButtonClicked() Handles deleteButton.Click
        RaiseEvent deleteClicked()
    End Sub

    Protected Overridable Sub cancelButtonClicked() Handles cancelButton.Click
        ' cancelClicked is raised only when confirmAbort returns True.
        If confirmAbort() Then RaiseEvent cancelClicked()
    End Sub

    ''' <summary>
    ''' Returns True at once when nothing has changed. Otherwise it shows a Yes/No warning whose
    ''' default button is No, and returns True only when the user answers Yes.
    ''' </summary>
    Public Function confirmAbort()
        Dim cancelAction As Boolean = False
        If Me.hasChanged Then
            If MessageBox.Show("Δεν έχετε καταχωρήσει τις αλλαγές, είστε σίγουροι;", "Προσοχή", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                cancelAction = True
            End If
        Else
            cancelAction = True
        End If

        Return cancelAction
    End Function

    Public Function hasEdited() As Boolean
        Return hasChanged
    End Function

    ''' <summary>
    ''' Errors are shown in the shared title panel rather than next to the form rows.
    ''' </summary>
    Public Sub setError(ByVal anError As String)
        labelPanel.setError(anError)
    End Sub

End Class
