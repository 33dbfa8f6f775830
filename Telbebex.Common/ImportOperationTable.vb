' Defines a typed DataTable with five columns: integer PartnerID, LocationID, OperatorID and
' ItemID, and a Double Quantity. The constructor builds the columns and keeps each DataColumn in a
' field. The row class then reads and writes fields by column object instead of by name.
' NewRowFromBuilder is overridden so every row the table creates is an ImportOperationRow, and
' that is what lets NewImportOperationRow's cast succeed. Each row stores its owning table when it
' is built, which is how its properties reach the cached columns.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data

Public Class ImportOperationTable
    Inherits DataTable

    Private columnPartnerID As DataColumn
    Private columnLocationID As DataColumn
    Private columnOperatorID As DataColumn
    Private columnItemID As DataColumn
    Private columnQuantity As DataColumn

    Public Sub New()
        MyBase.New()
        InitColumns()
    End Sub

    ''' <summary>
    ''' Columns are added in a fixed order, so their ordinal positions run from PartnerID at 0 to
    ''' Quantity at 4. Each column gets a default of 0, so a new row that is read before assignment
    ''' yields 0 rather than DBNull.
    ''' </summary>
    Private Sub InitColumns()
        columnPartnerID = New DataColumn("PartnerID", GetType(Integer))
        columnPartnerID.DefaultValue = 0
        Columns.Add(columnPartnerID)

        columnLocationID = New DataColumn("LocationID", GetType(Integer))
        columnLocationID.DefaultValue = 0
        Columns.Add(columnLocationID)

        columnOperatorID = New DataColumn("OperatorID", GetType(Integer))
        columnOperatorID.DefaultValue = 0
        Columns.Add(columnOperatorID)

        columnItemID = New DataColumn("ItemID", GetType(Integer))
        columnItemID.DefaultValue = 0
        Columns.Add(columnItemID)

        columnQuantity = New DataColumn("Quantity", GetType(Double))
        columnQuantity.DefaultValue = 0
        Columns.Add(columnQuantity)
    End Sub

    Public ReadOnly Property PartnerIDColumn() As DataColumn
        Get
            Return columnPartnerID
        End Get
    End Property

    Public ReadOnly Property LocationIDColumn() As DataColumn
        Get
            Return columnLocationID
        End Get
    End Property

    Public ReadOnly Property OperatorIDColumn() As DataColumn
        Get
            Return columnOperatorID
        End Get
    End Property

    Public ReadOnly Property ItemIDColumn() As DataColumn
        Get
            Return columnItemID
        End Get
    End Property

    Public ReadOnly Property QuantityColumn() As DataColumn
        Get
            Return columnQuantity
        End Get
    End Property

    ''' <summary>
    ''' NewRow goes through the overridden NewRowFromBuilder, so the cast holds. The returned row
    ''' stays detached until the caller adds it to Rows.
    ''' </summary>
    Public Function NewImportOperationRow() As ImportOperationRow

        Return CType(NewRow(), ImportOperationRow)
    End Function

    ''' <summary>
    ''' DataTable calls this whenever it creates a row, including through NewRow, so all rows of
    ''' this table are ImportOperationRow instances.
    ''' </summary>
    Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
        Return New ImportOperationRow(builder)
    End Function
End Class

''' <summary>
''' Gives typed access to one row of ImportOperationTable, reading and writing each value through
''' the table's cached column objects.
''' </summary>
Public Class ImportOperationRow
    Inherits DataRow
    Private tableImportOperation As ImportOperationTable

    ''' <summary>
    ''' The builder has already tied the row to its table, so Table is set here and the cast stores
    ''' the owning ImportOperationTable for the property accessors.
    ''' </summary>
    Friend Sub New(ByVal rb As DataRowBuilder)
        MyBase.New(rb)
        tableImportOperation = CType(Table, ImportOperationTable)
    End Sub

    Public Property PartnerID() As Integer
        Get
            ' CType fails if the field holds DBNull, which only happens if DBNull is written
            ' explicitly, since the column defaults to 0.
            Return CType(Me(tableImportOperation.PartnerIDColumn), Integer)
        End Get
        Set(ByVal Value As Integer)
            Me(tableImportOperation.PartnerIDColumn) = Value
        End Set
    End Property

    Public Property LocationID() As Integer
        Get
            Return CType(Me(tableImportOperation.LocationIDColumn), Integer)
        End Get
        Set(ByVal Value As Integer)
            Me(tableImportOperation.LocationIDColumn) = Value
        End Set
    End Property

    Public Property OperatorID() As Integer
        Get
            Return CType(Me(tableImportOperation.OperatorIDColumn), Integer)
        End Get
        Set(ByVal Value As Integer)
            Me(tableImportOperation.OperatorIDColumn) = Value
        End Set
    End Property

    Public Property ItemID() As Integer
        Get
            Return CType(Me(tableImportOperation.ItemIDColumn), Integer)
        End Get
        Set(ByVal Value As Integer)
            Me(tableImportOperation.ItemIDColumn) = Value
        End Set
    End Property

    Public Property Quantity() As Double
        Get
            Return CType(Me(tableImportOperation.QuantityColumn), Double)
        End Get
        Set(ByVal Value As Double)
            Me(tableImportOperation.QuantityColumn) = Value
        End Set
    End Property
End Class
