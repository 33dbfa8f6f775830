Imports Telbebex.Data

Public Class DatabaseTests
    ''' <summary>
    ''' Connects to MySQL on the local host with user and database pos. The password argument lets a
    ''' test pass a wrong one.
    ''' </summary>
    Friend Shared Function StandIn(Optional ByVal password As String = "pos") As Database
        Return New Database("127.0.0.1", "pos", password, "pos", Database.DatabaseTypes.MySQL)
    End Function

    <Fact>
    Public Sub PlaceholdersReachTheServerAsValues()
        Dim db As Database = StandIn()
        ' The apostrophe and question mark go through a parameter, so neither is read as SQL or as
        ' a placeholder. The GUID makes the row unique for the lookup.
        Dim message As String = "O'Neil asks? " & Guid.NewGuid().ToString()
        db.ExecuteNonQuery("INSERT INTO InternalLog (Message) VALUES (?)", New Object() {message})
        Assert.Equal(message, db.ExecuteScalar("SELECT Message FROM InternalLog WHERE Message = ? AND ID > ?", message, 0))
        ' The '?' inside quotes stays literal text. Only the first ? is bound, to "2".
        Dim ds As DataSet = db.ExecuteDataset("SELECT Name FROM Goods WHERE GroupID = ? AND Name <> '?' ORDER BY Name", "2")
        Assert.Equal(New Object() {"Cola", "Old beer", "Water"}, ds.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) r(0)).ToArray())
    End Sub

    <Fact>
    Public Sub TSqlDatesAreAdaptedForMySql()
        Dim db As Database = StandIn()
        ' Written with T-SQL date expressions, which CreateCommand rewrites to CURDATE() and NOW()
        ' for MySQL.
        db.ExecuteNonQuery("INSERT INTO Operations (OperType, Acct, GoodID, PartnerID, ObjectID, OperatorID, Qtty, Sign, PriceIn, PriceOut, VATIn, VATOut, Discount, CurrencyID, Date, LotID, SrcDocID, UserID, UserRealTime, Lot, Note) VALUES (99, 0, 1, 1, 1, 1, 1, 0, 0, 0, 0, 0, 0, 1, CAST(FLOOR(CAST(GETDATE() AS FLOAT)) AS DATETIME), 1, 0, 1, GETDATE(), '', '')")
        Dim row As DataRow = db.ExecuteDataset("SELECT Date, UserRealTime FROM Operations WHERE OperType = 99 ORDER BY ID DESC").Tables(0).Rows(0)
        ' The row is deleted before the assertions, so it is removed even when one of them fails.
        db.ExecuteNonQuery("DELETE FROM Operations WHERE OperType = ?", 99)
        Assert.Equal(Date.Today, CDate(row("Date")))
        ' Two minutes of slack either way covers any clock difference between the server and the
        ' test.
        Assert.InRange(CDate(row("UserRealTime")), Date.Now.AddMinutes(-2), Date.Now.AddMinutes(2))
    End Sub

    <Fact>
    Public Sub TestConnectionTellsAWrongPassword()
        Assert.True(StandIn().TestConnection())
        Assert.False(StandIn("wrong").TestConnection())
    End Sub

    <Fact>
    Public Sub LoadDatabaseRefusesAnUnsupportedType()
        Common.Init(CryptoTests.TempFolder())
        Directory.CreateDirectory(Path.Combine(Common.appPath, "Config"))
        ' MSAccess has no matching Database type. LoadDatabase returns False, sets db to Nothing
        ' and logs the reason to error.log.
        Common.dbType = TDBAccessTypePro.MSAccess
        Dim db As Database = StandIn()
        Assert.False(Common.LoadDatabase(db))
        Assert.Null(db)
        Assert.Contains("Database type is not supported!", File.ReadAllText(Path.Combine(Common.appPath, "Config", "error.log")))
    End Sub
End Class
