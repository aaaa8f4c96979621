' Maps two SQL tables to LINQ to SQL entity classes: dbo.Pelates, whose rows carry personal and
' history text fields plus child Tests and Visits collections, and dbo.settings, which holds a
' handful of text fields and a nullable version number. Every mapped property setter first checks
' whether the value actually differs, then raises PropertyChanging, stores the field and raises
' PropertyChanged with the property name. A DataContext listening to these events learns which
' entities became dirty before SubmitChanges. In Pelates, the constructor wires attach and detach
' callbacks into the two EntitySets, so adding or removing a child also sets or clears that
' child's Pelates reference.
Imports AllergyMaster.AllergyDB
Imports System.ComponentModel
Imports System.Data.Linq
Imports System.Data.Linq.Mapping

Namespace AllergyDB
    ''' <summary>
    ''' Rows of dbo.Pelates are keyed by the database-generated Pid, which the Tests and Visits
    ''' associations below also use to link child rows.
    ''' </summary>
    <Table(Name:="dbo.Pelates")> _
    Public Class Pelates
        Implements INotifyPropertyChanging, INotifyPropertyChanged
        ''' <summary>
        ''' A single shared instance with an empty property name is reused for every
        ''' PropertyChanging event, so no new object is made per assignment; listeners can only
        ''' learn which property changed from the later PropertyChanged event.
        ''' </summary>
        Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)

        ''' <summary>
        ''' Holds 0 on a new object until the row is inserted, after which the database-generated
        ''' identity is copied back into it.
        ''' </summary>
        Private _Pid As Integer

        Private _Lastname As String

        Private _Firstname As String

        Private _Fathersname As String

        Private _Mothersname As String

        ''' <summary>
        ''' Nullable so that a missing birth date maps to SQL NULL instead of a placeholder date.
        ''' </summary>
        Private _Birthdate As Nullable(Of Date)

        Private _Afm As String

        Private _Phones As String

        ''' <summary>
        ''' Not nullable, so an object that never has Joindate set carries Date.MinValue, and that
        ''' value is what gets written to the NOT NULL column.
        ''' </summary>
        Private _Joindate As Date

        Private _Address As String

        Private _Amka As String

        Private _Job As String

        Private _Insurance As String

        Private _Familydoctor As String

        Private _Notes As String

        ''' <summary>
        ''' Three states: True, False, or Nothing when unknown; Nothing maps to a NULL Bit.
        ''' </summary>
        Private _Familysmokers As Nullable(Of Boolean)

        Private _Smokinghabit As String

        Private _Yearlysymptoms As String

        Private _Dailysymptoms As String

        Private _Improvement As String

        Private _Familyhistory As String

        Private _Animalcontact As String

        Private _Pallergy As String

        Private _Fallergy As String

        Private _Hallergy As String

        Private _Operations As String

        Private _Apoxrempsi As String

        Private _Treatment As String

        Private _At As String

        ''' <summary>
        ''' Children in the FK_tests_Pelates association; created once in the constructor and never
        ''' replaced, only refilled through Assign.
        ''' </summary>
        Private _Tests As EntitySet(Of Tests)

        ''' <summary>
        ''' Children in the FK_visits_Pelates association; handled the same way as _Tests.
        ''' </summary>
        Private _Visits As EntitySet(Of Visits)

        ''' <summary>
        ''' The callbacks must be wired here, before any child can be added, so that every Tests or
        ''' Visits entering or leaving a set gets its Pelates reference updated.
        ''' </summary>
        Public Sub New()
            Me._Tests = New EntitySet(Of Tests)(AddressOf Me.attach_Tests, AddressOf Me.detach_Tests)
            Me._Visits = New EntitySet(Of Visits)(AddressOf Me.attach_Visits, AddressOf Me.detach_Visits)
        End Sub

        ''' <summary>
        ''' IsDbGenerated means the value comes from the identity column, and AutoSync.OnInsert
        ''' reads it back into _Pid once the INSERT completes.
        ''' </summary>
        <Column(Name:="pid", Storage:="_Pid", AutoSync:=AutoSync.OnInsert, DbType:="Int NOT NULL IDENTITY", IsPrimaryKey:=True, IsDbGenerated:=True)> _
        Public Property Pid() As Integer
            Get
                Return Me._Pid
            End Get
            Set(ByVal value As Integer)
                ' The doubled comparison is an inequality test; assigning the value already held
                ' raises no events, so the entity is not marked as modified.
                If ((Me._Pid = value) _
                            = False) Then
                    ' Raised before the field changes, so a change tracker can capture the
                    ' entity's state as it was before the new value.
                    Me.SendPropertyChanging()
                    Me._Pid = value
                    Me.SendPropertyChanged("Pid")
                End If

            End Set
        End Property

        ''' <summary>
        ''' The column is NOT NULL, so saving a Pelates whose Lastname is still Nothing fails at
        ''' submit time even though this setter accepts it.
        ''' </summary>
        <Column(Name:="lastname", Storage:="_Lastname", DbType:="NVarChar(20) NOT NULL", CanBeNull:=False)> _
        Public Property Lastname() As String
            Get
                Return Me._Lastname
            End Get
            Set(ByVal value As String)
                ' The shared String.Equals overload accepts Nothing on either side: Nothing equals
                ' Nothing, but Nothing versus "" counts as a change and is reported.
                If (String.Equals(Me._Lastname, value) = False) Then
                    Me.SendPropertyChanging()
                    Me._Lastname = value
                    Me.SendPropertyChanged("Lastname")
                End If

            End Set
        End Property

        ''' <summary>
        ''' Like Lastname, this column is NOT NULL and limited to 20 characters; the setter enforces
        ''' neither, so a longer string only fails when it reaches the database.
        ''' </summary>
        <Column(Name:="firstname", Storage:="_Firstname", DbType:="NVarChar(20) NOT NULL", CanBeNull:=False)> _
        Public Property Firstname() As String
            Get
                Return Me._Firstname
            End Get
            Set(ByVal value As String)
                If (String.Equals(Me._Firstname, value) = False) Then
                    Me.SendPropertyChanging()
                    Me._Firstname = value
                    Me.SendPropertyChanged("Firstname")
                End If

            End Set
        End Property

        <Column(Name:="fathersname", Storage:="_Fathersname", DbType:="NVarChar(20)")> _
        Public Property Fathersname() As String
            Get
                Return Me._Fathersname
            End Get
            Set(ByVal value As String)
                If (String.Equals(Me._Fathersname, value) = False) Then
                    Me.SendPropertyChanging()
                    Me._Fathersname = value
                    Me.SendPropertyChanged("Fathersname")
                End If

            End Set
        End Property

        <Column(Name:="mothersname", Storage:="_Mothersname", DbType:="NVarChar(20)")> _
        Public Property Mothersname() As String
            Get
                Return Me._Mothersname
            End Get
            Set(ByVal value As String)
                If (String.Equals(Me._Mothersname, value) = False) Then
                    Me.SendPropertyChanging()
                    Me._Mothersname = value
                    Me.SendPropertyChanged("Mothersname")
                End If

            End Set
        End Property

        <Column(Name:="birthdate", Storage:="_Birthdate", DbType:="Date")> _
        Public Property Birthdate() As Nullable(Of Date)
            Get
                Return Me._Birthdate
            End Get
            Set(ByVal value As Nullable(Of Date))
                ' Nullable.Equals treats two Nothing values as equal and Nothing versus any date
                ' as different, so clearing a set date raises both events.
                If (Me._Birthdate.Equals(value) = False) Then
                    Me.SendPropertyChanging()
                    Me._Birthdate = value
                    Me.SendPropertyChanged("Birthdate")
                End If

            End Set
        End Property

        ''' <summary>
        ''' Limited to 15 characters by the column type; the setter passes any length through
        ''' unchanged.
        ''' </summary>
        <Column(Name:="afm", Storage:="_Afm", DbType:="NVarChar(15)")> _
        Public Property Afm() As String
            Get
                Return Me._Afm
            End Get
            Set(ByVal value As String)
                If (String.Equals(Me._Afm, value) = False) Then
                    Me.SendPropertyChanging()
                    Me._Afm = value
                    Me.SendPropertyChanged("Afm")
                End If

            End Set
        End Property

        <Column(Name:="phones", Storage:="_Phones", DbType:="NVarChar(50)")> _
        Public Property Phones() As String
            Get
                Return Me._Phones
            End Get
            Set(ByVal value As String)
                If (String.Equals(Me._Phones, value) = False) Then
                    Me.SendPropertyChanging()
                    Me._Phones = value
                    Me.SendPropertyChanged("Phones")
                End If

            End Set
        End Property

        ''' <summary>
        ''' The column keeps two fractional-second digits, so after saving and reloading, a value
        ''' can come back less precise than the Date that was assigned.
        ''' </summary>
        <Column(Name:="joindate", Storage:="_Joindate", DbType:="DateTime2(2) NOT NULL")> _
        Public Property Joindate() As Date
            Get
                Return Me._Joindate
            End Get
            Set(ByVal value As Date)
                ' Date.Compare works on ticks, so two values one tick apart count as a change here
                ' even if they would be stored as the same DateTime2(2) value.
                If (Date.Compare(Me._Joindate, value) <> 0) Then
                    Me.SendPropertyChanging()
                    Me._Joindate = value
                    Me.SendPropertyChanged("Joindate")
                End If

            End Set
        End Property

        <Column(Name:="address", Storage:="_Address", DbType:="NVarChar(100)")> _
        Public Property Address() As String
            Get
                Return Me._Address
            End Get
            Set(ByVal value As String)
                If (String.Equals(Me._Address, value) = False) Then
                    Me.SendPropertyChanging()
                    Me._Address = value
                    Me.SendPropertyChanged("Address")
                End If

            End Set
        End Property

        <Column(Name:="amka", Storage:="_Amka", DbType:="NVarChar(15)")> _
        Public Property Amka() As String
            Get
                Return Me._Amka
            End Get
            Set(ByVal value As String)
                If (String.Equals(Me._Amka, value) = False) Then
                    Me.SendPropertyChanging()
                    Me._Amka = value
                    Me.SendPropertyChanged("Amka")
                End If

            End Set
        End Property

        <Column(Name:="job", Storage:="_Job", DbType:="NVarChar(50)")> _
        Public Property Job() As String
            Get
                Return Me._Job
            End Get
            Set(ByVal value As String)
                If (String.Equals(Me._Job, value) = False) Then
                    Me.SendPropertyChanging()
                    Me._Job = value
                    Me.SendPropertyChanged("Job")
                End If

            End Set
        End Property

        ''' <summary>
        ''' At 10 characters this is one of the shortest text columns; longer values are only
        ''' rejected by the database.
        ''' </summary>
        <Column(Name:="insurance", Storage:="_Insurance", DbType:="NVarChar(10)")> _
        Public Property Insurance() As String
            Get
                Return Me._Insurance
            End Get
            Set(ByVal value As String)
                If (String.Equals(Me._Insurance, value) = False) Then
                    Me.SendPropertyChanging()
                    Me._Insurance = value
                    Me.SendPropertyChanged("Insurance")
                End If

            End Set
        End Property

        <Column(Name:="familydoctor", Storage:="_Familydoctor", DbType:="NVarChar(50)")> _
        Public Property Familydoctor() As String
            Get
                Return Me._Familydoctor
            End Get
            Set(ByVal value As String)
                If (String.Equals(Me._Familydoctor, value) = False) Then
                    Me.SendPropertyChanging()
                    Me._Familydoctor = value
                    Me.SendPropertyChanged("Familydoctor")
                End If

            End Set
        End Property

        ''' <summary>
        ''' The widest text column of the table, at up to 1000 characters.
        ''' </summary>
        <Column(Name:="notes", Storage:="_Notes", DbType:="NVarChar(1000)")> _
        Public Property Notes() As String
            Get
                Return Me._Notes
            End Get
            Set(ByVal value As String)
                If (String.Equals(Me._Notes, value) = False) Then
                    Me.SendPropertyChanging()
                    Me._Notes = value
                    Me.SendPropertyChanged("Notes")
                End If

            End Set
        End Property

        ''' <summary>
        ''' Maps to a nullable Bit column.
        ''' </summary>
        <Column(Name:="familysmokers", Storage:="_Familysmokers", DbType:="Bit")> _
        Public Property Familysmokers() As Nullable(Of Boolean)
            Get
                Return Me._Familysmokers
            End Get
            Set(ByVal value As Nullable(Of Boolean))
                ' Nothing versus False counts as a change, so moving from unknown to a known
                ' answer is tracked.
                If (Me._Familysmokers.Equals(value) = False) Then
                    Me.SendPropertyChanging()
                    Me._Familysmokers = value
                    Me.SendPropertyChanged("Familysmokers")
                End If

            End Set
        End Property

        <Column(Name:="smokinghabit", Storage:="_Smokinghabit", DbType:="NVarChar(100)")> _
        Public Property Smokinghabit() As String
            Get
                Return Me._Smokinghabit
            End Get
            Set(ByVal value As String)
                If (String.Equals(Me._Smokinghabit, value) = False) Then
                    Me.SendPropertyChanging()
                    Me._Smokinghabit = value
                    Me.SendPropertyChanged("Smokinghabit")
                End If

            End Set
        End Property

        <Column(Name:="yearlysymptoms", Storage:="_Yearlysymptoms", DbType:="NVarChar(200)")> _
        Public Property Yearlysymptoms() As String
            Get
                Return Me._Yearlysymptoms
            End Get
            Set(ByVal value As String)
                If (String.Equals(Me._Yearlysymptoms, value) = False) Then
                    Me.SendPropertyChanging()
                    Me._Yearlysymptoms = value
                    Me.SendPropertyChanged("Yearlysymptoms")
                End If

            End Set
        End Property

        <Column(Name:="dailysymptoms", Storage:="_Dailysymptoms", DbType:="NVarChar(200)")> _
        Public Property Dailysymptoms() As String
            Get
                Return Me._Dailysymptoms
            End Get
            Set(ByVal value As String)
                If (String.Equals(Me._Dailysymptoms, value) = False) Then
                    Me.SendPropertyChanging()
                    Me._Dailysymptoms = value
                    Me.SendPropertyChanged("Dailysymptoms")
                End If

            End Set
        End Property

        <Column(Name:="improvement", Storage:="_Improvement", DbType:="NVarChar(200)")> _
        Public Property Improvement() As String
            Get
                Return Me._Improvement
            End Get
            Set(ByVal value As String)
                If (String.Equals(Me._Improvement, value) = False) Then
                    Me.SendPropertyChanging()
                    Me._Improvement = value
                    Me.SendPropertyChanged("Improvement")
                End If

            End Set
        End Property

        ''' <summary>
        ''' Allows up to 500 characters, more than the other history text columns.
        ''' </summary>
        <Column(Name:="familyhistory", Storage:="_Familyhistory", DbType:="NVarChar(500)")> _
        Public Property Familyhistory() As String
            Get
                Return Me._Familyhistory
            End Get
            Set(ByVal value As String)
                If (String.Equals(Me._Familyhistory, value) = False) Then
                    Me.SendPropertyChanging()
                    Me._Familyhistory = value
                    Me.SendPropertyChanged("Familyhistory")
                End If

            End Set
        End Property

        <Column(Name:="animalcontact", Storage:="_Animalcontact", DbType:="NVarChar(100)")> _
        Public Property Animalcontact() As String
            Get
                Return Me._Animalcontact
            End Get
            Set(ByVal value As String)
                If (String.Equals(Me._Animalcontact, value) = False) Then
                    Me.SendPropertyChanging()
                    Me._Animalcontact = value
                    Me.SendPropertyChanged("Animalcontact")
                End If

            End Set
        End Property

        <Column(Name:="pallergy", Storage:="_Pallergy", DbType:="NVarChar(100)")> _
        Public Property Pallergy() As String
            Get
                Return Me._Pallergy
            End Get
            Set(ByVal value As String)
                If (String.Equals(Me._Pallergy, value) = False) Then
                    Me.SendPropertyChanging()
                    Me._Pallergy = value
                    Me.SendPropertyChanged("Pallergy")
                End If

            End Set
        End Property

        <Column(Name:="fallergy", Storage:="_Fallergy", DbType:="NVarChar(100)")> _
        Public Property Fallergy() As String
            Get
                Return Me._Fallergy
            End Get
            Set(ByVal value As String)
                If (String.Equals(Me._Fallergy, value) = False) Then
                    Me.SendPropertyChanging()
                    Me._Fallergy = value
                    Me.SendPropertyChanged("Fallergy")
                End If

            End Set
        End Property

        <Column(Name:="hallergy", Storage:="_Hallergy", DbType:="NVarChar(200)")> _
        Public Property Hallergy() As String
            Get
                Return Me._Hallergy
            End Get
            Set(ByVal value As String)
                If (String.Equals(Me._Hallergy, value) = False) Then
                    Me.SendPropertyChanging()
                    Me._Hallergy = value
                    Me.SendPropertyChanged("Hallergy")
                End If

            End Set
        End Property

        <Column(Name:="operations", Storage:="_Operations", DbType:="NVarChar(100)")> _
        Public Property Operations() As String
            Get
                Return Me._Operations
            End Get
            Set(ByVal value As String)
                If (String.Equals(Me._Operations, value) = False) Then
                    Me.SendPropertyChanging()
                    Me._Operations = value
                    Me.SendPropertyChanged("Operations")
                End If

            End Set
        End Property

        ''' <summary>
        ''' Stored and compared like every other optional text column: Nothing means NULL.
        ''' </summary>
        <Column(Name:="apoxrempsi", Storage:="_Apoxrempsi", DbType:="NVarChar(100)")> _
        Public Property Apoxrempsi() As String
            Get
                Return Me._Apoxrempsi
            End Get
            Set(ByVal value As String)
                If (String.Equals(Me._Apoxrempsi, value) = False) Then
                    Me.SendPropertyChanging()
                    Me._Apoxrempsi = value
                    Me.SendPropertyChanged("Apoxrempsi")
                End If

            End Set
        End Property

        <Column(Name:="treatment", Storage:="_Treatment", DbType:="NVarChar(200)")> _
        Public Property Treatment() As String
            Get
                Return Me._Treatment
            End Get
            Set(ByVal value As String)
                If (String.Equals(Me._Treatment, value) = False) Then
                    Me.SendPropertyChanging()
                    Me._Treatment = value
                    Me.SendPropertyChanged("Treatment")
                End If

            End Set
        End Property

        ''' <summary>
        ''' Twenty characters at most, with the same length handling as the other text columns.
        ''' </summary>
        <Column(Name:="at", Storage:="_At", DbType:="NVarChar(20)")> _
        Public Property At() As String
            Get
                Return Me._At
            End Get
            Set(ByVal value As String)
                If (String.Equals(Me._At, value) = False) Then
                    Me.SendPropertyChanging()
                    Me._At = value
                    Me.SendPropertyChanged("At")
                End If

            End Set
        End Property

        ''' <summary>
        ''' Tests rows are matched by their Pid equal to this Pid; the CASCADE delete rule describes
        ''' the database foreign key, where deleting a Pelates row removes its Tests rows.
        ''' </summary>
        <Association(Name:="FK_tests_Pelates", Storage:="_Tests", ThisKey:="Pid", OtherKey:="Pid", DeleteRule:="CASCADE")> _
        Public Property Tests() As EntitySet(Of Tests)
            Get
                Return Me._Tests
            End Get
            Set(ByVal value As EntitySet(Of Tests))
                ' Assign refills the existing EntitySet with the contents of value instead of
                ' replacing the object, so the attach and detach callbacks wired in the
                ' constructor stay in force.
                Me._Tests.Assign(value)
            End Set
        End Property

        ''' <summary>
        ''' Visits rows link through Pid just as Tests rows do, with the same cascading delete rule.
        ''' </summary>
        <Association(Name:="FK_visits_Pelates", Storage:="_Visits", ThisKey:="Pid", OtherKey:="Pid", DeleteRule:="CASCADE")> _
        Public Property Visits() As EntitySet(Of Visits)
            Get
                Return Me._Visits
            End Get
            Set(ByVal value As EntitySet(Of Visits))
                ' As with Tests, the set object is kept and only its contents are swapped, so the
                ' callbacks still run.
                Me._Visits.Assign(value)
            End Set
        End Property

        ''' <summary>
        ''' A DataContext that tracks this entity subscribes here to learn that a modification is
        ''' about to happen.
        ''' </summary>
        Public Event PropertyChanging As System.ComponentModel.PropertyChangingEventHandler Implements System.ComponentModel.INotifyPropertyChanging.PropertyChanging

        ''' <summary>
        ''' Raised after the new value is stored, carrying the name of the property that changed.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Every setter and every association callback calls this before changing state;
        ''' Overridable lets a subclass add its own handling.
        ''' </summary>
        Protected Overridable Sub SendPropertyChanging()
            ' PropertyChangingEvent is the hidden backing field VB creates for the event; when
            ' nothing is subscribed, for example on an entity not tracked by any DataContext,
            ' nothing is raised.
            If ((Me.PropertyChangingEvent Is Nothing) _
                        = False) Then
                RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
            End If

        End Sub

        ''' <summary>
        ''' Unlike the changing notification, this builds new event args for each call so that the
        ''' property name reaches listeners.
        ''' </summary>
        Protected Overridable Sub SendPropertyChanged(ByVal propertyName As [String])
            If ((Me.PropertyChangedEvent Is Nothing) _
                        = False) Then
                ' Raised only after the field assignment, so handlers that read the property see
                ' the new value.
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            End If

        End Sub

        ''' <summary>
        ''' Called by _Tests when an entity is added; the parent raises PropertyChanging first, then
        ''' points the child's Pelates at itself so both sides of the link agree.
        ''' </summary>
        Private Sub attach_Tests(ByVal entity As Tests)
            Me.SendPropertyChanging()
            ' Whatever the Tests.Pelates setter does with this reference decides how the child's
            ' own key and state follow the parent.
            entity.Pelates = Me
        End Sub

        ''' <summary>
        ''' Called by _Tests when an entity is removed; it clears the child's reference to this
        ''' parent instead of deleting the child.
        ''' </summary>
        Private Sub detach_Tests(ByVal entity As Tests)
            Me.SendPropertyChanging()
            entity.Pelates = Nothing
        End Sub

        ''' <summary>
        ''' Same pattern as attach_Tests, applied to Visits entering _Visits.
        ''' </summary>
        Private Sub attach_Visits(ByVal entity As Visits)
            Me.SendPropertyChanging()
            entity.Pelates = Me
        End Sub

        ''' <summary>
        ''' Same pattern as detach_Tests, applied to Visits leaving _Visits.
        ''' </summary>
        Private Sub detach_Visits(ByVal entity As Visits)
            Me.SendPropertyChanging()
            entity.Pelates = Nothing
        End Sub

    End Class

    ''' <summary>
    ''' Maps dbo.settings with the same notification pattern as Pelates but without associations;
    ''' unlike Pid, the key is not generated by the database.
    ''' </summary>
    <Table(Name:="dbo.settings")> _
    Public Class Settings
        Implements INotifyPropertyChanging, INotifyPropertyChanged
        ''' <summary>
        ''' A separate shared instance from the one in Pelates, used the same way for every changing
        ''' notification.
        ''' </summary>
        Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)

        Private _Setid As Integer

        Private _Drname As String

        Private _Drtitle As String

        Private _Drsubtitle As String

        Private _Draddr As String

        Private _Drphone As String

        Private _Drextra As String

        ''' <summary>
        ''' Nullable so that a row without a stored version reads back as Nothing instead of 0.
        ''' </summary>
        Private _Dbversion As Nullable(Of Integer)

        ''' <summary>
        ''' Not marked IsDbGenerated, so the caller must choose Setid; a new object left at 0 is
        ''' inserted with key 0, and a second insert with the same key conflicts.
        ''' </summary>
        <Column(Name:="setid", Storage:="_Setid", DbType:="Int NOT NULL", IsPrimaryKey:=True)> _
        Public Property Setid() As Integer
            Get
                Return Me._Setid
            End Get
            Set(ByVal value As Integer)
                ' Skips both events when the value is unchanged, so assigning the current key does
                ' not mark the row dirty.
                If ((Me._Setid = value) _
                            = False) Then
                    Me.SendPropertyChanging()
                    Me._Setid = value
                    Me.SendPropertyChanged("Setid")
                End If

            End Set
        End Property

        <Column(Name:="drname", Storage:="_Drname", DbType:="NVarChar(100)")> _
        Public Property Drname() As String
            Get
                Return Me._Drname
            End Get
            Set(ByVal value As String)
                ' Nothing and "" are treated as different, so changing one to the other is
                ' reported as an edit.
                If (String.Equals(Me._Drname, value) = False) Then
                    Me.SendPropertyChanging()
                    Me._Drname = value
                    Me.SendPropertyChanged("Drname")
                End If

            End Set
        End Property

        <Column(Name:="drtitle", Storage:="_Drtitle", DbType:="NVarChar(100)")> _
        Public Property Drtitle() As String
            Get
                Return Me._Drtitle
            End Get
            Set(ByVal value As String)
                If (String.Equals(Me._Drtitle, value) = False) Then
                    Me.SendPropertyChanging()
                    Me._Drtitle = value
                    Me.SendPropertyChanged("Drtitle")
                End If

            End Set
        End Property

        <Column(Name:="drsubtitle", Storage:="_Drsubtitle", DbType:="NVarChar(100)")> _
        Public Property Drsubtitle() As String
            Get
                Return Me._Drsubtitle
            End Get
            Set(ByVal value As String)
                If (String.Equals(Me._Drsubtitle, value) = False) Then
                    Me.SendPropertyChanging()
                    Me._Drsubtitle = value
                    Me.SendPropertyChanged("Drsubtitle")
                End If

            End Set
        End Property

        <Column(Name:="draddr", Storage:="_Draddr", DbType:="NVarChar(100)")> _
        Public Property Draddr() As String
            Get
                Return Me._Draddr
            End Get
            Set(ByVal value As String)
                If (String.Equals(Me._Draddr, value) = False) Then
                    Me.SendPropertyChanging()
                    Me._Draddr = value
                    Me.SendPropertyChanged("Draddr")
                End If

            End Set
        End Property

        <Column(Name:="drphone", Storage:="_Drphone", DbType:="NVarChar(100)")> _
        Public Property Drphone() As String
            Get
                Return Me._Drphone
            End Get
            Set(ByVal value As String)
                If (String.Equals(Me._Drphone, value) = False) Then
                    Me.SendPropertyChanging()
                    Me._Drphone = value
                    Me.SendPropertyChanged("Drphone")
                End If

            End Set
        End Property

        <Column(Name:="drextra", Storage:="_Drextra", DbType:="NVarChar(100)")> _
        Public Property Drextra() As String
            Get
                Return Me._Drextra
            End Get
            Set(ByVal value As String)
                If (String.Equals(Me._Drextra, value) = False) Then
                    Me.SendPropertyChanging()
                    Me._Drextra = value
                    Me.SendPropertyChanged("Drextra")
                End If

            End Set
        End Property

        <Column(Name:="dbversion", Storage:="_Dbversion", DbType:="Int")> _
        Public Property Dbversion() As Nullable(Of Integer)
            Get
                Return Me._Dbversion
            End Get
            Set(ByVal value As Nullable(Of Integer))
                ' Two Nothing values compare equal, while Nothing versus 0 is a change, so a
                ' version being set for the first time is tracked.
                If (Me._Dbversion.Equals(value) = False) Then
                    Me.SendPropertyChanging()
                    Me._Dbversion = value
                    Me.SendPropertyChanged("Dbversion")
                End If

            End Set
        End Property

        Public Event PropertyChanging As System.ComponentModel.PropertyChangingEventHandler Implements System.ComponentModel.INotifyPropertyChanging.PropertyChanging

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Same pattern as in Pelates: changing notifications use the shared empty-name args and
        ''' are skipped when nothing is subscribed.
        ''' </summary>
        Protected Overridable Sub SendPropertyChanging()
            If ((Me.PropertyChangingEvent Is Nothing) _
                        = False) Then
                RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
            End If

        End Sub

        ''' <summary>
        ''' Builds new args with the property name on each call, matching
        ''' Pelates.SendPropertyChanged.
        ''' </summary>
        Protected Overridable Sub SendPropertyChanged(ByVal propertyName As [String])
            If ((Me.PropertyChangedEvent Is Nothing) _
                        = False) Then
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            End If

        End Sub

    End Class

End Namespace
