' Shows the test types in a toolstrip combo box and the data types of the chosen type in a list
' box, with toolbar buttons for each action. It changes no data itself: every button click and
' selection change is raised as an event for an outside handler. The constructor fills the combo
' once. loadTType then selects a type without raising ttypeChanged and calls displayTDataTypes.
' That method rebuilds the inner window, its buttons and its list on each call. The list selection
' decides which data type buttons are enabled.
Imports AllergyMaster.AllergyDB
Public Class TTypesCard
    Inherits gInsideWindow

    'events
    Public Event addTType()
    Public Event editTType()
    Public Event addTDataType()
    Public Event editTDataType()
    Public Event deleteTDataType()
    Public Event raiseTDataType()
    Public Event lowerTDataType()

    ''' <summary>
    ''' The second argument carries the list index to select. It is always 0 when raised from the
    ''' combo box.
    ''' </summary>
    Public Event ttypeChanged(ByVal tTypeId As Integer, ByVal selectedTDType As Integer)
    ''' <summary>
    ''' The argument is 0 when the list selection is cleared.
    ''' </summary>
    Public Event tdatatypeChanged(ByVal tdataTypeId As Integer)

    Private WTestTypes As gInsideWindow
    ''' <summary>
    ''' Items must expose description and ttypeid members, which the combo box bindings and the
    ''' late-bound read in CBTTypes_Changed both use.
    ''' </summary>
    Private TTNames As Array
    ''' <summary>
    ''' May be Nothing, in which case displayTDataTypes builds no list box.
    ''' </summary>
    Private TDataTNames As Array
    Private WithEvents CBTTypes As ToolStripComboBox
    Private WithEvents LBTDataTypes As ListBox
    Private WithEvents BTTypeAdd As ToolStripButton
    Private WithEvents BTTypeEdit As ToolStripButton
    Private WithEvents BTDataTypeAdd As ToolStripButton
    Private WithEvents BTDataTypeEdit As ToolStripButton
    Private WithEvents BTDataTypeDel As ToolStripButton
    Private WithEvents BTDataTypeUp As ToolStripButton
    Private WithEvents BTDataTypeDown As ToolStripButton
    Private TSMain As ToolStrip
    Private TSTDataTypes As ToolStrip

    Public Sub New(ByVal aTitle As String, ByRef data As Array)
        MyBase.New(aTitle)
        TTNames = data

        prepareTools()
    End Sub

    Public Sub loadTType(ByRef aTestType As Ttypes, ByRef dataTypeNames As Array, ByVal selectedDType As Integer)
        'this function loads form from db.data
        RemoveHandler CBTTypes.SelectedIndexChanged, AddressOf CBTTypes_Changed
        CBTTypes.SelectedItem = aTestType
        AddHandler CBTTypes.SelectedIndexChanged, AddressOf CBTTypes_Changed

        TDataTNames = dataTypeNames
        displayTDataTypes(selectedDType)

        ' Edit stays disabled until a type has been loaded once.
        BTTypeEdit.Enabled = True
    End Sub

    Private Sub prepareTools()
        TSMain = New ToolStrip()
        TSMain.Width = Me.Width - 2
        TSMain.Dock = DockStyle.Top

        Dim sep1 As New ToolStripSeparator

        'test types combo box------------------------
        CBTTypes = New ToolStripComboBox
        CBTTypes.ComboBox.Width = 350
        CBTTypes.Items.AddRange(TTNames)
        CBTTypes.ComboBox.DisplayMember = "description"
        CBTTypes.ComboBox.ValueMember = "ttypeid"
        CBTTypes.DropDownStyle = ComboBoxStyle.DropDownList
        ' This uses AddHandler rather than Handles so that loadTType can detach and reattach it.
        AddHandler CBTTypes.SelectedIndexChanged, AddressOf CBTTypes_Changed
        'test types combo box------------------------

        BTTypeAdd = New ToolStripButton
        BTTypeEdit = New ToolStripButton

        BTTypeAdd.Image = My.Resources.add
        BTTypeEdit.Image = My.Resources.edit

        'first disable edit button
        BTTypeEdit.Enabled = False

        'add to toolstrip
        TSMain.Items.Add(CBTTypes)
        TSMain.Items.Add(sep1)
        TSMain.Items.Add(BTTypeAdd)
        TSMain.Items.Add(BTTypeEdit)

        'add toolstrip to form
        getPanel.Controls.Add(TSMain)
    End Sub
    Private Sub displayTDataTypes(ByVal selectedDType As Integer)

        ' Each call builds a new window, toolbar and buttons. Assigning the WithEvents fields
        ' moves the Handles wiring to the new buttons.
        WTestTypes = New gInsideWindow("Στοιχεία")

        TSTDataTypes = New ToolStrip()
        TSTDataTypes.Width = WTestTypes.getPanel.Width - 2
        TSTDataTypes.Dock = DockStyle.Top

        BTDataTypeAdd = New ToolStripButton()
        BTDataTypeDel = New ToolStripButton()
        BTDataTypeEdit = New ToolStripButton()
        BTDataTypeUp = New ToolStripButton()
        BTDataTypeDown = New ToolStripButton()

        ' These start disabled and are enabled only by LBTDataTypes_Changed once an item is
        ' selected.
        BTDataTypeEdit.Enabled = False
        BTDataTypeDel.Enabled = False
        BTDataTypeUp.Enabled = False
        BTDataTypeDown.Enabled = False

        BTDataTypeAdd.Image = My.Resources.add
        BTDataTypeEdit.Image = My.Resources.edit
        BTDataTypeDel.Image = My.Resources.del
        BTDataTypeUp.Image = My.Resources.up
        BTDataTypeDown.Image = My.Resources.down

        'add to tools
        TSTDataTypes.Items.Add(BTDataTypeAdd)
        TSTDataTypes.Items.Add(BTDataTypeEdit)
        TSTDataTypes.Items.Add(BTDataTypeDel)
        TSTDataTypes.Items.Add(BTDataTypeUp)
        TSTDataTypes.Items.Add(BTDataTypeDown)

        If Not IsNothing(TDataTNames) Then
            'list box for tdatatypes
            LBTDataTypes = New ListBox()
            LBTDataTypes.Items.AddRange(TDataTNames)
            LBTDataTypes.DisplayMember = "description"
            LBTDataTypes.ValueMember = "tdatatypeid"

            LBTDataTypes.Dock = DockStyle.Fill

            'select the prev selected index
            If Not LBTDataTypes.Items.Count = 0 Then
                ' selectedDType must be below the item count. Setting it fires
                ' LBTDataTypes_Changed, which raises tdatatypeChanged and sets the button states.
                ' For example, 0 with three items leaves Up off and Down on.
                LBTDataTypes.SelectedIndex = selectedDType
            End If

            WTestTypes.getPanel.Controls.Add(LBTDataTypes)
        End If

        ' The Fill list box is added before the Top toolbar, so the toolbar takes the top edge and
        ' the list fills the rest.
        WTestTypes.getPanel.Controls.Add(TSTDataTypes)

        ' Clearing also removes TSMain, which is why it is added back right after the new window.
        getPanel.Controls.Clear()

        'add to main panel
        getPanel.Controls.Add(WTestTypes)

        getPanel.Controls.Add(TSMain)
    End Sub

    Private Sub BTTypeAdd_Click() Handles BTTypeAdd.Click
        RaiseEvent addTType()
    End Sub
    Private Sub BTTypeEdit_Click() Handles BTTypeEdit.Click
        RaiseEvent editTType()
    End Sub
    'raises event, handled outside this class
    Private Sub BTDataTypeAdd_Click() Handles BTDataTypeAdd.Click
        RaiseEvent addTDataType()
    End Sub
    Private Sub BTDataTypeEdit_Click() Handles BTDataTypeEdit.Click
        RaiseEvent editTDataType()
    End Sub
    Private Sub BTDataTypeDel_Click() Handles BTDataTypeDel.Click
        RaiseEvent deleteTDataType()
    End Sub
    Private Sub BTDataTypeUp_Click() Handles BTDataTypeUp.Click
        RaiseEvent raiseTDataType()
    End Sub
    Private Sub BTDataTypeDown_Click() Handles BTDataTypeDown.Click
        RaiseEvent lowerTDataType()
    End Sub

    Private Sub CBTTypes_Changed(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Late-bound read of ttypeid on the selected test type object.
        RaiseEvent ttypeChanged(CBTTypes.SelectedItem.ttypeid, 0)
    End Sub
    Private Sub LBTDataTypes_Changed(ByVal sender As Object, ByVal e As System.EventArgs) Handles LBTDataTypes.SelectedIndexChanged
        ' SelectedItem is Nothing when the selection is cleared. All item-specific buttons are
        ' then disabled.
        If IsNothing(LBTDataTypes.SelectedItem) Then
            RaiseEvent tdatatypeChanged(0)

            BTDataTypeEdit.Enabled = False
            BTDataTypeDel.Enabled = False
            BTDataTypeUp.Enabled = False
            BTDataTypeDown.Enabled = False
        Else
            RaiseEvent tdatatypeChanged(LBTDataTypes.SelectedItem.tdatatypeid)

            BTDataTypeEdit.Enabled = True
            BTDataTypeDel.Enabled = True
            'first or last gets their up and down options disables etc
            If LBTDataTypes.SelectedIndex = 0 Then
                BTDataTypeUp.Enabled = False
            Else
                BTDataTypeUp.Enabled = True
            End If

            If LBTDataTypes.SelectedIndex = LBTDataTypes.Items.Count - 1 Then
                BTDataTypeDown.Enabled = False
            Else
                BTDataTypeDown.Enabled = True
            End If
        End If
    End Sub
    Private Sub LBTDataTypes_DClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles LBTDataTypes.DoubleClick
        ' A double-click with nothing selected raises nothing.
        If Not IsNothing(LBTDataTypes.SelectedItem) Then
            RaiseEvent editTDataType()
        End If
    End Sub
    Public Sub gFocus()
        ' A ToolStripComboBox is not itself a Control, so focus goes to its hosted ComboBox
        ' through the form's ActiveControl.
        Me.FindForm.ActiveControl = CBTTypes.Control
    End Sub
End Class
