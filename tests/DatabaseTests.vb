''' <summary>
''' Tests that run against the real database through VisitorDBDataContext: they insert a visitor
''' under a unique company name, read it back with LINQ by date range and by company, stamp its
''' start and end times, and build the connection string from registry values. OpenDb and the
''' registry test both start a new session and store a registry key name under
''' LabelDBConnectionRegKey before Util.GetConnectionString is called.
''' </summary>
Public Class DatabaseTests
    Private Function OpenDb() As VisitorDBDataContext
        TestSession.Start()("LabelDBConnectionRegKey") = TestSession.RegKey
        Return New VisitorDBDataContext(Util.GetConnectionString())
    End Function

    <Fact>
    Public Sub InsertedVisitorIsFoundByDateRangeAndCompany()
        ' The GUID suffix makes the company unique, so Assert.Single holds even when rows from
        ' earlier runs are still in the table.
        Dim company = "DB-" & Guid.NewGuid().ToString("N")
        Dim day = Date.Today.AddDays(-3)
        Dim db = OpenDb()
        db.InsertVisitor(company, "Taro", day.AddHours(10), "note", "Hanako", "Sales", "12-34")
        db.SubmitChanges()

        ' The range runs from midnight of day up to midnight of the next day, so the row inserted
        ' at 10:00 on day falls inside it.
        Dim byDate = From t In db.GetTable(Of Visitor)()
                     Where t.VISITOR_DATE >= day.ToString("yyyy/MM/dd 00:00:00") AndAlso
                           t.VISITOR_DATE < day.AddDays(1).ToString("yyyy/MM/dd 00:00:00")
                     Order By t.VISITOR_DATE
        Assert.Contains(byDate.ToList(), Function(v) v.VISITOR_COMPANY = company AndAlso v.REGISTRANT_NAME = "Hanako" AndAlso v.REGISTRANT_UNIT = "Sales")
        ' Rows are taken only from the next day's midnight onward, so the row inserted at 10:00 on
        ' day must not appear.
        Assert.DoesNotContain((From t In db.GetTable(Of Visitor)() Where t.VISITOR_DATE >= day.AddDays(1)).ToList(), Function(v) v.VISITOR_COMPANY = company)

        Dim byCompany = (From t In db.GetTable(Of Visitor)() Where t.VISITOR_COMPANY = company).ToList()
        Assert.Single(byCompany)
        Assert.Equal(day.AddHours(10), byCompany(0).VISITOR_DATE)
        Assert.Null(byCompany(0).START_DATE)
    End Sub

    <Fact>
    Public Sub SetStartDateAndSetEndDateStampTheRow()
        Dim company = "DB-" & Guid.NewGuid().ToString("N")
        Dim db = OpenDb()
        db.InsertVisitor(company, "Taro", Date.Now, "", "Hanako", "Sales", "")
        Dim id = (From t In db.GetTable(Of Visitor)() Where t.VISITOR_COMPANY = company).First.SEQ_ID
        db.setStartDate(id)
        ' Each read uses a new context from OpenDb, so the stamped values come from the database
        ' rather than from entities that db already holds.
        Dim stamped = (From t In OpenDb().GetTable(Of Visitor)() Where t.SEQ_ID = id).First
        Assert.True(stamped.START_DATE.HasValue)
        Assert.False(stamped.END_DATE.HasValue)
        db.setEndDate(id)
        stamped = (From t In OpenDb().GetTable(Of Visitor)() Where t.SEQ_ID = id).First
        ' A five-minute window either side of now lets a small clock difference between the test
        ' machine and the database still pass.
        Assert.InRange(stamped.END_DATE.Value, Date.Now.AddMinutes(-5), Date.Now.AddMinutes(5))
    End Sub

    <Theory>
    <InlineData("1500", "Data Source=db01,1500;")>
    <InlineData("", "Data Source=db01;")>
    Public Sub GetConnectionStringBuildsFromTheRegistry(port As String, dataSource As String)
        Const key = "SOFTWARE\priralin.jp\VisitorManagementSystemTest"
        Using reg = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(key)
            reg.SetValue("DBServer", "db01")
            reg.SetValue("DBPort", port)
            reg.SetValue("DBName", "dbo")
            reg.SetValue("DBUser", "clerk")
            reg.SetValue("DBEncryptedSeedKey", "seed")
            reg.SetValue("DBEncryptedPassword", "qKTogz8+o0U=") ' "secret", made by openssl as setup.sh does
        End Using
        TestSession.Start()("LabelDBConnectionRegKey") = key
        ' With port 1500 the expected string is "Data Source=db01,1500;Initial Catalog=dbo;User
        ' ID=clerk;Password=secret;", with the password decrypted using the seed key.
        Assert.Equal(dataSource & "Initial Catalog=dbo;User ID=clerk;Password=secret;", Util.GetConnectionString())
    End Sub
End Class
