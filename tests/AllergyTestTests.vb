Imports AllergyMaster.AllergyDB

''' <summary>
''' These tests drive the test form through the patient card and check the rows it leaves in the
''' database.
''' </summary>
Public Class AllergyTestTests

    ''' <summary>A test type with three data fields under two categories.</summary>
    Private Shared Sub addTestType()
        ' Three fields in order 1 to 3 are used. The first two share a category, so the report can
        ' show that a category is printed only once.
        Using db = Database()
            Dim skin As New Ttypes With {.Description = "Δερματικά"}
            skin.Tdatatypes.AddRange({New Tdatatypes With {.Orderid = 1, .Desc1 = "Ακάρεα", .Desc2 = "", .Category = "Αεροαλλεργιογόνα"},
                                      New Tdatatypes With {.Orderid = 2, .Desc1 = "Γάτα", .Desc2 = "", .Category = "Αεροαλλεργιογόνα"},
                                      New Tdatatypes With {.Orderid = 3, .Desc1 = "Αυγό", .Desc2 = "", .Category = "Τροφές"}})
            db.ttypes.InsertOnSubmit(skin)
            db.SubmitChanges()
        End Using
    End Sub

    ''' <summary>
    ''' Only stored values appear here. A field left empty has no row, so after the first commit the
    ''' array has two entries, not three.
    ''' </summary>
    Private Shared Function values() As String()
        Return Database.tdata.OrderBy(Function(d) d.Tdatatypeid).Select(Function(d) d.Stringvalue).ToArray
    End Function

    <Fact>
    Public Sub AddEditPrintAndDeleteATest()
        Dim main = Online()
        addTestType()
        PatientTests.AddPatient(main, "Βασιλείου", "Νίκος")
        Run(Sub() Click(GetField(main, "aUserCard"), "BTTestAdd"))
        Dim form = CurrentForm(main)
        Dim grid = CType(Run(Function() GetField(form, "dtTestData")), DataTable)
        ' Choosing the first test type fills the grid with that type's three fields, in Orderid
        ' order.
        Run(Sub() CType(GetField(form, "cbTestType"), ComboBox).SelectedIndex = 0)
        Assert.Equal({"1. Ακάρεα ", "2. Γάτα ", "3. Αυγό "}, Run(Function() grid.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("DESC"))).ToArray))

        ' At least one value, of at most 50 characters.
        Commit(form)
        Assert.Equal("Πρέπει να δώσετε τουλάχιστον ένα δεδομένο", FormError(form))
        ' 51 characters is one more than the limit of 50.
        Run(Sub() grid.Rows(0)("VALUE") = New String("+"c, 51))
        Commit(form)
        Assert.Equal("Κάθε δεδομένο δεν πρέπει να ξεπερνά τα 50 γράμματα.", FormError(form))
        ' Rows 0 and 2 are filled and row 1 stays empty, so values() gives {"3+", "1+"}.
        Run(Sub()
                grid.Rows(0)("VALUE") = "3+"
                grid.Rows(2)("VALUE") = "1+"
            End Sub)
        Commit(form)
        Assert.Equal({"3+", "1+"}, values())

        ' Editing replaces the values: a cleared cell drops its value.
        Run(Sub()
                ' The only test is selected before it is opened for editing.
                CType(GetField(GetField(main, "aUserCard"), "LBTests"), ListBox).SelectedIndex = 0
                Click(GetField(main, "aUserCard"), "BTTestEdit")
            End Sub)
        form = CurrentForm(main)
        grid = CType(Run(Function() GetField(form, "dtTestData")), DataTable)
        Run(Sub()
                Assert.Equal("3+", grid.Rows(0)("VALUE"))
                ' Row 0 is cleared and row 1 is filled. The stored values become {"2+", "1+"}: the
                ' first field's value is gone and the other two are kept.
                grid.Rows(0)("VALUE") = DBNull.Value
                grid.Rows(1)("VALUE") = "2+"
                CType(GetField(form, "mcTDate"), DateTimePicker).Value = Today.AddDays(-3)
            End Sub)
        Commit(form)
        Assert.Equal({"2+", "1+"}, values())
        Assert.Equal(Today.AddDays(-3), Database.tests.Single.Tdate.Value)

        ' The report: each category once before its fields, the empty field without a value.
        Run(Sub() CType(GetField(GetField(main, "aUserCard"), "LBTests"), ListBox).SelectedIndex = 0)
        Dim text = PrintPreview(main, "BTTestPrint")
        Assert.Contains("Βασιλείου Νίκος", text)
        ' Whitespace is collapsed so only the order of the text matters. "1. Ακάρεα" is followed
        ' straight by the next field because it has no value.
        Assert.Contains("Δερματικά Αεροαλλεργιογόνα 1. Ακάρεα 2. Γάτα 2+ Τροφές 3. Αυγό 1+", System.Text.RegularExpressions.Regex.Replace(text, "\s+", " "))
        Assert.Equal(1, System.Text.RegularExpressions.Regex.Matches(text, "Αεροαλλεργιογόνα").Count)

        ' Post is used instead of Run because a confirmation box follows, and Answer replies Yes
        ' to it.
        Post(Sub() Click(GetField(main, "aUserCard"), "BTTestDelete"))
        Answer(DialogResult.Yes)
        Assert.Equal(0, Database.tests.Count)
        ' The test and every value under it are gone.
        Assert.Empty(values())
    End Sub
End Class
