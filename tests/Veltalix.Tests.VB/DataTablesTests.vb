' Tests the table classes in Veltalix.Data.Tables, each against its own database from NewDatabase.
' The first two tests go through the name tables Tables and Amounts: they build each class's
' Execution type by reflection and call it late-bound, so covering another table only takes
' another row. The remaining tests call the ExecutionExp, Cls and OleDB classes directly. They
' check key and name searches, totals recalculated from ledger rows, date and code filters, and
' the rows the new database is expected to already hold.
Imports Veltalix.Data
Imports Veltalix.Data.Tables

Public Class DataTablesTests

    ''' <summary>Each table class and a text column of it.</summary>
    Public Shared ReadOnly Tables As String(,) = {
        {"Accounts", "Summary"}, {"AccountsCategory", "Name"}, {"Admin", "UserName"}, {"Client", "Name"},
        {"ClientAccounts", "Summary"}, {"Dealer", "Name"}, {"DealerAccounts", "Summary"}, {"Product", "Name"},
        {"ProductCategory", "Name"}, {"ProductStock", "Summary"}, {"Sell", "ProductName"}, {"SellList", "Code"}}

    <Fact>
    Public Sub EveryTableClassAddsReadsListsUpdatesAndDeletes()
        Dim conn As String = NewDatabase()
        For i As Integer = 0 To Tables.GetLength(0) - 1
            Dim name As String = Tables(i, 0), field As String = Tables(i, 1)
            ' A row such as Accounts becomes "Veltalix.Data.Tables.Accounts.Execution", looked up
            ' in the assembly that holds Base and constructed with conn. A misspelt name gives
            ' Nothing from GetType, and CreateInstance then throws.
            Dim t As Object = Activator.CreateInstance(GetType(Base).Assembly.GetType("Veltalix.Data.Tables." & name & ".Execution"), conn)
            t.GetDatas()
            Dim before As Integer = t.StructureCollection.Count
            CallByName(t.Structure, "Properties", CallType.Let, field, "O'Brien [1]")
            t.Add()
            t.GetDatas()
            Assert.Equal(before + 1, CInt(t.StructureCollection.Count))
            Dim id As Long = t.StructureCollection(before).ID
            Assert.True(t.GetDataByID(id), name)
            Assert.Equal("O'Brien [1]", CStr(CallByName(t.Structure, "Properties", CallType.Get, field)))
            CallByName(t.Structure, "Properties", CallType.Let, field, "changed")
            t.UpdateByID()
            t.GetDataByID(id)
            Assert.Equal("changed", CStr(CallByName(t.Structure, "Properties", CallType.Get, field)))
            t.DeleteByID(id)
            Assert.False(t.GetDataByID(id), name)
        Next
    End Sub

    ''' <summary>Each table class with an amount column, and that column.</summary>
    Public Shared ReadOnly Amounts As String(,) = {
        {"Accounts", "Income"}, {"Client", "Payables"}, {"ClientAccounts", "Paid"}, {"Dealer", "Payables"}, {"DealerAccounts", "Paid"},
        {"Product", "PurchasePrice"}, {"ProductStock", "Out"}, {"Sell", "Price"}, {"SellList", "TotalFinal"}}

    <Fact>
    Public Sub FractionalAmountsAreAddedAndUpdatedUnderACommaDecimalCulture()
        Dim conn As String = NewDatabase()
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            For i As Integer = 0 To Amounts.GetLength(0) - 1
                Dim name As String = Amounts(i, 0), field As String = Amounts(i, 1)
                Dim t As Object = Activator.CreateInstance(GetType(Base).Assembly.GetType("Veltalix.Data.Tables." & name & ".Execution"), conn)
                ' The amount field is set directly by name as a Double, not through Properties.
                CallByName(t.Structure, field, CallType.Let, 12.5)
                t.Add()
                t.GetDatas()
                ' Index 0 assumes each of these tables held no rows before this Add.
                Dim id As Long = t.StructureCollection(0).ID
                t.GetDataByID(id)
                CallByName(t.Structure, field, CallType.Let, 7.25)
                t.UpdateByID()
                t.GetDataByID(id)
                Assert.Equal(7.25, CDbl(CallByName(t.Structure, field, CallType.Get)))
            Next
            Using p As New Product.ExecutionExp(conn), s As New ProductStock.Execution(conn)
                ' The ProductStock row takes ProductID as text, while the account rows below take
                ' a number. The fractional stock must come back as exactly 0.5 after recalculation
                ' under the comma culture.
                s.Structure.ProductID = "1" : s.Structure.In = 0.5 : s.Add()
                p.StockRecalculatedByID(1)
                p.GetDataByID(1)
                Assert.Equal(0.5, p.Structure.Stock)
            End Using
            Using c As New Client.ExecutionExp(conn), a As New ClientAccounts.Execution(conn)
                a.Structure.ClientID = 1 : a.Structure.Payables = 0.5 : a.Add()
                c.PayablesRecalculatedByID(1)
                c.GetDataByID(1)
                Assert.Equal(0.5, c.Structure.Payables)
            End Using
            Using d As New Dealer.ExecutionExp(conn), a As New DealerAccounts.Execution(conn)
                a.Structure.ClientID = 1 : a.Structure.Payables = 0.5 : a.Add()
                d.PayablesRecalculatedByID(1)
                d.GetDataByID(1)
                Assert.Equal(0.5, d.Structure.Payables)
            End Using
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub ClientAndDealerAreFoundByKeyAndByName()
        Dim conn As String = NewDatabase()
        Using c As New Client.ExecutionExp(conn)
            c.Structure.Name = "张三" : c.Structure.Tel = "13800001111" : c.Add()
            c.Structure.Name = "李四" : c.Structure.Tel = "13900002222" : c.Add()
            ' The key "0000111" is a run of digits inside the first phone number only, so the
            ' search is expected to match part of Tel.
            c.GetDatasByKey("0000111")
            Assert.Equal("张三", Assert.Single(c.StructureCollection).Name)
            Assert.True(c.GetDataByName("李四"))
            Assert.Equal("13900002222", c.Structure.Tel)
            ' GetDataByName returns False when no row has that name.
            Assert.False(c.GetDataByName("王五"))
        End Using
        Using d As New Dealer.ExecutionExp(conn)
            d.Structure.Name = "Tea House" : d.Structure.Company = "Leaf Co" : d.Add()
            ' Lower-case "leaf" finds Company "Leaf Co", so the key is expected to match
            ' regardless of case and to cover Company.
            d.GetDatasByKey("leaf")
            Assert.Equal("Tea House", Assert.Single(d.StructureCollection).Name)
            Assert.True(d.GetDataByName("Tea House"))
        End Using
    End Sub

    <Fact>
    Public Sub ProductSearchJoinsItsCategory()
        Dim conn As String = NewDatabase()
        Using p As New Product.ExecutionExp(conn)
            p.Structure.Name = "Green tea" : p.Structure.Initials = "GT" : p.Structure.Belong = 1 : p.Add()
            ' "Orphan" points at category 99, which has no row. Neither search below is expected
            ' to return it.
            p.Structure.Name = "Orphan" : p.Structure.Belong = 99 : p.Add()
            Assert.True(p.GetDatasByKey("gt"))
            ' "gt" matches Initials "GT". Each result row carries a BelongName from the joined
            ' category, here the name expected for category 1.
            Assert.Equal("其他", Assert.Single(p.StructureCollection)("BelongName"))
            ' Searching by the category name returns only the product whose category exists, so
            ' the search also looks at the joined name.
            p.GetDatasByKey("其他")
            Assert.Equal("Green tea", Assert.Single(p.StructureCollection).Name)
        End Using
    End Sub

    <Fact>
    Public Sub ProductSearchTakesBracketsInTheKeyAsThemselves()
        Dim conn As String = NewDatabase()
        Using p As New Product.ExecutionExp(conn)
            p.Structure.Name = "圆珠笔 [蓝]" : p.Structure.Belong = 1 : p.Add()
            p.Structure.Name = "圆珠笔 蓝" : p.Structure.Belong = 1 : p.Add()
            ' Where brackets form a character set in a LIKE pattern, "[蓝]" would match the single
            ' character and find both names. Single asserts the brackets are matched literally.
            p.GetDatasByKey("[蓝]")
            Assert.Equal("圆珠笔 [蓝]", Assert.Single(p.StructureCollection).Name)
        End Using
    End Sub

    <Fact>
    Public Sub StockAndPayablesAreRecalculatedFromTheirLedgers()
        Dim conn As String = NewDatabase()
        Using p As New Product.ExecutionExp(conn), s As New ProductStock.Execution(conn)
            p.Structure.Name = "Tea" : p.Add() : p.GetDataByName("Tea")
            Dim id As Long = p.Structure.ID
            ' The Structure is reused between Adds, so In is reset to 0 before the second row.
            ' Otherwise that row would carry In = 10 again. Expected stock: 10 − 3.5 = 6.5.
            s.Structure.ProductID = id.ToString : s.Structure.In = 10 : s.Add()
            s.Structure.In = 0 : s.Structure.Out = 3.5 : s.Add()
            p.StockRecalculatedByID(id)
            p.GetDataByID(id)
            Assert.Equal(6.5, p.Structure.Stock)
        End Using
        Using c As New Client.ExecutionExp(conn), a As New ClientAccounts.Execution(conn)
            c.Structure.Name = "Wang" : c.Add() : c.GetDataByName("Wang")
            Dim id As Long = c.Structure.ID
            a.Structure.ClientID = id : a.Structure.Payables = 100 : a.Add()
            ' Payables is reset for the same reason. Expected balance: 100 − 40 = 60.
            a.Structure.Payables = 0 : a.Structure.Paid = 40 : a.Add()
            c.PayablesRecalculatedByID(id)
            c.GetDataByID(id)
            Assert.Equal(60.0, c.Structure.Payables)
        End Using
        Using d As New Dealer.ExecutionExp(conn), a As New DealerAccounts.Execution(conn)
            d.Structure.Name = "Leaf" : d.Add() : d.GetDataByName("Leaf")
            Dim id As Long = d.Structure.ID
            ' A single row carries both sides: 80 − 30 = 50.
            a.Structure.ClientID = id : a.Structure.Payables = 80 : a.Structure.Paid = 30 : a.Add()
            d.PayablesRecalculatedByID(id)
            d.GetDataByID(id)
            Assert.Equal(50.0, d.Structure.Payables)
        End Using
    End Sub

    <Fact>
    Public Sub AccountsByDateAndByMonth()
        Dim conn As String = NewDatabase()
        Using a As New Accounts.ExecutionExp(conn)
            For Each d As String In {"2026-11-30", "2026-12-01", "2026-12-18", "2026-12-18"}
                a.Structure.Date = d : a.Structure.Income = 1 : a.Add()
            Next
            a.GetDatasByDate("2026-12-18")
            Assert.Equal(2, a.StructureCollection.Count)
            a.GetDatasByDateStartWith("2026-12")
            Assert.Equal(3, a.StructureCollection.Count)
        End Using
    End Sub

    <Fact>
    Public Sub SellLinesByCodeAndDeleteByCodeRemovesThem()
        Dim conn As String = NewDatabase()
        Using s As New Sell.ExecutionExp(conn)
            For Each code As String In {"PT-1", "PT-1", "PT-2"}
                ' Two lines share one code. DeleteByCode must remove both, return True and leave
                ' the line with the other code.
                s.Structure.SellCode = code : s.Structure.ProductName = code : s.Add()
            Next
            s.GetDatasByCode("PT-1")
            Assert.Equal(2, s.StructureCollection.Count)
            Assert.True(s.DeleteByCode("PT-1"))
            s.GetDatasByCode("PT-1")
            Assert.Empty(s.StructureCollection)
            s.GetDatasByCode("PT-2")
            Assert.Single(s.StructureCollection)
        End Using
        Using l As New SellList.ExecutionExp(conn)
            l.Structure.Code = "PT-1" : l.Structure.Total = 12.5 : l.Add()
            Assert.True(l.GetDataByCode("PT-1"))
            Assert.Equal(12.5, l.Structure.Total)
            ' GetDataByCode returns False for a code with no row.
            Assert.False(l.GetDataByCode("PT-9"))
        End Using
    End Sub

    <Fact>
    Public Sub AdminIsFoundByUserName()
        Using a As New Admin.ExecutionExp(NewDatabase())
            ' The new database is expected to already hold an admin user with this password.
            a.GetDataByUserName("admin")
            Assert.Equal("admin", a.Structure.Password)
        End Using
    End Sub

    <Fact>
    Public Sub ClsAccountsRunsTheCallersCommandAndAdds()
        Dim conn As String = NewDatabase()
        ' ClsAccounts is built without a connection string, so Setting.SetConnStr must run first
        ' with the same conn. The Cls structures hold amounts as text.
        Setting.SetConnStr(conn)
        Using t As New ClsAccounts()
            t.Structure.Date = "2026-12-18" : t.Structure.Income = "12.5" : t.Structure.Summary = "sale" : t.Add()
            t.Structure.Date = "2026-12-17" : t.Structure.Outlay = "3" : t.Add()
            Using db As New OleDB(conn)
                db.NewCmd("select * from [Accounts] where [Date]=@Date order by [ID] asc")
                db.AddParameter("@Date", "2026-12-18")
                ' GetDatas runs the caller's command. It must read the rows before the Using block
                ' disposes db.
                t.GetDatas(db.Command)
            End Using
            Assert.Equal("12.5", Assert.Single(t.StructureCollection).Income)
        End Using
        Using c As New ClsAccountsCategory()
            Using db As New OleDB(conn)
                db.NewCmd("select * from [AccountsCategory] order by [code] asc")
                c.GetDatas(db.Command)
            End Using
            ' The seeded categories are expected to come back in code order.
            Assert.Equal({"主营业务收入", "主营业务成本", "应收账款"}, c.StructureCollection.Select(Function(x) x.Name).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub OleDBTellsWhichTablesAndColumnsExist()
        Using db As New OleDB(NewDatabase())
            ' Lower-case names still match, so the table and column checks are expected to ignore
            ' case.
            Assert.True(db.TableExists("sellList"))
            Assert.False(db.TableExists("Nothing"))
            Assert.True(db.ColumnExists("Product", "purchaseprice"))
            Assert.False(db.ColumnExists("Product", "Colour"))
        End Using
    End Sub

End Class
