' Edits one test record: its date plus one text value per field of a single test type, entered in
' a grid. In update mode the test type comes from the record's stored data rows and the grid is
' filled at once with the saved values. In insert mode a combo box of test types drives the grid,
' which is rebuilt on each selection. On commit the values are checked, the test is saved first,
' then one data row is inserted per non-blank grid value, and the base class finishes the commit.
Option Explicit On
Imports AllergyMaster.AllergyDB

Public Class TestForm
    Inherits gFormPanel

    ' Input data
    Private db As AllergyDBContext
    ''' <summary>
    ''' The caller's test entity, edited in place; in insert mode it gets the customer id and is
    ''' inserted on commit.
    ''' </summary>
    Private currentTest As Tests
    Private customerId As Integer

    ' Form Controls
    Private dtTestData As DataTable

    Private WithEvents dgvTestData As DataGridView
    ''' <summary>
    ''' Guards the one-time column sizing in dgvBindingCompleteHandler, since DataBindingComplete
    ''' can fire again on each rebind.
    ''' </summary>
    Private gridRedesigned As Boolean = False

    ' Controls for insert mode
    Private WithEvents cbTestType As ComboBox
    ' Controls for insert mode END
    Private WithEvents mcTDate As DateTimePicker

    ' FormFields
    Private testTypeInfo As Array


    Public Sub New(ByRef aLabelPanel As gTitlePanel,
                   ByRef aTest As Tests,
                   ByVal aCustomerId As Integer,
                   ByVal isForUpdate As Boolean,
                    ByVal aDb As AllergyDBContext)

        MyBase.New(aLabelPanel, isForUpdate, 6)
        ' Initialize form data

        db = aDb
        currentTest = aTest
        customerId = aCustomerId

        ' Must run before prepareForm, which reads testTypeInfo(0) in update mode.
        If forUpdate Then getTestTypeInfo()

        prepareForm()
    End Sub

    Private Sub getTestTypeInfo()
        ' Walks stored data rows to their data types and then to their test type; Distinct
        ' collapses them to one entry per type, and only element 0 is used afterwards.
        testTypeInfo = (From td In db.tdata
                       Join dt In db.tdatatypes
                           On td.Tdatatypeid Equals dt.Tdatatypeid
                       Join t In db.ttypes
                           On dt.Ttypeid Equals t.Ttypeid
                       Where (td.Tid = currentTest.Tid)
                        Select Description = t.Description, Ttypeid = t.Ttypeid).Distinct.ToArray()

    End Sub

    Private Function getTestTypeNames() As Array
        Return (From s In db.ttypes Order By s.Description Select Description = s.Description, Ttypeid = s.Ttypeid).ToArray()
    End Function

    Private Sub prepareForm()
        Dim col1 As DataColumn
        Dim col2 As DataColumn
        Dim col3 As DataColumn
        Dim col4 As DataColumn
        Dim col5 As DataColumn

        ' Insert mode only: the user picks the test type here, and the combo stays hidden when no
        ' test types exist.
        If Not forUpdate Then
            cbTestType = New ComboBox()
            cbTestType.Visible = False
            cbTestType.Items.AddRange(getTestTypeNames())
            cbTestType.DisplayMember = "description"
            cbTestType.ValueMember = "ttypeid"
            cbTestType.Width = 300
            cbTestType.DropDownStyle = ComboBoxStyle.DropDownList
            If cbTestType.Items.Count > 0 Then
                cbTestType.Visible = True
            End If

        End If

        ' One table row per data type of the chosen test type: ID holds the data type id, AA its
        ' order number, DESC the display label, VALUE the user's entry; DTYPE is never filled by
        ' this code.
        dtTestData = New DataTable()
        col1 = New DataColumn()
        col2 = New DataColumn()
        col3 = New DataColumn()
        col4 = New DataColumn()
        col5 = New DataColumn()

        col1.ColumnName = "ID"
        col1.Caption = "ID"
        col1.DataType = GetType(Integer)
        col1.ColumnMapping = MappingType.Hidden

        col2.ColumnName = "AA"
        col2.Caption = "AA"
        col2.ReadOnly = True
        col2.DataType = GetType(Integer)
        col2.ColumnMapping = MappingType.Hidden

        col3.ColumnName = "DESC"
        col3.Caption = "Περιγραφή"
        col3.ReadOnly = True
        col3.DataType = GetType(String)

        col4.ColumnName = "VALUE"
        col4.Caption = "Τιμή"
        col4.DataType = GetType(String)

        col5.ColumnName = "DTYPE"
        col5.Caption = "Data Type"
        col5.DataType = GetType(String)
        col5.ColumnMapping = MappingType.Hidden


        dtTestData.Columns.AddRange({col1, col2, col3, col4, col5})

        dgvTestData = New DataGridView()
        dgvTestData.DataSource = dtTestData
        dgvTestData.RowHeadersVisible = False
        dgvTestData.ColumnHeadersVisible = False
        dgvTestData.Visible = False
        dgvTestData.AllowUserToAddRows = False
        dgvTestData.AllowUserToDeleteRows = False
        ' Cells enter edit mode on selection, so the user can type values without an extra click.
        dgvTestData.EditMode = DataGridViewEditMode.EditOnEnter
        dgvTestData.Width = 450
        dgvTestData.Height = 300

        ' Date(m/y) chooser
        mcTDate = New DateTimePicker()
        If forUpdate Then
            mcTDate.Value = currentTest.Tdate
        Else
            mcTDate.Value = Now
            ' A new test is tied to the customer here; an existing test keeps its stored Pid.
            currentTest.Pid = customerId
        End If

        smartAdd("Ημ/νία:", mcTDate)

        If forUpdate Then
            smartAdd("Είδος τέστ:", testTypeInfo(0).Description.ToString())
        Else
            smartAdd("Είδος τέστ:", cbTestType)
        End If
        smartAdd("", dgvTestData)

        ' In insert mode the grid stays empty until typeChangedHandler runs after a type is
        ' chosen.
        If forUpdate Then prepareDataGrid()

    End Sub

    Private Sub prepareDataGrid()
        Dim rows As Array
        Dim ttypeId As Integer

        If forUpdate Then
            ttypeId = testTypeInfo(0).ttypeid

            ' Retrieve column discription etc
            rows = (From s In db.tdatatypes
                    From td In db.tdata.Where(Function(v) v.Tdatatypeid = s.Tdatatypeid And v.Tid = currentTest.Tid).DefaultIfEmpty()
                    Where s.Ttypeid = ttypeId
                    Order By s.Orderid
                    Select ID = s.Tdatatypeid, AA = s.Orderid, Description = s.Desc1 & " " & s.Desc2, value = "", stringValue = td.Stringvalue).ToArray()

        Else
            ttypeId = cbTestType.SelectedItem.ttypeid
            rows = (From s In db.tdatatypes
                    Where s.Ttypeid = ttypeId
                    Order By s.Orderid
                    Select ID = s.Tdatatypeid, AA = s.Orderid, Description = s.Desc1 & " " & s.Desc2).ToArray()
        End If

        dgvTestData.Visible = False
        ' Clear drops the rows of a previously chosen type before the new ones are added.
        dtTestData.Clear()
        For i As Integer = 0 To rows.Length - 1 Step 1
            Dim stringValue As String = ""
            If forUpdate Then
                stringValue = rows(i).stringValue
            End If
            ' Builds the label from order and description, e.g. AA 3 with description "A B" gives
            ' "3. A B"; the fourth item fills VALUE, and DTYPE stays null.
            dtTestData.Rows.Add({rows(i).ID, rows(i).AA, rows(i).AA.ToString() + ". " + rows(i).Description, stringValue})
        Next

        dgvTestData.Visible = True
        dgvTestData.Focus()
    End Sub

    Private Sub dgvBindingCompleteHandler() Handles dgvTestData.DataBindingComplete
        ' Rearange grid only once at the 1rst time is binded
        If Not gridRedesigned Then
            dgvTestData.Columns("DESC").Width = 360
            dgvTestData.Columns("VALUE").Width = 70
            gridRedesigned = True
        End If

    End Sub

