Imports System.Data.Linq
Imports System.Data.Linq.Mapping
Imports System.Linq.Expressions
Imports System.ComponentModel


''' <summary>
''' Context for the "Detail" database; every table below is mapped through attributes on the entity
''' classes.
''' </summary>
<DatabaseAttribute(Name:="Detail")>  _
Public Class dcCaisseDataContext
	Inherits System.Data.Linq.DataContext
	
	''' <summary>
	''' Shared so the attribute mapping is read once and reused by every context instance.
	''' </summary>
	Private Shared mappingSource As System.Data.Linq.Mapping.MappingSource = New System.Data.Linq.Mapping.AttributeMappingSource
	
	Public Sub New()
		' Uses the connection string from application settings; callers that need another server
		' pass their own string.
		MyBase.New(My.MySettings.Default.DetailConnectionString, mappingSource)
	End Sub
	
	''' <summary>
	''' Takes a connection string directly; like the parameterless constructor, it reuses the shared
	''' attribute mapping, so the mapping is not read again.
	''' </summary>
	Public Sub New(connection As String)
		MyBase.New(connection, mappingSource)
	End Sub
	
	''' <summary>
	''' Wraps a connection object the caller already created or configured, with the same shared
	''' mapping.
	''' </summary>
	Public Sub New(connection As System.Data.IDbConnection)
		MyBase.New(connection, mappingSource)
	End Sub
	
	''' <summary>
	''' The two-argument forms let a caller supply a different MappingSource in place of the
	''' attribute one; the parameter hides the shared field, so the caller's value is the one passed
	''' to the base constructor.
	''' </summary>
	Public Sub New(connection As String, mappingSource As System.Data.Linq.Mapping.MappingSource)
		MyBase.New(connection, mappingSource)
	End Sub
	
	''' <summary>
	''' Same as the previous constructor, but over an existing connection object.
	''' </summary>
	Public Sub New(connection As System.Data.IDbConnection, mappingSource As System.Data.Linq.Mapping.MappingSource)
		MyBase.New(connection, mappingSource)
	End Sub
	
	''' <summary>
	''' GetTable returns the context's table for the entity type; queries on it are translated to
	''' SQL against dbo.Caisse, and new rows are added with InsertOnSubmit and written by
	''' SubmitChanges.
	''' </summary>
	Public ReadOnly Property Caisses() As System.Data.Linq.Table(Of Caisse)
		Get
			Return Me.GetTable(Of Caisse)
		End Get
	End Property
	
	''' <summary>
	''' Tickets can be queried here directly, or reached through a Caisse's Tickets set, which holds
	''' the rows whose idCaisse equals that Caisse's id.
	''' </summary>
	Public ReadOnly Property Tickets() As System.Data.Linq.Table(Of Ticket)
		Get
			Return Me.GetTable(Of Ticket)
		End Get
	End Property
	
	''' <summary>
	''' A line holds its ticket only as the integer idTicket, so the lines of a ticket are found by
	''' filtering this table on that key.
	''' </summary>
	Public ReadOnly Property TicketLignes() As System.Data.Linq.Table(Of TicketLigne)
		Get
			Return Me.GetTable(Of TicketLigne)
		End Get
	End Property
	
	''' <summary>
	''' Payments are likewise found by filtering this table on idTicket.
	''' </summary>
	Public ReadOnly Property TicketReglements() As System.Data.Linq.Table(Of TicketReglement)
		Get
			Return Me.GetTable(Of TicketReglement)
		End Get
	End Property
	
	''' <summary>
	''' TicketLigne.Article resolves its idArticle against the id of this table.
	''' </summary>
	Public ReadOnly Property Articles() As System.Data.Linq.Table(Of Article)
		Get
			Return Me.GetTable(Of Article)
		End Get
	End Property
End Class

