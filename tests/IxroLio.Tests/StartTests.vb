''' <summary>
''' Checks that start-up opens the sample billing database, opens a QuickBooks session that answers
''' an employee query, and builds the linked and QuickBooks tables. It also checks that an
''' unreadable company file makes start-up return False.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub StartOpensDatabaseAndSessionAndBuildsTables()
        Sample.Run(Sub()
                       Assert.True(Sample.funStart())
                       Assert.Equal("3", clsProcs.funExecuteScalar("SELECT Count(*) FROM user_table"))
                       Dim request = QBVars.QB.SessionManager.CreateMsgSetRequest(QBVars.QB.Country, QBVars.QB.MajorVer, QBVars.QB.MinorVer)
                       request.AppendEmployeeQueryRq()
                       Assert.Equal(0, QBVars.QB.SessionManager.DoRequests(request).ResponseList.GetAt(0).StatusCode)
                       Assert.Equal(0, LinkedTables.Payment.Rows.Count)
                       Assert.Equal("QBLinkID", QBTables.Payment.Columns(3).ColumnName)
                   End Sub)
    End Sub

    <Fact>
    Public Sub StartOnUnreadableCompanyFileShowsWhyAndStops()
        ' An empty text for the company file cannot be read, and start-up must say so in exactly
        ' one message.
        Dim messages = Sample.Run(Sub() Assert.False(Sample.funStart("")))
        Assert.Single(messages)
    End Sub

End Class
