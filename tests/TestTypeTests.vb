''' <summary>
''' One test takes a test type and its data fields through creating, validating, reordering, editing
''' and deleting, on the fresh database that Online makes. The helpers look up the card in the main
''' panel through Shown on every call, and all control work runs on the UI thread. A field is
''' checked by the text its list shows, "n. description category", where n is its position counted
''' from 1.
''' </summary>
Public Class TestTypeTests

    ''' <summary>
    ''' GetItemText gives the text exactly as the list displays it, so the number and format are
    ''' part of the comparison.
    ''' </summary>
    Private Shared Function fields(ByVal main As FMain) As String()
        Return Run(Function()
                       Dim list = CType(GetField(Shown(main), "LBTDataTypes"), ListBox)
                       Return list.Items.Cast(Of Object).Select(Function(i) list.GetItemText(i)).ToArray
                   End Function)
    End Function

    ''' <summary>Selects a data field and tells whether Up and Down can be pressed.</summary>
    Private Shared Function selectField(ByVal main As FMain, ByVal index As Integer) As Boolean()
        ' Setting SelectedIndex runs the selection handlers inside the same Run, so the enabled
        ' states read straight after it belong to the new selection.
        Return Run(Function()
                       CType(GetField(Shown(main), "LBTDataTypes"), ListBox).SelectedIndex = index
                       Return {CType(GetField(Shown(main), "BTDataTypeUp"), ToolStripItem).Enabled, CType(GetField(Shown(main), "BTDataTypeDown"), ToolStripItem).Enabled}
                   End Function)
    End Function

    ''' <summary>
    ''' Run blocks, so any button that opens a confirmation box is pressed through Post instead.
    ''' </summary>
    Private Shared Sub press(ByVal main As FMain, ByVal button As String)
        Run(Sub() Click(Shown(main), button))
    End Sub

    <Fact>
    Public Sub TestTypesAndTheirDataFields()
        Dim main = Online()
        Run(Sub() Click(main, "TSBTests"))
        press(main, "BTTypeAdd")
        Dim form = CurrentForm(main)
        ' A name of one space must be rejected as missing. The form stays open after the error, so
        ' the next Commit fills the same form.
        Commit(form, "tbdesc", " ")
        Assert.Equal("Πρέπει να δώσετε ένα όνομα", FormError(form))
        Commit(form, "tbdesc", "Δερματικά")
        Assert.Empty(fields(main))

        press(main, "BTDataTypeAdd")
        form = CurrentForm(main)
        ' A category alone is not enough: the description is required.
        Commit(form, "tbcategory", "Κατ")
        Assert.Equal("Πρέπει να δώσετε μία περιγραφή", FormError(form))
        Commit(form, "tbdesc1", "Α")
        For Each name In {"Β", "Γ"}
            press(main, "BTDataTypeAdd")
            Commit(CurrentForm(main), "tbcategory", "Κατ", "tbdesc1", name)
        Next
        Assert.Equal({"1. Α Κατ", "2. Β Κατ", "3. Γ Κατ"}, fields(main))

        ' Up and down swap with the neighbour and the selection follows; the ends can't move out.
        Assert.Equal({False, True}, selectField(main, 0))
        ' At index 0 only Down may be pressed, which swaps the first two fields.
        press(main, "BTDataTypeDown")
        Assert.Equal({"1. Β Κατ", "2. Α Κατ", "3. Γ Κατ"}, fields(main))
        Assert.Equal(1, Run(Function() CType(GetField(Shown(main), "LBTDataTypes"), ListBox).SelectedIndex))
        Assert.Equal({True, False}, selectField(main, 2))
        press(main, "BTDataTypeUp")
        Assert.Equal({"1. Β Κατ", "2. Γ Κατ", "3. Α Κατ"}, fields(main))
        Assert.Equal(1, Run(Function() CType(GetField(Shown(main), "LBTDataTypes"), ListBox).SelectedIndex))

        selectField(main, 0)
        press(main, "BTDataTypeEdit")
        Commit(CurrentForm(main), "tbdesc1", "Β2")
        ' Editing keeps the field in its place and renumbers nothing.
        Assert.Equal("1. Β2 Κατ", fields(main)(0))

        ' Deleting a field closes up the orderids after it.
        selectField(main, 0)
        ' Delete asks for confirmation in a modal box. Answer presses Yes and waits until the
        ' posted click has finished.
        Post(Sub() press(main, "BTDataTypeDel"))
        Answer(DialogResult.Yes)
        Assert.Equal({"1. Γ Κατ", "2. Α Κατ"}, fields(main))

        press(main, "BTTypeEdit")
        Commit(CurrentForm(main), "tbdesc", "Ρινικά")
        ' Single also proves that exactly one type exists.
        Assert.Equal("Ρινικά", Database.ttypes.Single.Description)
        press(main, "BTTypeEdit")
        Post(Sub() Click(CurrentForm(main), "deleteButton"))
        Answer(DialogResult.Yes)
        ' Deleting the type must remove its data fields as well.
        Assert.Equal(0, Database.ttypes.Count)
        Assert.Equal(0, Database.tdatatypes.Count)
    End Sub
End Class
