Imports Misario.Utility.Data

Namespace Utility

    ''' <summary>004's data access against the SQL Server stand-in on loopback.</summary>
    Public Class DatabaseTests

        <Fact>
        Public Sub ParameterisedInsertAndSelectGiveTheRightRows()
            Using sql As New SqlStandIn
                Dim db As Database = DatabaseFactory.GetDatabase(Providers.enumDataProviderType.SQLServer, "server=" & sql.Server & ";database=Params;user id=test;password=test")
                db.ExecuteSQL("CREATE TABLE Visits (ID uniqueidentifier, Patient nvarchar(50), Seen datetime, Teeth int)")
                Dim sID As String = Guid.NewGuid.ToString
                For Each row As Object() In {New Object() {sID, "O'Neil; DROP TABLE Visits", #5/17/2026 1:45:10 PM#, 3}, New Object() {Guid.NewGuid.ToString, "Other", #5/18/2026#, Nothing}}
                    Dim params As New QueryParameters
                    params.AddNew("@id", System.Data.SqlDbType.UniqueIdentifier, row(0))
                    params.AddNew("@patient", System.Data.SqlDbType.NVarChar, row(1), 50)
                    params.AddNew("@seen", System.Data.SqlDbType.DateTime, row(2))
                    params.AddNew("@teeth", System.Data.SqlDbType.Int, row(3))
                    Dim iAffected As Integer
                    db.ExecuteSQL("INSERT INTO Visits (ID, Patient, Seen, Teeth) VALUES (@id, @patient, @seen, @teeth)", iAffected, params)
                    Assert.Equal(1, iAffected)
                Next

                Dim query As New QueryParameters
                query.AddNew("@id", System.Data.SqlDbType.UniqueIdentifier, sID.ToLower)
                Dim rs As Recordset = db.OpenReadOnlyRecordset("SELECT Patient, Seen, Teeth FROM Visits WHERE ID = @id", query)
                Assert.Equal(1, rs.RecordCount)
                Assert.Equal("O'Neil; DROP TABLE Visits", rs.Fields("Patient").Value)
                Assert.Equal(#5/17/2026 1:45:10 PM#, rs.Fields("Seen").Value)
                Assert.Equal(3, CInt(rs.Fields("Teeth").Value))
                Assert.Equal(1, CInt(db.ExecuteScalar("SELECT COUNT(*) FROM Visits WHERE Teeth IS NULL")))
                ' A query with no rows enumerates nothing.
                For Each row As Object In db.OpenReadOnlyRecordset("SELECT Patient FROM Visits WHERE Teeth = 99")
                    Assert.Null(row)
                Next
            End Using
        End Sub

        <Fact>
        Public Sub DeleteMarksALoadedRowForTheNextUpdate()
            Dim dt As New System.Data.DataTable
            dt.Columns.Add("ID", GetType(Integer))
            dt.Rows.Add(1)
            dt.Rows.Add(2)
            dt.AcceptChanges()
            Dim rs As New Recordset
            rs.Open(dt)
            rs.Delete()
            Assert.Equal(System.Data.DataRowState.Deleted, dt.Rows(0).RowState)
            Assert.Equal(1, rs.RecordCount)
            Assert.Equal(2, CInt(rs.Fields("ID").Value))
        End Sub

    End Class

End Namespace
