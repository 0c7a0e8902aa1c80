' Converts the .msg attachments on Outlook notes into .eml files in a per-account folder under a
' configured attachment path, then strips those attachments from the notes. Settings come from a
' registry key, and the notes folder is either the "Notes" subfolder of the configured accounts
' folder or one the user picks. That folder is reopened through a late-bound session object that
' filters, sorts and indexes the notes and turns each extracted .msg into an .eml. Every
' attachment passes through a temporary AppData file, and DeleteMatching clears those temporary
' files before the run, after each conversion and at the end.
Imports System.IO

Partial Public Class SalesOutlookFolderSettings
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Does nothing unless a store ID has been saved, and asks for confirmation twice before
    ''' touching any note.
    ''' </summary>
    Private Sub ConvertNotes()
        ' Any statement that raises an error is skipped and the next one runs, so failed COM
        ' calls, file writes or conversions never stop the loop.
        On Error Resume Next
        ' CreateSubKey opens the key or creates it, so a missing key gives empty defaults below
        ' rather than an error.
        Dim hKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")


        Dim AccountsOutlookFolderID As String = Convert.ToString(hKey.GetValue("AccountProfileFolderID", ""))
        Dim SalesOutlookStoreID As String = Convert.ToString(hKey.GetValue("SalesOutlookStoreID", ""))
        Dim OneDrivePath As String = Convert.ToString(hKey.GetValue("OneDrivePath", ""))
        ' The trailing backslash lets file names be appended directly when building temporary
        ' paths.
        Dim SalesOutlookAppData As String = Environment.GetEnvironmentVariable("APPDATA") + "\SalesOutlook\"

        Dim intnum As Double = 0


        If SalesOutlookStoreID = "" Then
            Exit Sub

        End If
        Dim accountsFolder As Microsoft.Office.Interop.Outlook.Folder
        accountsFolder = Globals.SalesOutlook_AddIn.Application.Session.GetFolderFromID(AccountsOutlookFolderID, SalesOutlookStoreID)
        Dim myfullname As String = ""
        ' DASL filter that keeps only items whose hasattachment flag is 1, so notes without
        ' attachments are never visited.
        Dim sFilter As String = "@SQL=(""urn:schemas:httpmail:hasattachment"" = 1 )"


        Dim notesfolder As Microsoft.Office.Interop.Outlook.Folder
        notesfolder = accountsFolder.Folders("Notes")
        Dim intresult As Integer = 0
        ' Answering No ends the method with no changes made.
        intresult = MsgBox("Are you sure? This could take some time depending on the amount of notes.?", vbYesNo, "SalesOutlook")
        If intresult = vbYes Then
            intresult = MsgBox("Would you like to pick a Notes folder?", vbYesNo, "SalesOutlook")
            If intresult = vbYes Then
                ' TopMost is dropped while the folder picker is open and restored afterwards so
                ' the picker is not covered by this form.
                Me.TopMost = False
                notesfolder = Globals.SalesOutlook_AddIn.Application.Session.PickFolder
                Me.TopMost = True
            End If
            Dim myRDO As Object
            myRDO = CreateObject("SalesOutlookOMG.RDOSession")
            myRDO.Logon(, , , True, , True)
            Dim RDONotesFolder As Object
            ' The chosen Outlook folder is reopened by EntryID and StoreID in the late-bound
            ' session, whose items are filtered, sorted and converted below.
            RDONotesFolder = myRDO.GetFolderFromID(notesfolder.EntryID, notesfolder.StoreID)
            Dim rfiltered As Object
            rfiltered = RDONotesFolder.Items.Restrict(sFilter)
            ' The second argument sorts by received time in descending order, so index 1 is the
            ' newest filtered note.
            rfiltered.Sort("Received", True)

            Me.Hide()
            ' The default answer is the full filtered count; the loop below counts down from this
            ' value to 1.
            intnum = InputBox("How many items do you want to convert?", "SalesOutlook Conversion to Onedrive", rfiltered.Count)

            Me.Show()

            Dim waitForm As New frmWait
            waitForm.Label1.Text = "Processing..." & intnum
            waitForm.Show()
            waitForm.Refresh()
            Me.TopMost = False
            ' Removes .msg files left in the temporary folder by an earlier run so they cannot be
            ' confused with this run's files.
            DeleteMatching(SalesOutlookAppData & "*.msg")
            Dim intnum2 As Integer = 1
            ' Walks from the chosen count down to 1, so with the descending sort only the N newest
            ' notes are processed, oldest of them first.
            For inum As Integer = intnum To 1 Step -1
                Dim myitem As Object = Nothing
                myitem = rfiltered(inum)
                ' Re-read for every note because the account subfolder is appended to this
                ' variable further down; without the reset, folders would nest one inside another.
                OneDrivePath = Convert.ToString(hKey.GetValue("OneDrivePath", ""))
                If OneDrivePath = "" Then
                    MsgBox("Please Select an Attachment Path", MsgBoxStyle.Critical, "SalesOutlook")
                    Exit Sub
                End If
                myitem.UserProperties.AddDefaultFormProperties()
                Dim strFile As String = ""
                ' The account name becomes the subfolder name, with the contact name as a
                ' fallback; a note with neither is skipped.
                strFile = Trim(myitem.UserProperties("Account Name").Value)
                If strFile = "" Then
                    strFile = Trim(myitem.UserProperties("Contact Name").Value)
                End If
                If strFile = "" Then
                    Continue For
                End If
                ' Characters unsafe in a folder name become spaces, e.g. "Smith & Co. Ltd" becomes
                ' "Smith   Co Ltd", which then becomes the subfolder "\Smith   Co Ltd\".
                strFile = Replace(strFile, "'", " ")
                strFile = Replace(strFile, ":", " ")
                strFile = Replace(strFile, "\", " ")
                strFile = Replace(strFile, "/", " ")
                strFile = Replace(strFile, "'", " ")
                strFile = Replace(strFile, ".", " ")
                strFile = Replace(strFile, ",", " ")
                strFile = Replace(strFile, "  ", " ")
                strFile = Replace(strFile, "?", " ")
                strFile = Replace(strFile, "&", " ")
                strFile = Replace(strFile, "*", " ")
                strFile = Replace(strFile, Chr(13) & Chr(10), " ")
                strFile = Replace(strFile, Chr(9), " ")
                strFile = Replace(strFile, "#", " ")
                strFile = Replace(strFile, "!", " ")
                strFile = Replace(strFile, "+", " ")
                strFile = Replace(strFile, "|", " ")
                strFile = Replace(strFile, "=", " ")
                strFile = Replace(strFile, "$", " ")
                strFile = Replace(strFile, "@", " ")
                strFile = Replace(strFile, ">", " ")
                strFile = Replace(strFile, "<", " ")
                strFile = Replace(strFile, "`", " ")
                strFile = Replace(strFile, Chr(34), " ")
                strFile = Replace(strFile, "%", " ")
                strFile = Replace(strFile, "~", " ")
                strFile = Replace(strFile, "(", " ")
                strFile = Replace(strFile, ")", " ")
                strFile = Trim(strFile)
                ' A name made only of replaced characters trims to empty, so that note is skipped
                ' as well.
                If strFile = "" Then
                    Continue For
                Else
                    strFile = "\" & strFile & "\"
                End If

                If OneDrivePath <> "" Then
                    OneDrivePath = OneDrivePath & strFile
                End If

                waitForm.Show()
                waitForm.Refresh()
                waitForm.Label1.Text = intnum2 & " of " & intnum & " - " & myitem.UserProperties("Account Name").Value & "-" & myitem.Subject
                waitForm.Refresh()
                ' Lets the wait form repaint during this long-running loop on the UI thread.
                Application.DoEvents()
                intnum2 = intnum2 + 1
                Dim myattachments As Object = myitem.Attachments
                ' Counting down means deleting the attachment at the current position leaves the
                ' lower positions, which are still to be processed, unchanged.
                For attachmentPosition As Integer = myattachments.Count To 1 Step -1
                    ' Only attachments whose file name contains ".msg" anywhere are converted; all
                    ' others are left on the note.
                    If InStr(myattachments.Item(attachmentPosition).FileName, ".msg") > 0 Then
                        ' A new subfolder is created on first use; an existing one is checked
                        ' against the file-count limit first.
                        If Not (System.IO.Directory.Exists(OneDrivePath)) Then
                            System.IO.Directory.CreateDirectory(OneDrivePath)
                        Else
                            Dim Nooffiles As Double = System.IO.Directory.GetFiles(OneDrivePath, "*.eml").Count
                            ' More than 49990 .eml files in the subfolder stops work on this
                            ' note's remaining attachments, and the outer loop moves on to the
                            ' next note.
                            If Nooffiles > 49990 Then

                                Exit For
                            End If
                        End If

                        myitem.UserProperties.AddDefaultFormProperties()
                        Dim strattachmentname As String = myattachments.Item(attachmentPosition).FileName
                        strattachmentname = Replace(strattachmentname, "'", " ")
                        strattachmentname = Replace(strattachmentname, ":", " ")
                        strattachmentname = Replace(strattachmentname, "\", " ")
                        strattachmentname = Replace(strattachmentname, "/", " ")
                        strattachmentname = Replace(strattachmentname, "'", " ")
                        strattachmentname = Replace(strattachmentname, ",", " ")
                        strattachmentname = Replace(strattachmentname, "  ", " ")
                        strattachmentname = Replace(strattachmentname, "?", " ")
                        strattachmentname = Replace(strattachmentname, "&", " ")
                        strattachmentname = Replace(strattachmentname, "*", " ")
                        strattachmentname = Replace(strattachmentname, Chr(13) & Chr(10), " ")
                        strattachmentname = Replace(strattachmentname, Chr(9), " ")
                        strattachmentname = Replace(strattachmentname, "#", " ")
                        strattachmentname = Replace(strattachmentname, "!", " ")
                        strattachmentname = Replace(strattachmentname, "+", " ")
                        strattachmentname = Replace(strattachmentname, "|", " ")
                        strattachmentname = Replace(strattachmentname, "=", " ")
                        strattachmentname = Replace(strattachmentname, "$", " ")
                        strattachmentname = Replace(strattachmentname, "@", " ")
                        strattachmentname = Replace(strattachmentname, ">", " ")
                        strattachmentname = Replace(strattachmentname, "<", " ")
                        strattachmentname = Replace(strattachmentname, "`", " ")
                        strattachmentname = Replace(strattachmentname, Chr(34), " ")
                        strattachmentname = Replace(strattachmentname, "%", " ")
                        strattachmentname = Replace(strattachmentname, "~", " ")
                        strattachmentname = Trim(strattachmentname)

                        ' Keeps the temporary path under 250 characters: with a 40-character
                        ' folder and a 220-character name, the total is 260, buflen is 10, and the
                        ' name is cut to 210 characters and given ".msg", so the path becomes 254
                        ' characters long.
                        If Len(SalesOutlookAppData & strattachmentname) >= 250 Then
                            Dim buflen As Int16
                            buflen = Len(SalesOutlookAppData & strattachmentname) - 250

                            strattachmentname = Mid(strattachmentname, 1, Len(strattachmentname) - buflen) & ".msg"


                        End If


                        ' The attachment is written to the temporary folder because the conversion
                        ' below reads a .msg file from disk.
                        myattachments.Item(attachmentPosition).SaveAsFile(SalesOutlookAppData & strattachmentname)
                        If System.IO.File.Exists(SalesOutlookAppData & strattachmentname) Then
                            Dim buffermail As Object

                            buffermail = myRDO.GetMessageFromMsgFile(SalesOutlookAppData & strattachmentname)
                            ' The .eml name combines the account, type, contact, the inner
                            ' message's subject, the sender and the received time, and is then
                            ' cleaned like the folder name, including the colons in the time.
                            myfullname = Trim(myitem.UserProperties("Account Name").Value) & "-" & myitem.UserProperties("Type").Value & "-" & myitem.UserProperties("Contact Name").Value & "-" & buffermail.Subject & "-" & myitem.SenderName & "-" & CStr(myitem.ReceivedTime)
                            myfullname = Replace(myfullname, ":", " ")
                            myfullname = Replace(myfullname, "\", " ")
                            myfullname = Replace(myfullname, "/", " ")
                            myfullname = Replace(myfullname, "'", " ")
                            myfullname = Replace(myfullname, ",", " ")
                            myfullname = Replace(myfullname, ".", " ")
                            myfullname = Replace(myfullname, "  ", " ")
                            myfullname = Replace(myfullname, "?", " ")
                            myfullname = Replace(myfullname, "&", " ")
                            myfullname = Replace(myfullname, "*", " ")
                            myfullname = Replace(myfullname, Chr(13) & Chr(10), " ")
                            myfullname = Replace(myfullname, Chr(9), " ")
                            myfullname = Replace(myfullname, "#", " ")
                            myfullname = Replace(myfullname, "!", " ")
                            myfullname = Replace(myfullname, "+", " ")
                            myfullname = Replace(myfullname, "|", " ")
                            myfullname = Replace(myfullname, "=", " ")
                            myfullname = Replace(myfullname, "$", " ")
                            myfullname = Replace(myfullname, "@", " ")
                            myfullname = Replace(myfullname, "`", " ")
                            myfullname = Replace(myfullname, Chr(34), " ")
                            myfullname = Replace(myfullname, "~", " ")
                            myfullname = Replace(myfullname, "'", " ")
                            myfullname = Replace(myfullname, "%", " ")
                            myfullname = Replace(myfullname, ">", " ")
                            myfullname = Replace(myfullname, "<", " ")
                            myfullname = Trim(myfullname)
                            'Convert to eml 
                            If myfullname = "" Then
                                ' An empty cleaned name stops work on the rest of this note's
                                ' attachments.
                                Exit For
                            Else
                                ' Trims the name so that folder plus name stays at or under 250
                                ' characters before ".eml" is added.
                                If Len(OneDrivePath & myfullname) >= 250 Then
                                    Dim buflen As Int16
                                    buflen = Len(OneDrivePath & myfullname) - 250
                                    myfullname = Mid(myfullname, 1, Len(myfullname) - buflen)
                                End If
                            End If

                            ' Saves the message in RFC 822 format as an .eml file inside the
                            ' account subfolder.
                            buffermail.SaveAs(OneDrivePath & myfullname & ".eml", Redemption.rdoSaveAsType.olRFC822)
                            ' Stores the path relative to the configured attachment path, e.g.
                            ' "\Smith   Co Ltd\<name>.eml".
                            myitem.UserProperties("OneDriveAttachment").Value = strFile & myfullname & ".eml"
                            'Update note
                            'Saves enough text to notes.
                            If myitem.BodyFormat = Microsoft.Office.Interop.Outlook.OlBodyFormat.olFormatHTML Then
                                myitem.HTMLBody = "Attachments " & buffermail.Attachments.Count & "<BR>" & "File Size " & buffermail.Size & "<BR>" & myitem.HTMLBody
                            Else
                                myitem.Body = "Attachments " & buffermail.Attachments.Count & "File Size " & buffermail.Size & vbCrLf & "Attachments " & buffermail.Attachments.Count & vbCrLf & "File Size " & buffermail.Size & vbCrLf & vbCrLf & myitem.Body
                            End If
                            ' The temporary file and the attachment are removed, and the note is
                            ' saved, only once the .eml exists; otherwise the note keeps its
                            ' attachment.
                            If File.Exists(OneDrivePath & myfullname & ".eml") Then
                                My.Computer.FileSystem.DeleteFile(SalesOutlookAppData & myattachments.Item(attachmentPosition).FileName)
                                myattachments.Item(attachmentPosition).Delete()

                                myitem.Save()
                                ' Clears the temporary folder after each conversion so only the
                                ' next attachment's file is there.
                                Call DeleteMatching(SalesOutlookAppData & "*.msg")

                            End If


                            buffermail = Nothing
                        End If


                    End If

                Next
                myitem = Nothing
                myattachments = Nothing
            Next

            ' Closes the wait form and ends the session once every selected note has been visited.
            waitForm.Hide()
            waitForm.Close()
            myRDO.Logoff()
            myRDO = Nothing

            ' A final sweep of temporary .msg files, then the form is put back on top as before
            ' the run.
            Call DeleteMatching(SalesOutlookAppData & "*.msg")
            Me.TopMost = True
        End If
    End Sub


End Class