''' <summary>
''' One register session for one day in dbo.Caisse. Its tickets are linked through Ticket.idCaisse.
''' </summary>
<TableAttribute(Name:="dbo.Caisse")>  _
Public Class Caisse
    Implements System.ComponentModel.INotifyPropertyChanging, System.ComponentModel.INotifyPropertyChanged
	
	''' <summary>
	''' One shared instance with an empty property name is sent for every PropertyChanging, so
	''' listeners cannot tell which property is about to change.
	''' </summary>
	Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)
	
	''' <summary>
	''' Primary key; it stays 0 on a new object until the insert copies the generated value back.
	''' </summary>
	Private _id As Integer
	
	''' <summary>
	''' Plain integer column; no association object is mapped for it, so nothing in this class
	''' checks the value.
	''' </summary>
	Private _idMag As Integer
	
	Private _date As Date
	
	Private _fondCaisse As Decimal
	
	Private _closed As Boolean
	
	''' <summary>
	''' Nothing here is stored as a NULL column.
	''' </summary>
	Private _closedTime As Nullable(Of Date)
	
	Private _commentaire As String
	
	''' <summary>
	''' Created once in the constructor and kept for the object's lifetime; the Tickets setter never
	''' swaps it for another set.
	''' </summary>
	Private _Tickets As EntitySet(Of Ticket)
	
	Public Sub New()
		MyBase.New
		' The two callbacks run whenever a ticket is added to or removed from the set, whether by
		' user code or from Ticket.Caisse, and they keep each ticket's Caisse reference pointing
		' back here.
		Me._Tickets = New EntitySet(Of Ticket)(AddressOf Me.attach_Tickets, AddressOf Me.detach_Tickets)
	End Sub
	
	''' <summary>
	''' The database assigns id on insert, and AutoSync copies the generated value back into the
	''' object.
	''' </summary>
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_id", AutoSync:=AutoSync.OnInsert, DbType:="Int NOT NULL IDENTITY", IsPrimaryKey:=true, IsDbGenerated:=true)>  _
	Public Property id() As Integer
		Get
			Return Me._id
		End Get
		Set
			' Events are raised only when the value really differs, so assigning the same value
			' does not mark the entity as modified.
			If ((Me._id = value)  _
						= false) Then
				' The change notice is raised before the field is written, so a listening
				' DataContext can record the original values first; raising it after the
				' assignment would leave the old value out of the change record.
				Me.SendPropertyChanging
				Me._id = value
				Me.SendPropertyChanged("id")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_idMag", DbType:="Int NOT NULL")>  _
	Public Property idMag() As Integer
		Get
			Return Me._idMag
		End Get
		Set
			If ((Me._idMag = value)  _
						= false) Then
				Me.SendPropertyChanging
				Me._idMag = value
				Me.SendPropertyChanged("idMag")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Name:="date", Storage:="_date", DbType:="DateTime NOT NULL")>  _
	Public Property [date]() As Date
		Get
			Return Me._date
		End Get
		Set
			If ((Me._date = value)  _
						= false) Then
				Me.SendPropertyChanging
				Me._date = value
				Me.SendPropertyChanged("date")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_fondCaisse", DbType:="Decimal(19,2) NOT NULL")>  _
	Public Property fondCaisse() As Decimal
		Get
			Return Me._fondCaisse
		End Get
		Set
			If ((Me._fondCaisse = value)  _
						= false) Then
				Me.SendPropertyChanging
				Me._fondCaisse = value
				Me.SendPropertyChanged("fondCaisse")
			End If
		End Set
	End Property
	
	''' <summary>
	''' closed and closedTime are separate columns; this class never sets one from the other.
	''' </summary>
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_closed", DbType:="Bit NOT NULL")>  _
	Public Property closed() As Boolean
		Get
			Return Me._closed
		End Get
		Set
			If ((Me._closed = value)  _
						= false) Then
				Me.SendPropertyChanging
				Me._closed = value
				Me.SendPropertyChanged("closed")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_closedTime", DbType:="DateTime")>  _
	Public Property closedTime() As Nullable(Of Date)
		Get
			Return Me._closedTime
		End Get
		Set
			' Nullable Equals treats two Nothing values as equal and detects a change between
			' Nothing and a date.
			If (Me._closedTime.Equals(value) = false) Then
				Me.SendPropertyChanging
				Me._closedTime = value
				Me.SendPropertyChanged("closedTime")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_commentaire", DbType:="VarChar(250)")>  _
	Public Property commentaire() As String
		Get
			Return Me._commentaire
		End Get
		Set
			' The shared String.Equals accepts Nothing on either side without throwing.
			If (String.Equals(Me._commentaire, value) = false) Then
				Me.SendPropertyChanging
				Me._commentaire = value
				Me.SendPropertyChanged("commentaire")
			End If
		End Set
	End Property
	
	''' <summary>
	''' Caisse.id matches Ticket.idCaisse.
	''' </summary>
	<Global.System.Data.Linq.Mapping.AssociationAttribute(Name:="Caisse_Ticket", Storage:="_Tickets", ThisKey:="id", OtherKey:="idCaisse")>  _
	Public Property Tickets() As EntitySet(Of Ticket)
		Get
			Return Me._Tickets
		End Get
		Set
			' Assign replaces the contents of the existing set rather than the set itself, so the
			' attach and detach callbacks stay wired.
			Me._Tickets.Assign(value)
		End Set
	End Property
	
	''' <summary>
	''' A DataContext that tracks this entity attaches handlers to these events; with no handlers
	''' attached, the Send methods below raise nothing.
	''' </summary>
	Public Event PropertyChanging As PropertyChangingEventHandler Implements System.ComponentModel.INotifyPropertyChanging.PropertyChanging
	
	Public Event PropertyChanged As PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
	
	Protected Overridable Sub SendPropertyChanging()
		' PropertyChangingEvent is the delegate field that VB declares behind the event; it is
		' Nothing while no handler is attached.
		If (Not (Me.PropertyChangingEvent) Is Nothing) Then
			' Because the shared args carry String.Empty, a handler learns only that the object is
			' about to change, not which member.
			RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
		End If
	End Sub
	
	Protected Overridable Sub SendPropertyChanged(ByVal propertyName As String)
		If (Not (Me.PropertyChangedEvent) Is Nothing) Then
			' A new args object is built for each call, carrying the name passed in by the setter,
			' which matches the property name.
			RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
		End If
	End Sub
	
	''' <summary>
	''' Keeps both sides of the association in step: adding a ticket to the set points its Caisse
	''' back at this register.
	''' </summary>
	Private Sub attach_Tickets(ByVal entity As Ticket)
		' The register raises its own change notice too, so it is recorded as touched before the
		' ticket is relinked.
		Me.SendPropertyChanging
		' When the add came from Ticket.Caisse, that reference already holds this register, so the
		' assignment is a no-op and does not loop back into the set.
		entity.Caisse = Me
	End Sub
	
	''' <summary>
	''' Removing a ticket from the set clears its back-reference.
	''' </summary>
	Private Sub detach_Tickets(ByVal entity As Ticket)
		Me.SendPropertyChanging
		' When the removal came from Ticket.Caisse, the reference is already Nothing and this
		' assignment changes nothing; a direct Remove instead runs the full setter, which resets
		' the ticket's idCaisse to 0.
		entity.Caisse = Nothing
	End Sub
