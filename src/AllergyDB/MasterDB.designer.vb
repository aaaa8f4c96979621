Option Strict On
Option Explicit On

Namespace AllergyDB
	
	<Global.System.Data.Linq.Mapping.TableAttribute(Name:="dbo.tdata")>  _
	Public Class Tdata
		Implements Global.System.ComponentModel.INotifyPropertyChanging, Global.System.ComponentModel.INotifyPropertyChanged
		
		Private Shared emptyChangingEventArgs As Global.System.ComponentModel.PropertyChangingEventArgs = New Global.System.ComponentModel.PropertyChangingEventArgs(String.Empty)
		
		Private _Tid As Integer
		
		Private _Tdatatypeid As Integer
		
		Private _Stringvalue As String
		
		Private _Tdatatypes As Global.System.Data.Linq.EntityRef(Of Tdatatypes)
		
		Private _Tests As Global.System.Data.Linq.EntityRef(Of Tests)
		
		Public Sub New()
			MyBase.New
			Me._Tdatatypes = CType(Nothing,Global.System.Data.Linq.EntityRef(Of Tdatatypes))
			Me._Tests = CType(Nothing,Global.System.Data.Linq.EntityRef(Of Tests))
		End Sub
		
		<Global.System.Data.Linq.Mapping.ColumnAttribute(Name:="tid", Storage:="_Tid", DbType:="Int NOT NULL", IsPrimaryKey:=true)>  _
		Public Property Tid() As Integer
			Get
				Return Me._Tid
			End Get
			Set
				If ((Me._Tid = value)  _
							= false) Then
					Me.SendPropertyChanging
					Me._Tid = value
					Me.SendPropertyChanged("Tid")
				End If
			End Set
		End Property
		
		<Global.System.Data.Linq.Mapping.ColumnAttribute(Name:="tdatatypeid", Storage:="_Tdatatypeid", DbType:="Int NOT NULL", IsPrimaryKey:=true)>  _
		Public Property Tdatatypeid() As Integer
			Get
				Return Me._Tdatatypeid
			End Get
			Set
				If ((Me._Tdatatypeid = value)  _
							= false) Then
					Me.SendPropertyChanging
					Me._Tdatatypeid = value
					Me.SendPropertyChanged("Tdatatypeid")
				End If
			End Set
		End Property
		
		<Global.System.Data.Linq.Mapping.ColumnAttribute(Name:="stringvalue", Storage:="_Stringvalue", DbType:="NVarChar(50)")>  _
		Public Property Stringvalue() As String
			Get
				Return Me._Stringvalue
			End Get
			Set
				If (String.Equals(Me._Stringvalue, value) = false) Then
					Me.SendPropertyChanging
					Me._Stringvalue = value
					Me.SendPropertyChanged("Stringvalue")
				End If
			End Set
		End Property
		
		<Global.System.Data.Linq.Mapping.AssociationAttribute(Name:="FK_tdata_tdatatypes", Storage:="_Tdatatypes", ThisKey:="Tdatatypeid", OtherKey:="Tdatatypeid", IsForeignKey:=true, DeleteOnNull:=true)>  _
		Public Property Tdatatypes() As Tdatatypes
			Get
				Return Me._Tdatatypes.Entity
			End Get
			Set
				Dim previousValue As Tdatatypes = Me._Tdatatypes.Entity
				If ((Object.Equals(previousValue, value) = false)  _
							OrElse (Me._Tdatatypes.HasLoadedOrAssignedValue = false)) Then
					Me.SendPropertyChanging
					If ((previousValue Is Nothing)  _
								= false) Then
						Me._Tdatatypes.Entity = Nothing
						previousValue.Tdata.Remove(Me)
					End If
					Me._Tdatatypes.Entity = value
					If ((value Is Nothing)  _
								= false) Then
						value.Tdata.Add(Me)
						Me._Tdatatypeid = value.Tdatatypeid
					Else
						Me._Tdatatypeid = CType(Nothing,Integer)
					End If
					Me.SendPropertyChanged("Tdatatypes")
				End If
			End Set
		End Property
		
		<Global.System.Data.Linq.Mapping.AssociationAttribute(Name:="FK_tdata_tests", Storage:="_Tests", ThisKey:="Tid", OtherKey:="Tid", IsForeignKey:=true, DeleteOnNull:=true)>  _
		Public Property Tests() As Tests
			Get
				Return Me._Tests.Entity
			End Get
			Set
				Dim previousValue As Tests = Me._Tests.Entity
				If ((Object.Equals(previousValue, value) = false)  _
							OrElse (Me._Tests.HasLoadedOrAssignedValue = false)) Then
					Me.SendPropertyChanging
					If ((previousValue Is Nothing)  _
								= false) Then
						Me._Tests.Entity = Nothing
						previousValue.Tdata.Remove(Me)
					End If
					Me._Tests.Entity = value
					If ((value Is Nothing)  _
								= false) Then
						value.Tdata.Add(Me)
						Me._Tid = value.Tid
					Else
						Me._Tid = CType(Nothing,Integer)
					End If
					Me.SendPropertyChanged("Tests")
				End If
			End Set
		End Property
		
		Public Event PropertyChanging As Global.System.ComponentModel.PropertyChangingEventHandler Implements Global.System.ComponentModel.INotifyPropertyChanging.PropertyChanging
		
		Public Event PropertyChanged As Global.System.ComponentModel.PropertyChangedEventHandler Implements Global.System.ComponentModel.INotifyPropertyChanged.PropertyChanged
		
		Protected Overridable Sub SendPropertyChanging()
			If ((Me.PropertyChangingEvent Is Nothing)  _
						= false) Then
				RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
			End If
		End Sub
		
		Protected Overridable Sub SendPropertyChanged(ByVal propertyName As String)
			If ((Me.PropertyChangedEvent Is Nothing)  _
						= false) Then
				RaiseEvent PropertyChanged(Me, New Global.System.ComponentModel.PropertyChangedEventArgs(propertyName))
			End If
		End Sub
	End Class
	
	<Global.System.Data.Linq.Mapping.TableAttribute(Name:="dbo.tdatatypes")>  _
	Public Class Tdatatypes
		Implements Global.System.ComponentModel.INotifyPropertyChanging, Global.System.ComponentModel.INotifyPropertyChanged
		
		Private Shared emptyChangingEventArgs As Global.System.ComponentModel.PropertyChangingEventArgs = New Global.System.ComponentModel.PropertyChangingEventArgs(String.Empty)
		
		Private _Tdatatypeid As Integer
		
		Private _Ttypeid As Integer
		
		Private _Orderid As Integer
		
		Private _Desc1 As String
		
		Private _Desc2 As String
		
		Private _Category As String
		
		Private _Tdata As Global.System.Data.Linq.EntitySet(Of Tdata)
		
		Private _Ttypes As Global.System.Data.Linq.EntityRef(Of Ttypes)
		
		Public Sub New()
			MyBase.New
			Me._Tdata = New Global.System.Data.Linq.EntitySet(Of Tdata)(AddressOf Me.attach_Tdata, AddressOf Me.detach_Tdata)
			Me._Ttypes = CType(Nothing,Global.System.Data.Linq.EntityRef(Of Ttypes))
		End Sub
		
		<Global.System.Data.Linq.Mapping.ColumnAttribute(Name:="tdatatypeid", Storage:="_Tdatatypeid", AutoSync:=Global.System.Data.Linq.Mapping.AutoSync.OnInsert, DbType:="Int NOT NULL IDENTITY", IsPrimaryKey:=true, IsDbGenerated:=true)>  _
		Public Property Tdatatypeid() As Integer
			Get
				Return Me._Tdatatypeid
			End Get
			Set
				If ((Me._Tdatatypeid = value)  _
							= false) Then
					Me.SendPropertyChanging
					Me._Tdatatypeid = value
					Me.SendPropertyChanged("Tdatatypeid")
				End If
			End Set
		End Property
		
		<Global.System.Data.Linq.Mapping.ColumnAttribute(Name:="ttypeid", Storage:="_Ttypeid", DbType:="Int NOT NULL")>  _
		Public Property Ttypeid() As Integer
			Get
				Return Me._Ttypeid
			End Get
			Set
				If ((Me._Ttypeid = value)  _
							= false) Then
					Me.SendPropertyChanging
					Me._Ttypeid = value
					Me.SendPropertyChanged("Ttypeid")
				End If
			End Set
		End Property
		
		<Global.System.Data.Linq.Mapping.ColumnAttribute(Name:="orderid", Storage:="_Orderid", DbType:="Int NOT NULL")>  _
		Public Property Orderid() As Integer
			Get
				Return Me._Orderid
			End Get
			Set
				If ((Me._Orderid = value)  _
							= false) Then
					Me.SendPropertyChanging
					Me._Orderid = value
					Me.SendPropertyChanged("Orderid")
				End If
			End Set
		End Property
		
		<Global.System.Data.Linq.Mapping.ColumnAttribute(Name:="desc1", Storage:="_Desc1", DbType:="NVarChar(50)")>  _
		Public Property Desc1() As String
			Get
				Return Me._Desc1
			End Get
			Set
				If (String.Equals(Me._Desc1, value) = false) Then
					Me.SendPropertyChanging
					Me._Desc1 = value
					Me.SendPropertyChanged("Desc1")
				End If
			End Set
		End Property
		
		<Global.System.Data.Linq.Mapping.ColumnAttribute(Name:="desc2", Storage:="_Desc2", DbType:="NVarChar(50)")>  _
		Public Property Desc2() As String
			Get
				Return Me._Desc2
			End Get
			Set
				If (String.Equals(Me._Desc2, value) = false) Then
					Me.SendPropertyChanging
					Me._Desc2 = value
					Me.SendPropertyChanged("Desc2")
				End If
			End Set
		End Property
		
		<Global.System.Data.Linq.Mapping.ColumnAttribute(Name:="category", Storage:="_Category", DbType:="NVarChar(50)")>  _
		Public Property Category() As String
			Get
				Return Me._Category
			End Get
			Set
				If (String.Equals(Me._Category, value) = false) Then
					Me.SendPropertyChanging
					Me._Category = value
					Me.SendPropertyChanged("Category")
				End If
			End Set
		End Property
		
		<Global.System.Data.Linq.Mapping.AssociationAttribute(Name:="FK_tdata_tdatatypes", Storage:="_Tdata", ThisKey:="Tdatatypeid", OtherKey:="Tdatatypeid", DeleteRule:="CASCADE")>  _
		Public Property Tdata() As Global.System.Data.Linq.EntitySet(Of Tdata)
			Get
				Return Me._Tdata
			End Get
			Set
				Me._Tdata.Assign(value)
			End Set
		End Property
		
		<Global.System.Data.Linq.Mapping.AssociationAttribute(Name:="FK_tdatatypes_ttypes", Storage:="_Ttypes", ThisKey:="Ttypeid", OtherKey:="Ttypeid", IsForeignKey:=true, DeleteOnNull:=true)>  _
		Public Property Ttypes() As Ttypes
			Get
				Return Me._Ttypes.Entity
			End Get
			Set
				Dim previousValue As Ttypes = Me._Ttypes.Entity
				If ((Object.Equals(previousValue, value) = false)  _
							OrElse (Me._Ttypes.HasLoadedOrAssignedValue = false)) Then
					Me.SendPropertyChanging
					If ((previousValue Is Nothing)  _
								= false) Then
						Me._Ttypes.Entity = Nothing
						previousValue.Tdatatypes.Remove(Me)
					End If
					Me._Ttypes.Entity = value
					If ((value Is Nothing)  _
								= false) Then
						value.Tdatatypes.Add(Me)
						Me._Ttypeid = value.Ttypeid
					Else
						Me._Ttypeid = CType(Nothing,Integer)
					End If
					Me.SendPropertyChanged("Ttypes")
				End If
			End Set
		End Property
		
		Public Event PropertyChanging As Global.System.ComponentModel.PropertyChangingEventHandler Implements Global.System.ComponentModel.INotifyPropertyChanging.PropertyChanging
		
		Public Event PropertyChanged As Global.System.ComponentModel.PropertyChangedEventHandler Implements Global.System.ComponentModel.INotifyPropertyChanged.PropertyChanged
		
		Protected Overridable Sub SendPropertyChanging()
			If ((Me.PropertyChangingEvent Is Nothing)  _
						= false) Then
				RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
			End If
		End Sub
		
		Protected Overridable Sub SendPropertyChanged(ByVal propertyName As String)
			If ((Me.PropertyChangedEvent Is Nothing)  _
						= false) Then
				RaiseEvent PropertyChanged(Me, New Global.System.ComponentModel.PropertyChangedEventArgs(propertyName))
			End If
		End Sub
		
		Private Sub attach_Tdata(ByVal entity As Tdata)
			Me.SendPropertyChanging
			entity.Tdatatypes = Me
		End Sub
		
		Private Sub detach_Tdata(ByVal entity As Tdata)
			Me.SendPropertyChanging
			entity.Tdatatypes = Nothing
		End Sub
	End Class
	
	<Global.System.Data.Linq.Mapping.TableAttribute(Name:="dbo.tests")>  _
	Public Class Tests
		Implements Global.System.ComponentModel.INotifyPropertyChanging, Global.System.ComponentModel.INotifyPropertyChanged
		
		Private Shared emptyChangingEventArgs As Global.System.ComponentModel.PropertyChangingEventArgs = New Global.System.ComponentModel.PropertyChangingEventArgs(String.Empty)
		
		Private _Tid As Integer
		
		Private _Pid As Integer
		
		Private _Tdate As System.Nullable(Of Date)
		
		Private _Tdata As Global.System.Data.Linq.EntitySet(Of Tdata)
		
		Private _Pelates As Global.System.Data.Linq.EntityRef(Of Pelates)
		
		Public Sub New()
			MyBase.New
			Me._Tdata = New Global.System.Data.Linq.EntitySet(Of Tdata)(AddressOf Me.attach_Tdata, AddressOf Me.detach_Tdata)
			Me._Pelates = CType(Nothing,Global.System.Data.Linq.EntityRef(Of Pelates))
		End Sub
		
		<Global.System.Data.Linq.Mapping.ColumnAttribute(Name:="tid", Storage:="_Tid", AutoSync:=Global.System.Data.Linq.Mapping.AutoSync.OnInsert, DbType:="Int NOT NULL IDENTITY", IsPrimaryKey:=true, IsDbGenerated:=true)>  _
		Public Property Tid() As Integer
			Get
				Return Me._Tid
			End Get
			Set
				If ((Me._Tid = value)  _
							= false) Then
					Me.SendPropertyChanging
					Me._Tid = value
					Me.SendPropertyChanged("Tid")
				End If
			End Set
		End Property
		
		<Global.System.Data.Linq.Mapping.ColumnAttribute(Name:="pid", Storage:="_Pid", DbType:="Int NOT NULL")>  _
		Public Property Pid() As Integer
			Get
				Return Me._Pid
			End Get
			Set
				If ((Me._Pid = value)  _
							= false) Then
					Me.SendPropertyChanging
					Me._Pid = value
					Me.SendPropertyChanged("Pid")
				End If
			End Set
		End Property
		
		<Global.System.Data.Linq.Mapping.ColumnAttribute(Name:="tdate", Storage:="_Tdate", DbType:="DateTime2(2)")>  _
		Public Property Tdate() As System.Nullable(Of Date)
			Get
				Return Me._Tdate
			End Get
			Set
				If (Me._Tdate.Equals(value) = false) Then
					Me.SendPropertyChanging
					Me._Tdate = value
					Me.SendPropertyChanged("Tdate")
				End If
			End Set
		End Property
		
		<Global.System.Data.Linq.Mapping.AssociationAttribute(Name:="FK_tdata_tests", Storage:="_Tdata", ThisKey:="Tid", OtherKey:="Tid", DeleteRule:="CASCADE")>  _
		Public Property Tdata() As Global.System.Data.Linq.EntitySet(Of Tdata)
			Get
				Return Me._Tdata
			End Get
			Set
				Me._Tdata.Assign(value)
			End Set
		End Property
		
		<Global.System.Data.Linq.Mapping.AssociationAttribute(Name:="FK_tests_Pelates", Storage:="_Pelates", ThisKey:="Pid", OtherKey:="Pid", IsForeignKey:=true, DeleteOnNull:=true)>  _
		Public Property Pelates() As Pelates
			Get
				Return Me._Pelates.Entity
			End Get
			Set
				Dim previousValue As Pelates = Me._Pelates.Entity
				If ((Object.Equals(previousValue, value) = false)  _
							OrElse (Me._Pelates.HasLoadedOrAssignedValue = false)) Then
					Me.SendPropertyChanging
					If ((previousValue Is Nothing)  _
								= false) Then
						Me._Pelates.Entity = Nothing
						previousValue.Tests.Remove(Me)
					End If
					Me._Pelates.Entity = value
					If ((value Is Nothing)  _
								= false) Then
						value.Tests.Add(Me)
						Me._Pid = value.Pid
					Else
						Me._Pid = CType(Nothing,Integer)
					End If
					Me.SendPropertyChanged("Pelates")
				End If
			End Set
		End Property
		
		Public Event PropertyChanging As Global.System.ComponentModel.PropertyChangingEventHandler Implements Global.System.ComponentModel.INotifyPropertyChanging.PropertyChanging
		
		Public Event PropertyChanged As Global.System.ComponentModel.PropertyChangedEventHandler Implements Global.System.ComponentModel.INotifyPropertyChanged.PropertyChanged
		
		Protected Overridable Sub SendPropertyChanging()
			If ((Me.PropertyChangingEvent Is Nothing)  _
						= false) Then
				RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
			End If
		End Sub
		
		Protected Overridable Sub SendPropertyChanged(ByVal propertyName As String)
			If ((Me.PropertyChangedEvent Is Nothing)  _
						= false) Then
				RaiseEvent PropertyChanged(Me, New Global.System.ComponentModel.PropertyChangedEventArgs(propertyName))
			End If
		End Sub
		
		Private Sub attach_Tdata(ByVal entity As Tdata)
			Me.SendPropertyChanging
			entity.Tests = Me
		End Sub
		
		Private Sub detach_Tdata(ByVal entity As Tdata)
			Me.SendPropertyChanging
			entity.Tests = Nothing
		End Sub
	End Class
	
	<Global.System.Data.Linq.Mapping.TableAttribute(Name:="dbo.ttypes")>  _
	Public Class Ttypes
		Implements Global.System.ComponentModel.INotifyPropertyChanging, Global.System.ComponentModel.INotifyPropertyChanged
		
		Private Shared emptyChangingEventArgs As Global.System.ComponentModel.PropertyChangingEventArgs = New Global.System.ComponentModel.PropertyChangingEventArgs(String.Empty)
		
		Private _Ttypeid As Integer
		
		Private _Description As String
		
		Private _Tdatatypes As Global.System.Data.Linq.EntitySet(Of Tdatatypes)
		
		Public Sub New()
			MyBase.New
			Me._Tdatatypes = New Global.System.Data.Linq.EntitySet(Of Tdatatypes)(AddressOf Me.attach_Tdatatypes, AddressOf Me.detach_Tdatatypes)
		End Sub
		
		<Global.System.Data.Linq.Mapping.ColumnAttribute(Name:="ttypeid", Storage:="_Ttypeid", AutoSync:=Global.System.Data.Linq.Mapping.AutoSync.OnInsert, DbType:="Int NOT NULL IDENTITY", IsPrimaryKey:=true, IsDbGenerated:=true)>  _
		Public Property Ttypeid() As Integer
			Get
				Return Me._Ttypeid
			End Get
			Set
				If ((Me._Ttypeid = value)  _
							= false) Then
					Me.SendPropertyChanging
					Me._Ttypeid = value
					Me.SendPropertyChanged("Ttypeid")
				End If
			End Set
		End Property
		
		<Global.System.Data.Linq.Mapping.ColumnAttribute(Name:="description", Storage:="_Description", DbType:="NVarChar(100) NOT NULL", CanBeNull:=false)>  _
		Public Property Description() As String
			Get
				Return Me._Description
			End Get
			Set
				If (String.Equals(Me._Description, value) = false) Then
					Me.SendPropertyChanging
					Me._Description = value
					Me.SendPropertyChanged("Description")
				End If
			End Set
		End Property
		
		<Global.System.Data.Linq.Mapping.AssociationAttribute(Name:="FK_tdatatypes_ttypes", Storage:="_Tdatatypes", ThisKey:="Ttypeid", OtherKey:="Ttypeid", DeleteRule:="CASCADE")>  _
		Public Property Tdatatypes() As Global.System.Data.Linq.EntitySet(Of Tdatatypes)
			Get
				Return Me._Tdatatypes
			End Get
			Set
				Me._Tdatatypes.Assign(value)
			End Set
		End Property
		
		Public Event PropertyChanging As Global.System.ComponentModel.PropertyChangingEventHandler Implements Global.System.ComponentModel.INotifyPropertyChanging.PropertyChanging
		
		Public Event PropertyChanged As Global.System.ComponentModel.PropertyChangedEventHandler Implements Global.System.ComponentModel.INotifyPropertyChanged.PropertyChanged
		
		Protected Overridable Sub SendPropertyChanging()
			If ((Me.PropertyChangingEvent Is Nothing)  _
						= false) Then
				RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
			End If
		End Sub
		
		Protected Overridable Sub SendPropertyChanged(ByVal propertyName As String)
			If ((Me.PropertyChangedEvent Is Nothing)  _
						= false) Then
				RaiseEvent PropertyChanged(Me, New Global.System.ComponentModel.PropertyChangedEventArgs(propertyName))
			End If
		End Sub
		
		Private Sub attach_Tdatatypes(ByVal entity As Tdatatypes)
			Me.SendPropertyChanging
			entity.Ttypes = Me
		End Sub
		
		Private Sub detach_Tdatatypes(ByVal entity As Tdatatypes)
			Me.SendPropertyChanging
			entity.Ttypes = Nothing
		End Sub
	End Class
	
End Namespace
