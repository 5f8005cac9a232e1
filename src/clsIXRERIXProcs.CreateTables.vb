' Builds the empty schemas for three parallel sets of in-memory DataTables, one table for each of
' nine record kinds (Activity, Expense, Employee, Client, Vendor, Project, TimeEntry, Invoice,
' Payment), held in the LinkedTables, AOTables and QBTables containers. The AOTables schemas carry
' the plain ID, name, date and amount columns. The QBTables schemas carry QB-prefixed columns plus
' QBLinkID. Each LinkedTables schema mostly repeats the columns of both, with the same spelling,
' and adds IsQBActive beside IsActive. No rows, keys or constraints are defined, so the function
' only fixes column names, order and types for the code that later fills and reads these tables;
' that code can only work after this call has succeeded, and success or failure is reported only
' through the Boolean result.
Partial Public Class clsIXRERIXProcs

#Region "Internal Functions"

    ''' <summary>
    ''' Returns True only when every table and column below was created. Any exception is swallowed
    ''' and turns the result into False, and the exception object is discarded. Each call replaces
    ''' all twenty-seven tables with new empty ones, so rows in the previous tables can no longer be
    ''' reached through LinkedTables, AOTables or QBTables, although any other variable still
    ''' holding an old table keeps it.
    ''' </summary>
    Friend Shared Function funCreateTables() As Boolean
        'PURPOSE:       Creates tables that will be used during the match processing
        'PARAMETERS:    None

        'LOCALS
        Dim blnResults As Boolean = True

        ' The statements run in a fixed order with no rollback. For example, if an Add in the
        ' linked Project block throws, the five linked tables before it (Activity to Vendor) have
        ' already been replaced. Linked Project is then a new table holding only the columns added
        ' before the failure, and every later table keeps its previous value.
        Try

            'activity table
            LinkedTables.Activity = New DataTable
            ' Columns are appended in the order written, and their ordinal positions follow that
            ' order: here ActivityID is column 0 and IsQBActive is column 5. Code that reads by
            ' index rather than by name depends on this order.
            With LinkedTables.Activity.Columns
                ' Type.GetType resolves these core type names from a string. A misspelled name
                ' returns Nothing, the DataColumn constructor then throws, control lands in the
                ' Catch, and the function returns False. Adding a column name that already exists
                ' in the same table also throws DuplicateNameException and ends the same way.
                .Add(New DataColumn("ActivityID", System.Type.GetType("System.String")))
                .Add(New DataColumn("Description", System.Type.GetType("System.String")))
                ' QBName and QBLinkID are spelled as in QBTables.Activity, and ActivityID and
                ' Description as in AOTables.Activity. Renaming a column on one side only breaks
                ' that name-for-name correspondence.
                .Add(New DataColumn("QBName", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBLinkID", System.Type.GetType("System.String")))
                ' A new column's default is DBNull, not False, so a freshly added row has no
                ' Boolean value here until code sets one, and a direct cast to Boolean before then
                ' fails.
                .Add(New DataColumn("IsActive", System.Type.GetType("System.Boolean")))
                ' IsQBActive exists only in the linked tables; each QBTables schema has a single
                ' IsActive column instead.
                .Add(New DataColumn("IsQBActive", System.Type.GetType("System.Boolean")))
            End With
            'expense table
            LinkedTables.Expense = New DataTable
            With LinkedTables.Expense.Columns
                ' Account_Code_ID comes before ExpenseID both here and in AOTables.Expense, so the
                ' first three ordinals of the two tables match.
                .Add(New DataColumn("Account_Code_ID", System.Type.GetType("System.String")))
                .Add(New DataColumn("ExpenseID", System.Type.GetType("System.String")))
                .Add(New DataColumn("Description", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBName", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBLinkID", System.Type.GetType("System.String")))
                .Add(New DataColumn("IsActive", System.Type.GetType("System.Boolean")))
                .Add(New DataColumn("IsQBActive", System.Type.GetType("System.Boolean")))
            End With
            'employee table
            LinkedTables.Employee = New DataTable
            ' The linked employee table has no QBName column; the QB-side name is kept only as
            ' separate first, middle and last parts, the same as in QBTables.Employee.
            With LinkedTables.Employee.Columns
                .Add(New DataColumn("EmployeeID", System.Type.GetType("System.String")))
                .Add(New DataColumn("FirstName", System.Type.GetType("System.String")))
                .Add(New DataColumn("MiddleName", System.Type.GetType("System.String")))
                .Add(New DataColumn("LastName", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBFirstName", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBMiddleName", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBLastName", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBLinkID", System.Type.GetType("System.String")))
                .Add(New DataColumn("IsActive", System.Type.GetType("System.Boolean")))
                .Add(New DataColumn("IsQBActive", System.Type.GetType("System.Boolean")))
            End With
            'client table
            LinkedTables.Client = New DataTable
            ' Client carries both the split name parts and a Company on each side, plus a single
            ' QBName string.
            With LinkedTables.Client.Columns
                .Add(New DataColumn("ClientID", System.Type.GetType("System.String")))
                .Add(New DataColumn("FirstName", System.Type.GetType("System.String")))
                .Add(New DataColumn("MiddleName", System.Type.GetType("System.String")))
                .Add(New DataColumn("LastName", System.Type.GetType("System.String")))
                .Add(New DataColumn("Company", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBName", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBFirstName", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBMiddleName", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBLastName", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBCompany", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBLinkID", System.Type.GetType("System.String")))
                .Add(New DataColumn("IsActive", System.Type.GetType("System.Boolean")))
                .Add(New DataColumn("IsQBActive", System.Type.GetType("System.Boolean")))
            End With
            'vendor table
            LinkedTables.Vendor = New DataTable
            ' Vendor puts Company before the name parts, while Client puts it after LastName, so
            ' the same column name sits at different ordinals in the two tables: Company is 1 here
            ' and 4 in Client.
            With LinkedTables.Vendor.Columns
                .Add(New DataColumn("VendorID", System.Type.GetType("System.String")))
                .Add(New DataColumn("Company", System.Type.GetType("System.String")))
                .Add(New DataColumn("FirstName", System.Type.GetType("System.String")))
                .Add(New DataColumn("MiddleName", System.Type.GetType("System.String")))
                .Add(New DataColumn("LastName", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBName", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBFirstName", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBMiddleName", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBLastName", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBLinkID", System.Type.GetType("System.String")))
                .Add(New DataColumn("IsActive", System.Type.GetType("System.Boolean")))
                .Add(New DataColumn("IsQBActive", System.Type.GetType("System.Boolean")))
            End With
            'project table
            LinkedTables.Project = New DataTable
            ' With eighteen columns this is the widest schema. ProjectNumber is added last, so it
            ' sits at ordinal 17 rather than next to ProjectID.
            With LinkedTables.Project.Columns
                .Add(New DataColumn("ProjectID", System.Type.GetType("System.String")))
                .Add(New DataColumn("Name", System.Type.GetType("System.String")))
                .Add(New DataColumn("Company", System.Type.GetType("System.String")))
                .Add(New DataColumn("FirstName", System.Type.GetType("System.String")))
                .Add(New DataColumn("MiddleName", System.Type.GetType("System.String")))
                .Add(New DataColumn("LastName", System.Type.GetType("System.String")))
                .Add(New DataColumn("ClientID", System.Type.GetType("System.String")))
                ' AOClient appears only in this linked table; neither AOTables.Project nor
                ' QBTables.Project has it, so no copy by column name from those tables fills it.
                .Add(New DataColumn("AOClient", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBName", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBCompany", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBFirstName", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBMiddleName", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBLastName", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBLinkID", System.Type.GetType("System.String")))
                ' QBCustomerName is shared with QBTables.Project and has no counterpart among the
                ' AOTables.Project columns.
                .Add(New DataColumn("QBCustomerName", System.Type.GetType("System.String")))
                .Add(New DataColumn("IsActive", System.Type.GetType("System.Boolean")))
                .Add(New DataColumn("IsQBActive", System.Type.GetType("System.Boolean")))
                .Add(New DataColumn("ProjectNumber", System.Type.GetType("System.String")))
            End With
            'time entry table
            LinkedTables.TimeEntry = New DataTable
            ' Time entries hold employee, activity and project as text (EmpName, ActivityDesc,
            ' ProjectName) rather than the ID columns used in the employee, activity and project
            ' tables, so nothing in the schema ties a time-entry row to those tables.
            With LinkedTables.TimeEntry.Columns
                .Add(New DataColumn("TEID", System.Type.GetType("System.String")))
                .Add(New DataColumn("EmpName", System.Type.GetType("System.String")))
                .Add(New DataColumn("ActivityDesc", System.Type.GetType("System.String")))
                .Add(New DataColumn("ProjectName", System.Type.GetType("System.String")))
                .Add(New DataColumn("TEDate", System.Type.GetType("System.DateTime")))
                ' Hours are Double on both sides, so TEHours and QBHrs compare without conversion,
                ' although fractions such as 0.1 are not exact in Double.
                .Add(New DataColumn("TEHours", System.Type.GetType("System.Double")))
                .Add(New DataColumn("QBEmpName", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBActivityDesc", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBProjectName", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBDate", System.Type.GetType("System.DateTime")))
                .Add(New DataColumn("QBHrs", System.Type.GetType("System.Double")))
                .Add(New DataColumn("QBLinkID", System.Type.GetType("System.String")))
                .Add(New DataColumn("IsActive", System.Type.GetType("System.Boolean")))
                .Add(New DataColumn("IsQBActive", System.Type.GetType("System.Boolean")))
            End With
            'invoice table
            LinkedTables.Invoice = New DataTable
            ' Invoice amounts are Decimal on the AO side (ServiceAmt, InvoiceAmt) but Double on
            ' the QB side (QBSubTotal, QBInvoiceAmt), so comparing them needs a conversion. For
            ' example, 0.1 + 0.2 gives 0.30000000000000004 as a Double but exactly 0.3 as a
            ' Decimal.
            With LinkedTables.Invoice.Columns
                .Add(New DataColumn("TransactionID", System.Type.GetType("System.String")))
                .Add(New DataColumn("Date", System.Type.GetType("System.DateTime")))
                .Add(New DataColumn("InvoiceNum", System.Type.GetType("System.String")))
                .Add(New DataColumn("ServiceAmt", System.Type.GetType("System.Decimal")))
                .Add(New DataColumn("InvoiceAmt", System.Type.GetType("System.Decimal")))
                ' The AO half of a row names its project by ProjectID, while the QB half carries
                ' QBProjectName text, so the two halves identify the project in different forms.
                .Add(New DataColumn("ProjectID", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBDate", System.Type.GetType("System.DateTime")))
                .Add(New DataColumn("QBInvoiceNum", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBSubTotal", System.Type.GetType("System.Double")))
                .Add(New DataColumn("QBInvoiceAmt", System.Type.GetType("System.Double")))
                .Add(New DataColumn("QBProjectName", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBLinkID", System.Type.GetType("System.String")))
                .Add(New DataColumn("IsActive", System.Type.GetType("System.Boolean")))
                .Add(New DataColumn("IsQBActive", System.Type.GetType("System.Boolean")))
            End With
            'payment table
            LinkedTables.Payment = New DataTable
            ' Payment copies the client's ID and name parts into its own columns instead of
            ' referring to the client table, so these values are whatever was written when the row
            ' was filled.
            With LinkedTables.Payment.Columns
                .Add(New DataColumn("PayID", System.Type.GetType("System.String")))
                .Add(New DataColumn("Date", System.Type.GetType("System.DateTime")))
                ' Amount is Decimal while QBAmount is Double, the same mixed pairing as the
                ' invoice amounts.
                .Add(New DataColumn("Amount", System.Type.GetType("System.Decimal")))
                .Add(New DataColumn("ClientID", System.Type.GetType("System.String")))
                .Add(New DataColumn("ClientFirstName", System.Type.GetType("System.String")))
                .Add(New DataColumn("ClientMiddleName", System.Type.GetType("System.String")))
                .Add(New DataColumn("ClientLastName", System.Type.GetType("System.String")))
                .Add(New DataColumn("ClientCompany", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBDate", System.Type.GetType("System.DateTime")))
                .Add(New DataColumn("QBAmount", System.Type.GetType("System.Double")))
                ' The QB side keeps one QBClientName string against four AO client-name columns,
                ' so the two sides describe the client in different forms.
                .Add(New DataColumn("QBClientName", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBLinkID", System.Type.GetType("System.String")))
                .Add(New DataColumn("IsActive", System.Type.GetType("System.Boolean")))
                .Add(New DataColumn("IsQBActive", System.Type.GetType("System.Boolean")))
            End With
            'AO tables
            AOTables.Activity = New DataTable
            ' The AOTables schemas hold the non-QB columns plus IsActive. Where a column name also
            ' appears in the linked table of the same kind, the type is the same, with Decimal
            ' amounts and DateTime dates.
            With AOTables.Activity.Columns
                .Add(New DataColumn("ActivityID", System.Type.GetType("System.String")))
                .Add(New DataColumn("Description", System.Type.GetType("System.String")))
                ' Type exists only here and has no column in LinkedTables.Activity.
                .Add(New DataColumn("Type", System.Type.GetType("System.String")))
                .Add(New DataColumn("IsActive", System.Type.GetType("System.Boolean")))
            End With
            AOTables.Expense = New DataTable
            With AOTables.Expense.Columns
                .Add(New DataColumn("Account_Code_ID", System.Type.GetType("System.String")))
                .Add(New DataColumn("ExpenseID", System.Type.GetType("System.String")))
                .Add(New DataColumn("Description", System.Type.GetType("System.String")))
                .Add(New DataColumn("IsActive", System.Type.GetType("System.Boolean")))
            End With
            AOTables.Employee = New DataTable
            With AOTables.Employee.Columns
                .Add(New DataColumn("EmployeeID", System.Type.GetType("System.String")))
                .Add(New DataColumn("FirstName", System.Type.GetType("System.String")))
                .Add(New DataColumn("MiddleName", System.Type.GetType("System.String")))
                .Add(New DataColumn("LastName", System.Type.GetType("System.String")))
                .Add(New DataColumn("IsActive", System.Type.GetType("System.Boolean")))
            End With
            AOTables.Client = New DataTable
            With AOTables.Client.Columns
                .Add(New DataColumn("ClientID", System.Type.GetType("System.String")))
                .Add(New DataColumn("FirstName", System.Type.GetType("System.String")))
                .Add(New DataColumn("MiddleName", System.Type.GetType("System.String")))
                .Add(New DataColumn("LastName", System.Type.GetType("System.String")))
                .Add(New DataColumn("Company", System.Type.GetType("System.String")))
                .Add(New DataColumn("IsActive", System.Type.GetType("System.Boolean")))
            End With
            ' AOTables.Vendor keeps the same Company-first order as the linked vendor table.
            AOTables.Vendor = New DataTable
            With AOTables.Vendor.Columns
                .Add(New DataColumn("VendorID", System.Type.GetType("System.String")))
                .Add(New DataColumn("Company", System.Type.GetType("System.String")))
                .Add(New DataColumn("FirstName", System.Type.GetType("System.String")))
                .Add(New DataColumn("MiddleName", System.Type.GetType("System.String")))
                .Add(New DataColumn("LastName", System.Type.GetType("System.String")))
                .Add(New DataColumn("IsActive", System.Type.GetType("System.Boolean")))
            End With
            ' Here ProjectNumber follows IsActive at ordinal 8, while the linked project table has
            ' it at 17, so the two tables cannot share index-based access.
            AOTables.Project = New DataTable
            With AOTables.Project.Columns
                .Add(New DataColumn("ProjectID", System.Type.GetType("System.String")))
                .Add(New DataColumn("Name", System.Type.GetType("System.String")))
                .Add(New DataColumn("Company", System.Type.GetType("System.String")))
                .Add(New DataColumn("FirstName", System.Type.GetType("System.String")))
                .Add(New DataColumn("MiddleName", System.Type.GetType("System.String")))
                .Add(New DataColumn("LastName", System.Type.GetType("System.String")))
                .Add(New DataColumn("ClientID", System.Type.GetType("System.String")))
                .Add(New DataColumn("IsActive", System.Type.GetType("System.Boolean")))
                .Add(New DataColumn("ProjectNumber", System.Type.GetType("System.String")))
            End With
            ' The first six columns match the linked time-entry table in name, type and order
            ' (ordinals 0 to 5); IsActive follows at 6.
            AOTables.TimeEntry = New DataTable
            With AOTables.TimeEntry.Columns
                .Add(New DataColumn("TEID", System.Type.GetType("System.String")))
                .Add(New DataColumn("EmpName", System.Type.GetType("System.String")))
                .Add(New DataColumn("ActivityDesc", System.Type.GetType("System.String")))
                .Add(New DataColumn("ProjectName", System.Type.GetType("System.String")))
                .Add(New DataColumn("TEDate", System.Type.GetType("System.DateTime")))
                .Add(New DataColumn("TEHours", System.Type.GetType("System.Double")))
                .Add(New DataColumn("IsActive", System.Type.GetType("System.Boolean")))
            End With
            ' The first six columns match the linked invoice table at ordinals 0 to 5, and
            ' IsActive follows at 6, where the linked table has QBDate.
            AOTables.Invoice = New DataTable
            With AOTables.Invoice.Columns
                .Add(New DataColumn("TransactionID", System.Type.GetType("System.String")))
                .Add(New DataColumn("Date", System.Type.GetType("System.DateTime")))
                .Add(New DataColumn("InvoiceNum", System.Type.GetType("System.String")))
                .Add(New DataColumn("ServiceAmt", System.Type.GetType("System.Decimal")))
                .Add(New DataColumn("InvoiceAmt", System.Type.GetType("System.Decimal")))
                .Add(New DataColumn("ProjectID", System.Type.GetType("System.String")))
                .Add(New DataColumn("IsActive", System.Type.GetType("System.Boolean")))
            End With
            ' The first eight columns match the linked payment table at ordinals 0 to 7, and
            ' IsActive follows at 8.
            AOTables.Payment = New DataTable
            With AOTables.Payment.Columns
                .Add(New DataColumn("PayID", System.Type.GetType("System.String")))
                .Add(New DataColumn("Date", System.Type.GetType("System.DateTime")))
                .Add(New DataColumn("Amount", System.Type.GetType("System.Decimal")))
                .Add(New DataColumn("ClientID", System.Type.GetType("System.String")))
                .Add(New DataColumn("ClientFirstName", System.Type.GetType("System.String")))
                .Add(New DataColumn("ClientMiddleName", System.Type.GetType("System.String")))
                .Add(New DataColumn("ClientLastName", System.Type.GetType("System.String")))
                .Add(New DataColumn("ClientCompany", System.Type.GetType("System.String")))
                .Add(New DataColumn("IsActive", System.Type.GetType("System.Boolean")))
            End With
            'QB tables
            QBTables.Activity = New DataTable
            ' The QBTables schemas carry only QB-prefixed columns, QBLinkID and one IsActive. That
            ' IsActive has the same name as the linked tables' IsActive, and the linked IsQBActive
            ' has no same-named column here.
            With QBTables.Activity.Columns
                .Add(New DataColumn("QBName", System.Type.GetType("System.String")))
                ' None of the twenty-seven tables has a primary key, so duplicate QBLinkID values
                ' are accepted, and Rows.Find throws until a key is set.
                .Add(New DataColumn("QBLinkID", System.Type.GetType("System.String")))
                .Add(New DataColumn("IsActive", System.Type.GetType("System.Boolean")))
            End With
            QBTables.Expense = New DataTable
            With QBTables.Expense.Columns
                .Add(New DataColumn("QBName", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBLinkID", System.Type.GetType("System.String")))
                .Add(New DataColumn("IsActive", System.Type.GetType("System.Boolean")))
            End With
            ' QBTables.Employee has no QBName, matching the linked employee table.
            QBTables.Employee = New DataTable
            With QBTables.Employee.Columns
                .Add(New DataColumn("QBFirstName", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBMiddleName", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBLastName", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBLinkID", System.Type.GetType("System.String")))
                .Add(New DataColumn("IsActive", System.Type.GetType("System.Boolean")))
            End With
            QBTables.Client = New DataTable
            With QBTables.Client.Columns
                .Add(New DataColumn("QBName", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBFirstName", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBMiddleName", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBLastName", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBCompany", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBLinkID", System.Type.GetType("System.String")))
                .Add(New DataColumn("IsActive", System.Type.GetType("System.Boolean")))
            End With
            QBTables.Vendor = New DataTable
            With QBTables.Vendor.Columns
                .Add(New DataColumn("QBName", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBFirstName", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBMiddleName", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBLastName", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBLinkID", System.Type.GetType("System.String")))
                .Add(New DataColumn("IsActive", System.Type.GetType("System.Boolean")))
            End With
            QBTables.Project = New DataTable
            With QBTables.Project.Columns
                .Add(New DataColumn("QBName", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBCompany", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBFirstName", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBMiddleName", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBLastName", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBLinkID", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBCustomerName", System.Type.GetType("System.String")))
                .Add(New DataColumn("IsActive", System.Type.GetType("System.Boolean")))
            End With
            ' QB time entries also keep employee, activity and project as text, with hours as
            ' Double.
            QBTables.TimeEntry = New DataTable
            With QBTables.TimeEntry.Columns
                .Add(New DataColumn("QBEmpName", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBActivityDesc", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBProjectName", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBDate", System.Type.GetType("System.DateTime")))
                .Add(New DataColumn("QBHrs", System.Type.GetType("System.Double")))
                .Add(New DataColumn("QBLinkID", System.Type.GetType("System.String")))
                .Add(New DataColumn("IsActive", System.Type.GetType("System.Boolean")))
            End With
            ' QBSubTotal and QBInvoiceAmt are Double here as in the linked table, so values copied
            ' between these two tables need no conversion.
            QBTables.Invoice = New DataTable
            With QBTables.Invoice.Columns
                .Add(New DataColumn("QBDate", System.Type.GetType("System.DateTime")))
                .Add(New DataColumn("QBInvoiceNum", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBSubTotal", System.Type.GetType("System.Double")))
                .Add(New DataColumn("QBInvoiceAmt", System.Type.GetType("System.Double")))
                .Add(New DataColumn("QBProjectName", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBLinkID", System.Type.GetType("System.String")))
                .Add(New DataColumn("IsActive", System.Type.GetType("System.Boolean")))
            End With
            QBTables.Payment = New DataTable
            With QBTables.Payment.Columns
                .Add(New DataColumn("QBDate", System.Type.GetType("System.DateTime")))
                .Add(New DataColumn("QBAmount", System.Type.GetType("System.Double")))
                .Add(New DataColumn("QBClientName", System.Type.GetType("System.String")))
                .Add(New DataColumn("QBLinkID", System.Type.GetType("System.String")))
                .Add(New DataColumn("IsActive", System.Type.GetType("System.Boolean")))
            End With

        Catch ex As Exception
            ' The exception is neither logged nor rethrown, so the caller learns only that the
            ' build failed, not which table or column caused it.
            blnResults = False
        End Try

        ' True means every table in all three containers was replaced and fully built. False means
        ' some tables may be new, one may be partly built, and the rest keep their earlier values.
        Return blnResults
    End Function


#End Region

End Class
