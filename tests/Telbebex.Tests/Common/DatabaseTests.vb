Imports Telbebex.Common

Public Class DatabaseTests

    ''' <summary>
    ''' When the TELBEBEX_DB environment variable is set, it points the tests at another MySQL
    ''' server. Otherwise a local server on port 3307 is used.
    ''' </summary>
    Private Shared ReadOnly ConnectionString As String = If(Environment.GetEnvironmentVariable("TELBEBEX_DB"), "Server=127.0.0.1;Port=3307;User ID=root;Database=telbebex_test")

    ''' <summary>
    ''' Runs before each test. It connects with the database name cleared so it can create the test
    ''' database, then creates the tables. REPLACE keeps reruns from failing on existing keys, and
    ''' the question marks are filled in order by the values after the SQL.
    ''' </summary>
    Public Sub New()
        Dim builder As New MySqlConnector.MySqlConnectionStringBuilder(ConnectionString)
        Dim dbName As String = builder.Database
        builder.Database = ""
        Dim server As New Data.Database(builder.ConnectionString)
        server.ExecuteScalar("CREATE DATABASE IF NOT EXISTS " & dbName)
        Dim db As New Data.Database(ConnectionString)
        db.ExecuteScalar("CREATE TABLE IF NOT EXISTS users (ID INT PRIMARY KEY, UserLevel INT)")
        db.ExecuteScalar("CREATE TABLE IF NOT EXISTS objects (ID INT PRIMARY KEY, PriceGroup INT)")
        db.ExecuteScalar("REPLACE INTO users VALUES (?, ?), (?, ?)", 1, CommonModule.UserLevel.Admin, 2, CommonModule.UserLevel.User)
        db.ExecuteScalar("REPLACE INTO objects VALUES (?, ?)", 5, CommonModule.GoodPriceGroup.PriceGroup2)
    End Sub

    <Fact>
    Public Sub UserLevelsAndPriceGroupsComeFromTheDatabase()
        Dim db As New Data.Database(ConnectionString)
        Assert.Equal(CInt(CommonModule.UserLevel.Admin), CommonModule.GetActiveUserLevel(db, 1))
        Assert.Equal(CommonModule.UserLevel.User, CommonModule.GetActiveUserLevelAsUserLevel(db, 2))
        Assert.Equal(CommonModule.GoodPriceGroup.PriceGroup2, CommonModule.GetLockedObjectPriceGroup(db, 5))
    End Sub

    <Fact>
    Public Sub AutoIncrementOffsetIsTheServersIncrement()
        Dim db As New Data.Database(ConnectionString)
        ' auto_increment_increment is global to the server, so Finally sets it back to 1 even when
        ' the assertion fails.
        db.ExecuteScalar("SET GLOBAL auto_increment_increment = 3")
        Try
            Assert.Equal(3, CommonModule.GetAutoIncrementOffset(db))
        Finally
            db.ExecuteScalar("SET GLOBAL auto_increment_increment = 1")
        End Try
    End Sub

End Class
