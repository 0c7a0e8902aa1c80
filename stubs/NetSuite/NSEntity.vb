' Stand-in for NSClient.NSEntity, the NetSuite entity calls (customers, contacts, opportunities,
' subsidiaries, employees, tasks, events) over the local NetSuite file of NSData, and the
' encoding of the stored password.
Imports System.Text
Imports NSClient.com.netsuite.webservices

Namespace NSClient

    Public Class NSEntity

        Public Shared Function Encrypt(clearText As String) As String
            Return Convert.ToBase64String(Encoding.UTF8.GetBytes(If(clearText, "")))
        End Function

        Public Shared Function Decrypt(cipherText As Object) As String
            Return Encoding.UTF8.GetString(Convert.FromBase64String(Convert.ToString(cipherText)))
        End Function

        Public Shared Function AddCustomerNS(companyName As String, address1 As String, city As String, state As String, zip As String, country As String,
                                             phone As String, fax As String, subsidiaryID As String, employeeID As String, salesRep As String, status As String) As String
            Return NSData.Insert("customers", "Company,Phone,Address,Status,AccountManager,Subsidiary,Fax",
                                 companyName, phone, NSData.Address(companyName, address1, city, state, zip, country), status, salesRep,
                                 NSData.Field("subsidiaries", subsidiaryID, "Name"), fax)
        End Function

        Public Shared Function AddContactNS(company As String, street As String, city As String, state As String, zip As String, country As String,
                                            phone As String, fax As String, nsAccountID As String, email As String, firstName As String,
                                            lastName As String, jobTitle As String, mobile As String) As String
            Return NSData.Insert("contacts", "NSAccountID,FirstName,LastName,DisplayName,Email,Job Title,Phone,MobilePhone,Fax,Address,Street,City,State,Zip,Country,Company",
                                 nsAccountID, firstName, lastName, firstName & " " & lastName, email, jobTitle, phone, mobile, fax,
                                 NSData.Address(firstName & " " & lastName, street, city, state, zip, country), street, city, state, zip, country, company)
        End Function

        Public Shared Function AddOpportunityNS(nsAccountID As String, title As String, status As String, probability As Object, total As Object, expectedClose As Object) As String
            Return NSData.Insert("opportunities", "NSAccountID,OppName,AccountManager,Probability,ExpectedClose,Status,TotalAmount,Address",
                                 nsAccountID, title, NSData.ManagerOf(nsAccountID), probability, expectedClose, status, total,
                                 NSData.Field("customers", nsAccountID, "Address"))
        End Function

        ' customers whose name contains the text
        Public Shared Function GetCustomerByName(name As String) As SearchResult
            Return NSData.Result(Of Customer)(NSData.Rows("customers", Function(r) CStr(r("Company")).IndexOf(If(name, ""), StringComparison.OrdinalIgnoreCase) >= 0))
        End Function

        Public Shared Function GetCustomerByIdentityID(ids As String()) As SearchResult
            Return NSData.Result(Of Customer)(NSData.Rows("customers", Function(r) ids.Contains(NSData.Id(r))))
        End Function

        Public Shared Function GetContactByIdentityID(ids As String()) As SearchResult
            Return NSData.Result(Of Contact)(NSData.Rows("contacts", Function(r) ids.Contains(NSData.Id(r))))
        End Function

        ' the contact of that "first last" name
        Public Shared Function GetContactByName(name As String) As ReadResponse
            Dim found = NSData.Result(Of Contact)(NSData.Rows("contacts", Function(r) String.Equals(r("FirstName") & " " & r("LastName"), name, StringComparison.OrdinalIgnoreCase)))
            Return New ReadResponse With {.record = found.recordList.FirstOrDefault()}
        End Function

        Public Shared Function GetSubsidiaryByName(name As String) As SearchResult
            Return NSData.Result(Of Subsidiary)(NSData.Rows("subsidiaries", Function(r) CStr(r("Name")).IndexOf(If(name, ""), StringComparison.OrdinalIgnoreCase) >= 0))
        End Function

        ' the employee who signs in with that login (e-mail), with the subsidiary he belongs to
        Public Shared Function GetSubsidiaryforUser(login As String) As Employee
            Dim r = NSData.Rows("employees", Function(x) String.Equals(Convert.ToString(x("Email")), login, StringComparison.OrdinalIgnoreCase)).FirstOrDefault()
            If r Is Nothing Then Return Nothing
            Dim e As New Employee()
            e.Load(r)
            Dim subId = Convert.ToString(r("SubsidiaryID"))
            e.subsidiary = New RecordRef With {.internalId = subId, .name = NSData.Field("subsidiaries", subId, "Name")}
            Return e
        End Function

        Public Shared Function GetTaskByIdentityID(ids As String()) As SearchResult
            Return NSData.Result(Of Task)(NSData.Rows("tasks", Function(r) ids.Contains(NSData.Id(r))))
        End Function

        Public Shared Function GetApptByIdentityID(ids As String()) As SearchResult
            Return NSData.Result(Of CalendarEvent)(NSData.Rows("events", Function(r) ids.Contains(NSData.Id(r))))
        End Function

        Public Shared Function UpdateCustomerSingle(id As String, companyName As String, address1 As String, city As String, state As String, zip As String,
                                                    country As String, phone As String, status As String) As Boolean
            Return NSData.Update("customers", id, "Company,Address,Phone,Status",
                                 companyName, NSData.Address(companyName, address1, city, state, zip, country), phone, status)
        End Function

        Public Shared Function UpdateContactSingle(id As String, company As String, street As String, city As String, state As String, zip As String,
                                                   country As String, phone As String, email As String, firstName As String, lastName As String, mobile As String) As Boolean
            Return NSData.Update("contacts", id, "Company,Street,City,State,Zip,Country,Address,Phone,Email,FirstName,LastName,DisplayName,MobilePhone",
                                 company, street, city, state, zip, country, NSData.Address(firstName & " " & lastName, street, city, state, zip, country),
                                 phone, email, firstName, lastName, firstName & " " & lastName, mobile)
        End Function

        ' status text "Completed", "Not Started" or "In Progress"
        Public Shared Function UpdateTaskSingle(id As String, dueDate As Object, startDate As Object, completedDate As Object, title As String,
                                                message As String, status As String, priority As Object) As Boolean
            Return NSData.Update("tasks", id, "DueDate,StartDate,CompletedDate,Title,Message,Status,Priority",
                                 dueDate, startDate, completedDate, title, message, NSTrasactions.TaskStatus(status), priority)
        End Function

        Public Shared Function UpdateApptSingle(id As String, startDate As Object, endDate As Object, title As String, message As String, allDay As Object) As Boolean
            Return NSData.Update("events", id, "StartDate,EndDate,Title,Message,AllDay", startDate, endDate, title, message, allDay)
        End Function
    End Class
End Namespace
