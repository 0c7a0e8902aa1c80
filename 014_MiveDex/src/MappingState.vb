Imports Microsoft.Office.Core

' Module state the add-in, the ribbon and the splash timers share (named by their callers).
Partial Module Mapping
    'ribbon handle and the contact-folder control it refreshes on a folder switch
    Public MyContactUI As IRibbonUI
    Public MyContactID As IRibbonControl
    'note type picked on the ribbon
    Public MyNoteType As String = ""
    'runaway guards for the item-change handlers, reset every five minutes by SplashScreen1
    Public RunAwayContacts As Integer = 0
    Public RunAwayTasks As Integer = 0
    Public RunAwayAppts As Integer = 0
    Public RunAwayInbox As Integer = 0
End Module
