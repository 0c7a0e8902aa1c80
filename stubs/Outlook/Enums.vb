' Stand-in for the enumerations of Outlook's object model (Microsoft.Office.Interop.Outlook) that the
' parts name, with Outlook's values.
Namespace Microsoft.Office.Interop.Outlook

    Public Enum OlDefaultFolders
        olFolderDeletedItems = 3
        olFolderOutbox = 4
        olFolderSentMail = 5
        olFolderInbox = 6
        olFolderCalendar = 9
        olFolderContacts = 10
        olFolderJournal = 11
        olFolderNotes = 12
        olFolderTasks = 13
        olFolderDrafts = 16
    End Enum

    Public Enum OlItemType
        olMailItem = 0
        olAppointmentItem = 1
        olContactItem = 2
        olTaskItem = 3
        olJournalItem = 4
        olNoteItem = 5
        olPostItem = 6
        olDistributionListItem = 7
    End Enum

    Public Enum OlUserPropertyType
        olOutlookInternal = 0
        olText = 1
        olNumber = 3
        olDateTime = 5
        olYesNo = 6
        olDuration = 7
        olKeywords = 11
        olPercent = 12
        olCurrency = 14
        olFormula = 18
        olCombination = 19
        olInteger = 20
    End Enum

    Public Enum OlFormatText
        olFormatTextText = 1
    End Enum

    Public Enum OlImportance
        olImportanceLow = 0
        olImportanceNormal = 1
        olImportanceHigh = 2
    End Enum

    Public Enum OlSensitivity
        olNormal = 0
        olPersonal = 1
        olPrivate = 2
        olConfidential = 3
    End Enum

    Public Enum OlFlagStatus
        olNoFlag = 0
        olFlagComplete = 1
        olFlagMarked = 2
    End Enum

    Public Enum OlMarkInterval
        olMarkToday = 0
        olMarkTomorrow = 1
        olMarkThisWeek = 2
        olMarkNextWeek = 3
        olMarkNoDate = 4
        olMarkComplete = 5
    End Enum

    Public Enum OlBodyFormat
        olFormatUnspecified = 0
        olFormatPlain = 1
        olFormatHTML = 2
        olFormatRichText = 3
    End Enum

    Public Enum OlInspectorClose
        olSave = 0
        olDiscard = 1
        olPromptForSave = 2
    End Enum

    Public Enum OlAttachmentType
        olByValue = 1
        olByReference = 4
        olEmbeddeditem = 5
        olOLE = 6
    End Enum

    Public Enum OlSaveAsType
        olTXT = 0
        olRTF = 1
        olTemplate = 2
        olMSG = 3
        olDoc = 4
        olHTML = 5
        olVCard = 6
        olVCal = 7
        olICal = 8
        olMSGUnicode = 9
    End Enum

    Public Enum OlFolderDisplayMode
        olFolderDisplayNormal = 0
        olFolderDisplayFolderOnly = 1
        olFolderDisplayNoNavigation = 2
    End Enum

    Public Enum OlTaskStatus
        olTaskNotStarted = 0
        olTaskInProgress = 1
        olTaskComplete = 2
        olTaskWaiting = 3
        olTaskDeferred = 4
    End Enum

    Public Enum OlRecurrenceType
        olRecursDaily = 0
        olRecursWeekly = 1
        olRecursMonthly = 2
        olRecursMonthNth = 3
        olRecursYearly = 5
        olRecursYearNth = 6
    End Enum

    Public Enum OlMeetingStatus
        olNonMeeting = 0
        olMeeting = 1
        olMeetingReceived = 3
        olMeetingCanceled = 5
    End Enum

    Public Enum OlViewSaveOption
        olViewSaveOptionThisFolderEveryone = 0
        olViewSaveOptionThisFolderOnlyMe = 1
        olViewSaveOptionAllFoldersOfType = 2
    End Enum

    Public Enum OlWindowState
        olMaximized = 0
        olMinimized = 1
        olNormalWindow = 2
    End Enum

    Public Enum OlAccountType
        olExchange = 0
        olImap = 1
        olPop3 = 2
        olHttp = 3
        olEas = 4
        olOtherAccount = 5
    End Enum

    Public Enum OlFormRegistry
        olDefaultRegistry = 0
        olPersonalRegistry = 2
        olFolderRegistry = 3
        olOrganizationRegistry = 4
    End Enum

    Public Enum OlFormRegionMode
        olFormRegionRead = 0
        olFormRegionCompose = 1
        olFormRegionPreview = 2
    End Enum

    Public Enum OlFormRegionSize
        olFormRegionTypeSeparate = 0
        olFormRegionTypeAdjoining = 1
    End Enum

    Public Enum OlObjectClass
        olFolder = 2
        olExplorer = 34
        olInspector = 35
        olSelection = 74
        olAppointment = 26
        olContact = 40
        olDistributionList = 69
        olDocument = 41
        olJournal = 42
        olMail = 43
        olNote = 44
        olPost = 45
        olTask = 48
    End Enum
End Namespace