End Class

''' <summary>
''' One ticket of a register session in dbo.Ticket; its lines and payments are linked through idTicket.
''' </summary>
<TableAttribute(Name:="dbo.Ticket")>  _
Public Class Ticket
    Implements System.ComponentModel.INotifyPropertyChanging, System.ComponentModel.INotifyPropertyChanged
	
	Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)
	
	Private _id As Integer
	
	Private _idCaisse As Integer
	
	Private _heure As Date
	
	Private _Caisse As EntityRef(Of Caisse)
	
	Public Sub New()
		MyBase.New
		' EntityRef is a structure, and this is its default value: an empty reference whose
		' HasLoadedOrAssignedValue stays False until an entity is loaded or assigned.
		Me._Caisse = CType(Nothing, EntityRef(Of Caisse))
	End Sub
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_id", AutoSync:=AutoSync.OnInsert, DbType:="Int NOT NULL IDENTITY", IsPrimaryKey:=true, IsDbGenerated:=true)>  _
	Public Property id() As Integer
		Get
			Return Me._id
		End Get
		Set
			If ((Me._id = value)  _
						= false) Then
				Me.SendPropertyChanging
				Me._id = value
				Me.SendPropertyChanged("id")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_idCaisse", DbType:="Int NOT NULL")>  _
	Public Property idCaisse() As Integer
		Get
			Return Me._idCaisse
		End Get
		Set
			If ((Me._idCaisse = value)  _
						= false) Then
				' Once a Caisse object is loaded or assigned, the key can no longer be set here;
				' change it through the Caisse property instead, which keeps the key and the
				' object in step.
				If Me._Caisse.HasLoadedOrAssignedValue Then
					Throw New System.Data.Linq.ForeignKeyReferenceAlreadyHasValueException()
				End If
				Me.SendPropertyChanging
				Me._idCaisse = value
				Me.SendPropertyChanged("idCaisse")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_heure", DbType:="DateTime NOT NULL")>  _
	Public Property heure() As Date
		Get
			Return Me._heure
		End Get
		Set
			If ((Me._heure = value)  _
						= false) Then
				Me.SendPropertyChanging
				Me._heure = value
				Me.SendPropertyChanged("heure")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.AssociationAttribute(Name:="Caisse_Ticket", Storage:="_Caisse", ThisKey:="idCaisse", OtherKey:="id", IsForeignKey:=true)>  _
	Public Property Caisse() As Caisse
		Get
			Return Me._Caisse.Entity
		End Get
		Set
			Dim previousValue As Caisse = Me._Caisse.Entity
			' The body also runs when the value equals the current entity but the reference was
			' never loaded or assigned, so even a first assignment of Nothing marks the reference
			' as assigned and writes the key.
			If ((Object.Equals(previousValue, value) = false)  _
						OrElse (Me._Caisse.HasLoadedOrAssignedValue = false)) Then
				Me.SendPropertyChanging
				If ((previousValue Is Nothing)  _
							= false) Then
					' The old entity is cleared before Remove because Remove calls back into this
					' setter through detach_Tickets; that inner call finds Nothing already stored
					' on an assigned reference and returns at once.
					Me._Caisse.Entity = Nothing
					previousValue.Tickets.Remove(Me)
				End If
				Me._Caisse.Entity = value
				If ((value Is Nothing)  _
							= false) Then
					' Add calls attach_Tickets, which assigns this same value back through the
					' setter; since the value is already stored, that call does nothing more.
					value.Tickets.Add(Me)
					' The key is copied at assignment time: a register with id 7 gives idCaisse 7,
					' while a register not yet inserted gives whatever id it holds at that moment.
					Me._idCaisse = value.id
				Else
					' Clearing the register resets the key to 0, the Integer default, since the
					' column is NOT NULL.
					Me._idCaisse = CType(Nothing, Integer)
				End If
				Me.SendPropertyChanged("Caisse")
			End If
		End Set
	End Property
	
	Public Event PropertyChanging As PropertyChangingEventHandler Implements System.ComponentModel.INotifyPropertyChanging.PropertyChanging
	
	Public Event PropertyChanged As PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
	
	Protected Overridable Sub SendPropertyChanging()
		If (Not (Me.PropertyChangingEvent) Is Nothing) Then
			RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
		End If
	End Sub
	
	Protected Overridable Sub SendPropertyChanged(ByVal propertyName As String)
		If (Not (Me.PropertyChangedEvent) Is Nothing) Then
			RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
		End If
	End Sub
End Class

''' <summary>
''' One line of a ticket in dbo.TicketLigne. A line whose idArticle matches no article is a register discount.
''' </summary>
<TableAttribute(Name:="dbo.TicketLigne")>  _
Public Class TicketLigne
    Implements System.ComponentModel.INotifyPropertyChanging, System.ComponentModel.INotifyPropertyChanged
	
	Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)
	
	Private _id As Integer
	
	Private _idTicket As Integer
	
	''' <summary>
	''' Nullable, so a line may refer to no article at all; Nothing is stored as NULL.
	''' </summary>
	Private _idArticle As Nullable(Of Integer)
	
	Private _quantite As Integer
	
	Private _pVente As Decimal
	
	''' <summary>
	''' Nullable discount amount, with the same Decimal(19,2) column type as the price.
	''' </summary>
	Private _remise As Nullable(Of Decimal)
	
	Private _Article As EntityRef(Of Article)
	
	Public Sub New()
		MyBase.New
		Me._Article = CType(Nothing, EntityRef(Of Article))
	End Sub
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_id", AutoSync:=AutoSync.OnInsert, DbType:="Int NOT NULL IDENTITY", IsPrimaryKey:=true, IsDbGenerated:=true)>  _
	Public Property id() As Integer
		Get
			Return Me._id
		End Get
		Set
			If ((Me._id = value)  _
						= false) Then
				Me.SendPropertyChanging
				Me._id = value
				Me.SendPropertyChanged("id")
			End If
		End Set
	End Property
	
	''' <summary>
	''' Only a plain key; no association object guards it, so unlike idArticle it can be changed at
	''' any time.
	''' </summary>
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_idTicket", DbType:="Int NOT NULL")>  _
	Public Property idTicket() As Integer
		Get
			Return Me._idTicket
		End Get
		Set
			If ((Me._idTicket = value)  _
						= false) Then
				Me.SendPropertyChanging
				Me._idTicket = value
				Me.SendPropertyChanged("idTicket")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_idArticle", DbType:="Int")>  _
	Public Property idArticle() As Nullable(Of Integer)
		Get
			Return Me._idArticle
		End Get
		Set
			' Nullable Equals also detects a change from, say, 5 to Nothing; the guard below then
			' works as it does in Ticket.idCaisse, so once an Article object is loaded or
			' assigned, the key changes only through the Article property.
			If (Me._idArticle.Equals(value) = false) Then
				If Me._Article.HasLoadedOrAssignedValue Then
					Throw New System.Data.Linq.ForeignKeyReferenceAlreadyHasValueException()
				End If
				Me.SendPropertyChanging
				Me._idArticle = value
				Me.SendPropertyChanged("idArticle")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_quantite", DbType:="Int NOT NULL")>  _
	Public Property quantite() As Integer
		Get
			Return Me._quantite
		End Get
		Set
			If ((Me._quantite = value)  _
						= false) Then
				Me.SendPropertyChanging
				Me._quantite = value
				Me.SendPropertyChanged("quantite")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_pVente", DbType:="Decimal(19,2) NOT NULL")>  _
	Public Property pVente() As Decimal
		Get
			Return Me._pVente
		End Get
		Set
			If ((Me._pVente = value)  _
						= false) Then
				Me.SendPropertyChanging
				Me._pVente = value
				Me.SendPropertyChanged("pVente")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_remise", DbType:="Decimal(19,2)")>  _
	Public Property remise() As Nullable(Of Decimal)
		Get
			Return Me._remise
		End Get
		Set
			If (Me._remise.Equals(value) = false) Then
				Me.SendPropertyChanging
				Me._remise = value
				Me.SendPropertyChanged("remise")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.AssociationAttribute(Name:="Article_TicketLigne", Storage:="_Article", ThisKey:="idArticle", OtherKey:="id", IsForeignKey:=true)>  _
	Public Property Article() As Article
		Get
			Return Me._Article.Entity
		End Get
		Set
			' Article keeps no collection of lines, so unlike Ticket.Caisse only this side of the
			' link is updated, and no callback re-enters the setter.
			Dim previousValue As Article = Me._Article.Entity
			If ((Object.Equals(previousValue, value) = false)  _
						OrElse (Me._Article.HasLoadedOrAssignedValue = false)) Then
				Me.SendPropertyChanging
				If ((previousValue Is Nothing)  _
							= false) Then
					Me._Article.Entity = Nothing
				End If
				Me._Article.Entity = value
				If ((value Is Nothing)  _
							= false) Then
					' The field is written directly, which bypasses the guard in the idArticle
					' setter.
					Me._idArticle = value.id
				Else
					' Clearing the article stores Nothing in the key, a NULL column, rather than 0
					' as Ticket does for its NOT NULL key; a line with article id 12 goes from 12
					' to Nothing.
					Me._idArticle = CType(Nothing, Nullable(Of Integer))
				End If
				Me.SendPropertyChanged("Article")
			End If
		End Set
	End Property
	
	Public Event PropertyChanging As PropertyChangingEventHandler Implements System.ComponentModel.INotifyPropertyChanging.PropertyChanging
	
	Public Event PropertyChanged As PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
	
	Protected Overridable Sub SendPropertyChanging()
		If (Not (Me.PropertyChangingEvent) Is Nothing) Then
			RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
		End If
	End Sub
	
	Protected Overridable Sub SendPropertyChanged(ByVal propertyName As String)
		If (Not (Me.PropertyChangedEvent) Is Nothing) Then
			RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
		End If
	End Sub