#Region "Commit handlers"
    Private Function validateData() As Boolean
        Dim isOk As Boolean = True
        Dim dataIsOk As Boolean = True
        Dim emptyRows As Boolean = True

        ' Rows whose VALUE is null are skipped entirely; a value of only spaces is checked for
        ' length but does not count as an entry.
        For Each row In dtTestData.Rows
            If Not IsDBNull(row("VALUE")) Then
                If Not Trim(row("VALUE").ToString()) = "" Then emptyRows = False
                ' Add here any validation code required for user input
                If row("VALUE").ToString().Length > 50 Then
                    labelPanel.setError("Κάθε δεδομένο δεν πρέπει να ξεπερνά τα 50 γράμματα.")
                    dataIsOk = False
                End If
            End If
        Next
        ' The no-data error takes precedence over the length error when both apply.
        If emptyRows Then
            labelPanel.setError("Πρέπει να δώσετε τουλάχιστον ένα δεδομένο")
            isOk = False
        ElseIf Not dataIsOk Then
            labelPanel.setError("Κάθε δεδομένο δεν πρέπει να ξεπερνά τα 50 γράμματα.")
            isOk = False
        End If

        Return isOk
    End Function

    Protected Overrides Sub commitButtonClicked()
        ' Ensure that input is valid
        If validateData() Then
            currentTest.Tdate = mcTDate.Value
            If forUpdate Then
                ' Update replaces all of the test's data rows: existing ones are deleted here and
                ' the non-blank grid values are inserted again below.
                db.tdata.DeleteAllOnSubmit(From t In db.tdata Where t.Tid = currentTest.Tid Select t)
            Else
                db.tests.InsertOnSubmit(currentTest)
            End If
            ' This first submit stores the test and the deletions, so currentTest.Tid is read
            ' after it for each new data row.
            db.SubmitChanges()

            ' separate iteration to emphasize that they are different tables
            Dim d As Tdata
            For Each row As Object In dtTestData.Rows
                If Not IsDBNull(row("VALUE")) Then
                    ' Blank values create no row, so clearing a cell in update mode removes that
                    ' field's stored value.
                    If Not Trim(row("VALUE")) = "" Then
                        d = New AllergyDB.Tdata()
                        d.Tid = currentTest.Tid
                        d.Tdatatypeid = row("ID")
                        d.Stringvalue = row("VALUE")
                        db.tdata.InsertOnSubmit(d)
                    End If
                End If
            Next

            db.SubmitChanges()

            ' Execute generic, form independed commited code
            MyBase.commitButtonClicked()
        End If
    End Sub

    Private Sub commitUserLostFocusHandler()
        ' Clears any validation message shown in the title panel.
        labelPanel.setError("")
    End Sub
#End Region

#Region "User Action Handlers"
    Private Sub typeChangedHandler() Handles cbTestType.SelectedValueChanged
        If Not IsNothing(cbTestType.SelectedItem) Then
            prepareDataGrid()
            ' After refilling, puts the current cell on the first row so the user can start
            ' typing.
            dgvTestData.CurrentCell = dgvTestData.Item(1, 0)
        End If
    End Sub
#End Region

#Region "Form Actions"
    ''' <summary>
    ''' In update mode focus goes straight to the grid; a new test starts at the date picker.
    ''' </summary>
    Public Overrides Sub gFocus()
        If forUpdate Then
            dgvTestData.CurrentCell = dgvTestData.Item(1, 0)
        Else
            mcTDate.Focus()
        End If
    End Sub
#End Region

End Class
