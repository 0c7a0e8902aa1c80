' Stand-in for the item kinds of Outlook's object model (MailItem, PostItem, ContactItem, TaskItem,
' AppointmentItem, NoteItem, JournalItem, DocumentItem): their fields, kept by name in ItemBase.Props.
Namespace Microsoft.Office.Interop.Outlook

    Partial Public Class ItemBase

        Public Property Subject As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property MessageClass As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property Categories As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property Mileage As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property BillingInformation As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property Importance As OlImportance
            Get
                Return CType(Int(), OlImportance)
            End Get
            Set(v As OlImportance)
                Put(CInt(v))
            End Set
        End Property

        Public Property Sensitivity As OlSensitivity
            Get
                Return CType(Int(), OlSensitivity)
            End Get
            Set(v As OlSensitivity)
                Put(CInt(v))
            End Set
        End Property

        Public Property UnRead As Boolean
            Get
                Return Bool()
            End Get
            Set(v As Boolean)
                Put(v)
            End Set
        End Property

        Public ReadOnly Property CreationTime As Date
            Get
                Return Dat()
            End Get
        End Property

        Public ReadOnly Property LastModificationTime As Date
            Get
                Return Dat()
            End Get
        End Property

        Public ReadOnly Property EntryID As String
            Get
                Return Str()
            End Get
        End Property

    End Class

    Partial Public MustInherit Class MessageItemBase
        Inherits ItemBase

        Protected Sub New(folder As MAPIFolder, messageClass As String)
            MyBase.New(folder, messageClass)
        End Sub

        Public Property ReceivedTime As Date
            Get
                Return Dat()
            End Get
            Set(v As Date)
                Put(v)
            End Set
        End Property

        Public Property SentOn As Date
            Get
                Return Dat()
            End Get
            Set(v As Date)
                Put(v)
            End Set
        End Property

        Public Property SenderName As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property SenderEmailAddress As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property SenderEmailType As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property ReminderSet As Boolean
            Get
                Return Bool()
            End Get
            Set(v As Boolean)
                Put(v)
            End Set
        End Property

        Public Property ReminderOverrideDefault As Boolean
            Get
                Return Bool()
            End Get
            Set(v As Boolean)
                Put(v)
            End Set
        End Property

        Public Property ReminderTime As Date
            Get
                Return Dat()
            End Get
            Set(v As Date)
                Put(v)
            End Set
        End Property

        Public Property ReminderPlaySound As Boolean
            Get
                Return Bool()
            End Get
            Set(v As Boolean)
                Put(v)
            End Set
        End Property

        Public Property TaskDueDate As Date
            Get
                Return Dat()
            End Get
            Set(v As Date)
                Put(v)
            End Set
        End Property

        Public Property TaskStartDate As Date
            Get
                Return Dat()
            End Get
            Set(v As Date)
                Put(v)
            End Set
        End Property

        Public Property TaskSubject As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property TaskCompletedDate As Date
            Get
                Return Dat()
            End Get
            Set(v As Date)
                Put(v)
            End Set
        End Property

        Public Property ToDoTaskOrdinal As Date
            Get
                Return Dat()
            End Get
            Set(v As Date)
                Put(v)
            End Set
        End Property

        Public ReadOnly Property IsMarkedAsTask As Boolean
            Get
                Return Bool()
            End Get
        End Property

    End Class

    Partial Public Class MailItem
        Inherits MessageItemBase

        Friend Sub New(folder As MAPIFolder, Optional messageClass As String = "IPM.Note")
            MyBase.New(folder, messageClass)
        End Sub

        Public Property DeferredDeliveryTime As Date
            Get
                Return Dat()
            End Get
            Set(v As Date)
                Put(v)
            End Set
        End Property

        Public Property FlagDueBy As Date
            Get
                Return Dat()
            End Get
            Set(v As Date)
                Put(v)
            End Set
        End Property

        Public Property FlagRequest As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property FlagStatus As OlFlagStatus
            Get
                Return CType(Int(), OlFlagStatus)
            End Get
            Set(v As OlFlagStatus)
                Put(CInt(v))
            End Set
        End Property

        Public Property ReadReceiptRequested As Boolean
            Get
                Return Bool()
            End Get
            Set(v As Boolean)
                Put(v)
            End Set
        End Property

        Public Property OriginatorDeliveryReportRequested As Boolean
            Get
                Return Bool()
            End Get
            Set(v As Boolean)
                Put(v)
            End Set
        End Property

        Public Property SentOnBehalfOfName As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public ReadOnly Property Sent As Boolean
            Get
                Return Bool()
            End Get
        End Property

    End Class

    Partial Public Class _PostItem
        Inherits MessageItemBase

        Friend Sub New(folder As MAPIFolder, Optional messageClass As String = "IPM.Post")
            MyBase.New(folder, messageClass)
        End Sub

    End Class

    Partial Public Class PostItem
        Inherits _PostItem

        Friend Sub New(folder As MAPIFolder, Optional messageClass As String = "IPM.Post")
            MyBase.New(folder, messageClass)
        End Sub

    End Class

    Partial Public Class _ContactItem
        Inherits ItemBase

        Friend Sub New(folder As MAPIFolder, Optional messageClass As String = "IPM.Contact")
            MyBase.New(folder, messageClass)
        End Sub

        Public Property Account As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property Anniversary As Date
            Get
                Return Dat()
            End Get
            Set(v As Date)
                Put(v)
            End Set
        End Property

        Public Property AssistantName As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property Birthday As Date
            Get
                Return Dat()
            End Get
            Set(v As Date)
                Put(v)
            End Set
        End Property

        Public Property Business2TelephoneNumber As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property BusinessAddressCity As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property BusinessAddressCountry As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property BusinessAddressPostalCode As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property BusinessAddressPostOfficeBox As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property BusinessAddressState As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property BusinessAddressStreet As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property BusinessFaxNumber As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property BusinessHomePage As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property BusinessTelephoneNumber As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property CompanyName As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property CustomerID As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property Department As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property Email1Address As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property Email1AddressType As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property Email1DisplayName As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property Email2Address As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property Email3Address As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property FirstName As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property MiddleName As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property LastName As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property GovernmentIDNumber As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property HomeAddressCity As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property HomeAddressCountry As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property HomeAddressPostalCode As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property HomeAddressState As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property HomeAddressStreet As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property HomeTelephoneNumber As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property JobTitle As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property Language As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property MailingAddressCity As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property MailingAddressCountry As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property MailingAddressPostalCode As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property MailingAddressState As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property MailingAddressStreet As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property MobileTelephoneNumber As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property NickName As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property OtherAddressCity As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property OtherAddressCountry As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property OtherAddressPostalCode As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property OtherAddressState As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property OtherAddressStreet As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property OtherTelephoneNumber As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property Spouse As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property Suffix As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property Title As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property WebPage As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property ReminderSet As Boolean
            Get
                Return Bool()
            End Get
            Set(v As Boolean)
                Put(v)
            End Set
        End Property

        Public Property ReminderTime As Date
            Get
                Return Dat()
            End Get
            Set(v As Date)
                Put(v)
            End Set
        End Property

        Public Property ReminderPlaySound As Boolean
            Get
                Return Bool()
            End Get
            Set(v As Boolean)
                Put(v)
            End Set
        End Property

    End Class

    Partial Public Class ContactItem
        Inherits _ContactItem

        Friend Sub New(folder As MAPIFolder, Optional messageClass As String = "IPM.Contact")
            MyBase.New(folder, messageClass)
        End Sub

    End Class

    Partial Public Class TaskItem
        Inherits ItemBase

        Friend Sub New(folder As MAPIFolder, Optional messageClass As String = "IPM.Task")
            MyBase.New(folder, messageClass)
        End Sub

        Public Property StartDate As Date
            Get
                Return Dat()
            End Get
            Set(v As Date)
                Put(v)
            End Set
        End Property

        Public Property DueDate As Date
            Get
                Return Dat()
            End Get
            Set(v As Date)
                Put(v)
            End Set
        End Property

        Public Property DateCompleted As Date
            Get
                Return Dat()
            End Get
            Set(v As Date)
                Put(v)
            End Set
        End Property

        Public Property Status As OlTaskStatus
            Get
                Return CType(Int(), OlTaskStatus)
            End Get
            Set(v As OlTaskStatus)
                Put(CInt(v))
            End Set
        End Property

        Public Property PercentComplete As Integer
            Get
                Return Int()
            End Get
            Set(v As Integer)
                Put(v)
            End Set
        End Property

        Public Property Owner As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property Role As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property SchedulePlusPriority As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property ReminderSet As Boolean
            Get
                Return Bool()
            End Get
            Set(v As Boolean)
                Put(v)
            End Set
        End Property

        Public Property ReminderTime As Date
            Get
                Return Dat()
            End Get
            Set(v As Date)
                Put(v)
            End Set
        End Property

        Public Property ReminderPlaySound As Boolean
            Get
                Return Bool()
            End Get
            Set(v As Boolean)
                Put(v)
            End Set
        End Property

    End Class

    Partial Public Class _AppointmentItem
        Inherits ItemBase

        Friend Sub New(folder As MAPIFolder, Optional messageClass As String = "IPM.Appointment")
            MyBase.New(folder, messageClass)
        End Sub

        Public Property Start As Date
            Get
                Return Dat()
            End Get
            Set(v As Date)
                Put(v)
            End Set
        End Property

        Public Property [End] As Date
            Get
                Return Dat()
            End Get
            Set(v As Date)
                Put(v)
            End Set
        End Property

        Public Property Location As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property AllDayEvent As Boolean
            Get
                Return Bool()
            End Get
            Set(v As Boolean)
                Put(v)
            End Set
        End Property

        Public Property MeetingStatus As OlMeetingStatus
            Get
                Return CType(Int(), OlMeetingStatus)
            End Get
            Set(v As OlMeetingStatus)
                Put(CInt(v))
            End Set
        End Property

        Public Property Resources As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property ReminderSet As Boolean
            Get
                Return Bool()
            End Get
            Set(v As Boolean)
                Put(v)
            End Set
        End Property

        Public Property ReminderPlaySound As Boolean
            Get
                Return Bool()
            End Get
            Set(v As Boolean)
                Put(v)
            End Set
        End Property

    End Class

    Partial Public Class AppointmentItem
        Inherits _AppointmentItem

        Friend Sub New(folder As MAPIFolder, Optional messageClass As String = "IPM.Appointment")
            MyBase.New(folder, messageClass)
        End Sub

    End Class

    Partial Public Class NoteItem
        Inherits ItemBase

        Friend Sub New(folder As MAPIFolder, Optional messageClass As String = "IPM.StickyNote")
            MyBase.New(folder, messageClass)
        End Sub

        Public Property Color As Integer
            Get
                Return Int()
            End Get
            Set(v As Integer)
                Put(v)
            End Set
        End Property

    End Class

    Partial Public Class JournalItem
        Inherits ItemBase

        Friend Sub New(folder As MAPIFolder, Optional messageClass As String = "IPM.Activity")
            MyBase.New(folder, messageClass)
        End Sub

        Public Property [Type] As String
            Get
                Return Str()
            End Get
            Set(v As String)
                Put(v)
            End Set
        End Property

        Public Property Start As Date
            Get
                Return Dat()
            End Get
            Set(v As Date)
                Put(v)
            End Set
        End Property

        Public Property [End] As Date
            Get
                Return Dat()
            End Get
            Set(v As Date)
                Put(v)
            End Set
        End Property

    End Class

    Partial Public Class DocumentItem
        Inherits ItemBase

        Friend Sub New(folder As MAPIFolder, Optional messageClass As String = "IPM.Document")
            MyBase.New(folder, messageClass)
        End Sub

    End Class

End Namespace
