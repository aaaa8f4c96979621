Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.Data.Linq
Imports System.Data.Linq.Mapping
Imports System.Linq.Expressions


Namespace AllergyDB
<Global.System.Data.Linq.Mapping.TableAttribute(Name:="dbo.visits")>  _
Public Class Visits
    Implements System.ComponentModel.INotifyPropertyChanging, System.ComponentModel.INotifyPropertyChanged
    
    Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)
    
    Private _Vid As Integer
    
    Private _Pid As Integer
    
    Private _Vdate As System.Nullable(Of Date)
    
    Private _Notes As String
    
    Private _Treatment As String
    
    Private _Duration As System.Nullable(Of Integer)
    
    Private _Pelates As EntityRef(Of Pelates)
    
    Public Sub New()
        MyBase.New
        Me._Pelates = CType(Nothing,EntityRef(Of Pelates))
    End Sub
    
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Name:="vid", Storage:="_Vid", AutoSync:=AutoSync.OnInsert, DbType:="Int NOT NULL IDENTITY", IsPrimaryKey:=true, IsDbGenerated:=true)>  _
    Public Property Vid() As Integer
        Get
            Return Me._Vid
        End Get
        Set
            If ((Me._Vid = value)  _
                        = false) Then
                Me.SendPropertyChanging
                Me._Vid = value
                Me.SendPropertyChanged("Vid")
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
    
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Name:="vdate", Storage:="_Vdate", DbType:="DateTime2(0)")>  _
    Public Property Vdate() As System.Nullable(Of Date)
        Get
            Return Me._Vdate
        End Get
        Set
            If (Me._Vdate.Equals(value) = false) Then
                Me.SendPropertyChanging
                Me._Vdate = value
                Me.SendPropertyChanged("Vdate")
            End If
        End Set
    End Property
    
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Name:="notes", Storage:="_Notes", DbType:="NVarChar(700)")>  _
    Public Property Notes() As String
        Get
            Return Me._Notes
        End Get
        Set
            If (String.Equals(Me._Notes, value) = false) Then
                Me.SendPropertyChanging
                Me._Notes = value
                Me.SendPropertyChanged("Notes")
            End If
        End Set
    End Property
    
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Name:="treatment", Storage:="_Treatment", DbType:="NVarChar(500)")>  _
    Public Property Treatment() As String
        Get
            Return Me._Treatment
        End Get
        Set
            If (String.Equals(Me._Treatment, value) = false) Then
                Me.SendPropertyChanging
                Me._Treatment = value
                Me.SendPropertyChanged("Treatment")
            End If
        End Set
    End Property
    
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Name:="duration", Storage:="_Duration", DbType:="Int")>  _
    Public Property Duration() As System.Nullable(Of Integer)
        Get
            Return Me._Duration
        End Get
        Set
            If (Me._Duration.Equals(value) = false) Then
                Me.SendPropertyChanging
                Me._Duration = value
                Me.SendPropertyChanged("Duration")
            End If
        End Set
    End Property
    
    <Global.System.Data.Linq.Mapping.AssociationAttribute(Name:="FK_visits_Pelates", Storage:="_Pelates", ThisKey:="Pid", OtherKey:="Pid", IsForeignKey:=true, DeleteOnNull:=true)>  _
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
                    previousValue.Visits.Remove(Me)
                End If
                Me._Pelates.Entity = value
                If ((value Is Nothing)  _
                            = false) Then
                    value.Visits.Add(Me)
                    Me._Pid = value.Pid
                Else
                    Me._Pid = CType(Nothing,Integer)
                End If
                Me.SendPropertyChanged("Pelates")
            End If
        End Set
    End Property
    
    Public Event PropertyChanging As PropertyChangingEventHandler Implements INotifyPropertyChanging.PropertyChanging
    
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    
    Protected Overridable Sub SendPropertyChanging()
        If (Not (Me.PropertyChangingEvent) Is Nothing) Then
            RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
        End If
    End Sub
    
    Protected Overridable Sub SendPropertyChanged(ByVal propertyName As [String])
        If (Not (Me.PropertyChangedEvent) Is Nothing) Then
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End If
    End Sub
End Class

Public Class Sp_helpdiagramdefinitionResult
    
    Private _Version As System.Nullable(Of Integer)
    
    Private _Definition As Global.System.Data.Linq.Binary
    
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Name:="version", Storage:="_Version", DbType:="Int")>  _
    Public Property Version() As System.Nullable(Of Integer)
        Get
            Return Me._Version
        End Get
        Set
            If (Me._Version.Equals(value) = false) Then
                Me._Version = value
            End If
        End Set
    End Property
    
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Name:="definition", Storage:="_Definition", DbType:="VarBinary(MAX)", CanBeNull:=true)>  _
    Public Property Definition() As Global.System.Data.Linq.Binary
        Get
            Return Me._Definition
        End Get
        Set
            If (Object.Equals(Me._Definition, value) = false) Then
                Me._Definition = value
            End If
        End Set
    End Property
End Class

Public Class Sp_helpdiagramsResult
    Private _Database As String
    
    Private _Name As String
    
    Private _ID As System.Nullable(Of Integer)
    
    Private _Owner As String
    
    Private _OwnerID As System.Nullable(Of Integer)
    
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_Database", DbType:="NVarChar(128)")>  _
    Public Property [Database]() As String
        Get
            Return Me._Database
        End Get
        Set
            If (String.Equals(Me._Database, value) = false) Then
                Me._Database = value
            End If
        End Set
    End Property
    
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_Name", DbType:="NVarChar(128)")>  _
    Public Property Name() As String
        Get
            Return Me._Name
        End Get
        Set
            If (String.Equals(Me._Name, value) = false) Then
                Me._Name = value
            End If
        End Set
    End Property
    
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_ID", DbType:="Int")>  _
    Public Property ID() As System.Nullable(Of Integer)
        Get
            Return Me._ID
        End Get
        Set
            If (Me._ID.Equals(value) = false) Then
                Me._ID = value
            End If
        End Set
    End Property
    
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_Owner", DbType:="NVarChar(128)")>  _
    Public Property Owner() As String
        Get
            Return Me._Owner
        End Get
        Set
            If (String.Equals(Me._Owner, value) = false) Then
                Me._Owner = value
            End If
        End Set
    End Property
    
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_OwnerID", DbType:="Int")>  _
    Public Property OwnerID() As System.Nullable(Of Integer)
        Get
            Return Me._OwnerID
        End Get
        Set
            If (Me._OwnerID.Equals(value) = false) Then
                Me._OwnerID = value
            End If
        End Set
    End Property
End Class

End Namespace

Public Class AllergyDBContext
    Inherits System.Data.Linq.DataContext
    
    Public Pelates As System.Data.Linq.Table(Of AllergyDB.Pelates)
    
    Public Visits As System.Data.Linq.Table(Of AllergyDB.Visits)
    
    Public tests As System.Data.Linq.Table(Of AllergyDB.Tests)
    
    Public ttypes As System.Data.Linq.Table(Of AllergyDB.Ttypes)
    
    Public tdatatypes As System.Data.Linq.Table(Of AllergyDB.Tdatatypes)
    
    Public tdata As System.Data.Linq.Table(Of AllergyDB.Tdata)
    
    Public settings As System.Data.Linq.Table(Of AllergyDB.Settings)
    
    Public Sub New(ByVal connstr As String)
        MyBase.New(connstr)
    End Sub
    
    Public Sub New(ByVal connection As System.Data.IDbConnection)
        MyBase.New(connection)
    End Sub
End Class