End Class

''' <summary>
''' One payment of a ticket in dbo.TicketReglement.
''' </summary>
<TableAttribute(Name:="dbo.TicketReglement")>  _
Public Class TicketReglement
    Implements System.ComponentModel.INotifyPropertyChanging, System.ComponentModel.INotifyPropertyChanged
	
	Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)
	
	Private _id As Integer
	
	''' <summary>
	''' Only this integer ties a payment to its ticket; no association is mapped, so nothing in this
	''' class checks the ticket before SubmitChanges.
	''' </summary>
	Private _idTicket As Integer
	
	Private _montant As Decimal
	
	Public Sub New()
		MyBase.New
	End Sub
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_id", AutoSync:=AutoSync.OnInsert, DbType:="Int NOT NULL IDENTITY", IsPrimaryKey:=true, IsDbGenerated:=true)>  _
	Public Property id() As Integer
		Get
			Return Me._id
		End Get
		Set
			If ((Me._id = value)  _
						= false) Then
				Me.SendPropertyChanging
				Me._id = value
				Me.SendPropertyChanged("id")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_idTicket", DbType:="Int NOT NULL")>  _
	Public Property idTicket() As Integer
		Get
			Return Me._idTicket
		End Get
		Set
			If ((Me._idTicket = value)  _
						= false) Then
				Me.SendPropertyChanging
				Me._idTicket = value
				Me.SendPropertyChanged("idTicket")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_montant", DbType:="Decimal(19,2) NOT NULL")>  _
	Public Property montant() As Decimal
		Get
			Return Me._montant
		End Get
		Set
			' Decimal equality ignores trailing zeros, so setting 10.50 over 10.5 counts as equal
			' and raises no events.
			If ((Me._montant = value)  _
						= false) Then
				Me.SendPropertyChanging
				Me._montant = value
				Me.SendPropertyChanged("montant")
			End If
		End Set
	End Property
	
	Public Event PropertyChanging As PropertyChangingEventHandler Implements System.ComponentModel.INotifyPropertyChanging.PropertyChanging
	
	Public Event PropertyChanged As PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
	
	Protected Overridable Sub SendPropertyChanging()
		If (Not (Me.PropertyChangingEvent) Is Nothing) Then
			RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
		End If
	End Sub
	
	Protected Overridable Sub SendPropertyChanged(ByVal propertyName As String)
		If (Not (Me.PropertyChangedEvent) Is Nothing) Then
			RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
		End If
	End Sub
End Class

''' <summary>
''' One article in dbo.Article, with its EAN bar code.
''' </summary>
<TableAttribute(Name:="dbo.Article")>  _
Public Class Article
    Implements System.ComponentModel.INotifyPropertyChanging, System.ComponentModel.INotifyPropertyChanged
	
	Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)
	
	Private _id As Integer
	
	''' <summary>
	''' Text of up to 50 characters; the column allows NULL.
	''' </summary>
	Private _codeB_EAN As String
	
	Public Sub New()
		MyBase.New
	End Sub
	
	''' <summary>
	''' TicketLigne.Article copies this id into its own idArticle when an article is assigned to a
	''' line.
	''' </summary>
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_id", AutoSync:=AutoSync.OnInsert, DbType:="Int NOT NULL IDENTITY", IsPrimaryKey:=true, IsDbGenerated:=true)>  _
	Public Property id() As Integer
		Get
			Return Me._id
		End Get
		Set
			If ((Me._id = value)  _
						= false) Then
				Me.SendPropertyChanging
				Me._id = value
				Me.SendPropertyChanged("id")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_codeB_EAN", DbType:="VarChar(50)")>  _
	Public Property codeB_EAN() As String
		Get
			Return Me._codeB_EAN
		End Get
		Set
			' The shared String.Equals compares ordinally, so a change that only differs in letter
			' case or trailing spaces still counts as a change and raises both events.
			If (String.Equals(Me._codeB_EAN, value) = false) Then
				Me.SendPropertyChanging
				Me._codeB_EAN = value
				Me.SendPropertyChanged("codeB_EAN")
			End If
		End Set
	End Property
	
	Public Event PropertyChanging As PropertyChangingEventHandler Implements System.ComponentModel.INotifyPropertyChanging.PropertyChanging
	
	Public Event PropertyChanged As PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
	
	Protected Overridable Sub SendPropertyChanging()
		If (Not (Me.PropertyChangingEvent) Is Nothing) Then
			RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
		End If
	End Sub
	
	Protected Overridable Sub SendPropertyChanged(ByVal propertyName As String)
		If (Not (Me.PropertyChangedEvent) Is Nothing) Then
			RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
		End If
	End Sub
End Class
