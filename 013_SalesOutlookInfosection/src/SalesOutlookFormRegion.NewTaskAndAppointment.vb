' These are the Task and Appt button handlers of the form region. Each one turns the selected mail
' into a new custom task or appointment that is linked to one sales record. The record is an
' opportunity, contact or account, depending on which IDs are filled in. Both handlers take the
' same path: read the IDs, pick the record type, find the record item, build the new item from the
' record's fields, copy the mail's RTF body, then display the item. They rely on the class's
' FolderID, StoreID and MyCurrent* fields already being set.
Imports Microsoft.Office.Interop.Outlook
Imports Microsoft.Office.Tools.Outlook
Imports Microsoft.VisualStudio.Tools.Applications.Runtime
Partial Public Class SalesOutlookFormRegion
	Inherits Microsoft.Office.Tools.Outlook.FormRegionBase

	Private Sub Task_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Task.Click
		' On Error Resume Next skips any failing step and goes on to the next one. A missing
		' folder, a missing user property or a failed cast therefore leaves some values unset
		' instead of stopping the handler.
		On Error Resume Next
		Dim CurrentRecordId As String = ""
		Dim oTarget As Object = Nothing
		Dim NewTask As TaskItem = Nothing
		Dim NewName As String = ""

		Dim objFolder As Microsoft.Office.Interop.Outlook.MAPIFolder
		' This is the folder that holds the account records. Its "Account Contacts" and
		' "Opportunities" subfolders and its parent's "Leads" folder are searched below.
		objFolder = Globals.ThisAddIn.Application.Session.GetFolderFromID(FolderID, StoreID)

		' The first selected item is cast to a MailItem. If the selection is not a mail item, the
		' cast fails silently and CurrentMessage stays unset, so the later RTF body copy does
		' nothing.
		Dim CurrentMessage = CType(Globals.ThisAddIn.Application.ActiveExplorer().Selection(1), Microsoft.Office.Interop.Outlook.MailItem)

		' The account and contact IDs are refreshed from the form's text boxes. MyCurrentOpptID is
		' used as the class already holds it.
		MyCurrentAccountID = CurrentAID.Text
		MyCurrentContactID = CurrentCID.Text
		' The most specific ID wins: opportunity, then contact, then account. For example,
		' opportunity "", contact "C7" and account "A1" selects "Account Contacts" with record ID
		' "C7". If all three are empty, NewName stays "" and no record is searched.
		If MyCurrentOpptID <> "" Then
			CurrentRecordId = MyCurrentOpptID
			NewName = "Opportunities"
		Else
			If MyCurrentContactID <> "" Then
				CurrentRecordId = MyCurrentContactID
				NewName = "Account Contacts"
			Else
				If MyCurrentAccountID <> "" Then
					CurrentRecordId = MyCurrentAccountID
					NewName = "Account Profiles"
				End If
			End If
		End If

		' NewName picks both the folder and the property that are searched. The ID is placed
		' inside single quotes in the Items.Find filter.
		If NewName = "Account Profiles" Then
			oTarget = objFolder.Items.Find("[AccountID] = '" & CurrentRecordId & "'")
		Else
			If NewName = "Account Contacts" Then
				oTarget = objFolder.Folders("Account Contacts").Items.Find("[ContactID] = '" & CurrentRecordId & "'")
				If oTarget Is Nothing Then
					' If no match is found among account contacts, the same ContactID is searched
					' in the "Leads" folder beside the account folder.
					oTarget = objFolder.Parent.Folders("Leads").Items.Find("[ContactID] = '" & CurrentRecordId & "'")
				End If
			Else
				If NewName = "Opportunities" Then
					oTarget = objFolder.Folders("Opportunities").Items.Find("[OppID] = '" & CurrentRecordId & "'")
				End If
			End If
		End If


		' VB's TypeName returns "Nothing" for a null reference. So a task is created only when
		' Items.Find returned a match.
		If TypeName(oTarget) <> "Nothing" Then
			' The task is added to the default Tasks folder using the custom message class, so the
			' user properties below belong to that form.
			NewTask = CType(Globals.ThisAddIn.Application.Session.GetDefaultFolder(OlDefaultFolders.olFolderTasks).Items.Add("IPM.Task.SalesOutlookTask"), TaskItem)
			NewTask.UserProperties("AccountID").Value = MyCurrentAccountID
			NewTask.UserProperties("ContactID").Value = MyCurrentContactID
			NewTask.UserProperties("OppID").Value = MyCurrentOpptID

			' A contact record is read through its built-in contact properties by late binding.
			' Account and opportunity records are read from their user properties instead.
			If NewName = "Account Contacts" Then
				NewTask.UserProperties("Account Name").Value = oTarget.CompanyName
				NewTask.UserProperties("Contact Name").Value = oTarget.FullName
				NewTask.Subject = oTarget.CompanyName & " " & oTarget.FullName & " " & oTarget.BusinessTelephoneNumber & " " & oTarget.BusinessAddressCity
			End If

			If NewName = "Account Profiles" Then
				NewTask.UserProperties("Account Name").Value = oTarget.userproperties("Account Name").value
				NewTask.UserProperties("Contact Name").Value = oTarget.userproperties("Contact Name").value
				NewTask.Subject = oTarget.userproperties("Account Name").value & " - " & oTarget.userproperties("AccountPhone").value
			End If

			If NewName = "Opportunities" Then
				NewTask.UserProperties("Account Name").Value = oTarget.userproperties("Account Name").value
				NewTask.UserProperties("Contact Name").Value = oTarget.userproperties("Contact Name").value
				NewTask.Subject = oTarget.userproperties("Account Name").value & " - " & oTarget.userproperties("Opportunity Name").Value
			End If

			' These fields are copied for every record type, whatever branch ran above.
			NewTask.UserProperties("Opportunity Name").Value = oTarget.userproperties("Opportunity Name").value
			NewTask.UserProperties("Account Manager").Value = oTarget.userproperties("Account Manager").value
			NewTask.UserProperties("Team").Value = oTarget.userproperties("Team").value
			NewTask.UserProperties("Alignment").Value = oTarget.userproperties("Alignment").value
			NewTask.UserProperties("NSAccountID").Value = oTarget.UserProperties("NSAccountID").Value
			NewTask.UserProperties("NSContactID").Value = oTarget.UserProperties("NSContactID").Value
			NewTask.UserProperties("NSOppID").Value = oTarget.UserProperties("NSOppID").Value
			' The mail's formatted body becomes the task body. Display opens the task without
			' saving it.
			NewTask.RTFBody = CurrentMessage.RTFBody
			NewTask.Display()
		End If

		' olDiscard closes the record without saving changes made to it.
		oTarget.close(OlInspectorClose.olDiscard)
		' Clearing the references releases the COM objects held by this handler.
		oTarget = Nothing
		NewTask = Nothing

	End Sub

	Private Sub Appt_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Appt.Click
		' This handler follows the same ID priority, folder search and field copying as
		' Task_Click. The difference is that it creates an appointment in the default Calendar
		' folder.
		On Error Resume Next
		Dim CurrentRecordId As String = ""
		Dim oTarget As Object = Nothing
		Dim NewAppt As _AppointmentItem = Nothing
		Dim NewName As String = ""

		Dim objFolder As Microsoft.Office.Interop.Outlook.MAPIFolder
		objFolder = Globals.ThisAddIn.Application.Session.GetFolderFromID(FolderID, StoreID)

		Dim CurrentMessage = CType(Globals.ThisAddIn.Application.ActiveExplorer().Selection(1), Microsoft.Office.Interop.Outlook.MailItem)

		MyCurrentAccountID = CurrentAID.Text
		MyCurrentContactID = CurrentCID.Text
		' Priority order: opportunity, then contact, then account. The first non-empty ID decides
		' NewName and CurrentRecordId.
		If MyCurrentOpptID <> "" Then
			CurrentRecordId = MyCurrentOpptID
			NewName = "Opportunities"
		Else
			If MyCurrentContactID <> "" Then
				CurrentRecordId = MyCurrentContactID
				NewName = "Account Contacts"
			Else
				If MyCurrentAccountID <> "" Then
					CurrentRecordId = MyCurrentAccountID
					NewName = "Account Profiles"
				End If
			End If
		End If

		If NewName = "Account Profiles" Then
			oTarget = objFolder.Items.Find("[AccountID] = '" & CurrentRecordId & "'")
		Else
			If NewName = "Account Contacts" Then
				oTarget = objFolder.Folders("Account Contacts").Items.Find("[ContactID] = '" & CurrentRecordId & "'")
				' Contact IDs that are not found among account contacts are looked up again in the
				' sibling "Leads" folder.
				If oTarget Is Nothing Then
					oTarget = objFolder.Parent.Folders("Leads").Items.Find("[ContactID] = '" & CurrentRecordId & "'")
				End If
			Else
				If NewName = "Opportunities" Then
					oTarget = objFolder.Folders("Opportunities").Items.Find("[OppID] = '" & CurrentRecordId & "'")
				End If
			End If
		End If


		' The appointment is built only when a record was found. Otherwise the handler does
		' nothing.
		If TypeName(oTarget) <> "Nothing" Then

			' The appointment uses the custom appointment message class, so the same user property
			' names are available on it as on the custom task.
			NewAppt = CType(Globals.ThisAddIn.Application.Session.GetDefaultFolder(OlDefaultFolders.olFolderCalendar).Items.Add("IPM.Appointment.SalesOutlookAppt"), _AppointmentItem)
			NewAppt.UserProperties("AccountID").Value = MyCurrentAccountID
			NewAppt.UserProperties("ContactID").Value = MyCurrentContactID
			NewAppt.UserProperties("OppID").Value = MyCurrentOpptID

			If NewName = "Account Contacts" Then
				NewAppt.UserProperties("Account Name").Value = oTarget.CompanyName
				NewAppt.UserProperties("Contact Name").Value = oTarget.FullName
				NewAppt.Subject = oTarget.CompanyName & " " & oTarget.FullName & " " & oTarget.BusinessTelephoneNumber & " " & oTarget.BusinessAddressCity
			End If

			If NewName = "Account Profiles" Then
				NewAppt.UserProperties("Account Name").Value = oTarget.userproperties("Account Name").value
				NewAppt.UserProperties("Contact Name").Value = oTarget.userproperties("Contact Name").value
				NewAppt.Subject = oTarget.userproperties("Account Name").value & " - " & oTarget.userproperties("AccountPhone").value
			End If

			If NewName = "Opportunities" Then
				NewAppt.UserProperties("Account Name").Value = oTarget.userproperties("Account Name").value
				NewAppt.UserProperties("Contact Name").Value = oTarget.userproperties("Contact Name").value
				NewAppt.Subject = oTarget.userproperties("Account Name").value & " - " & oTarget.userproperties("Opportunity Name").Value
			End If

			NewAppt.UserProperties("Opportunity Name").Value = oTarget.userproperties("Opportunity Name").value
			NewAppt.UserProperties("Account Manager").Value = oTarget.userproperties("Account Manager").value
			NewAppt.UserProperties("Team").Value = oTarget.userproperties("Team").value
			NewAppt.UserProperties("Alignment").Value = oTarget.userproperties("Alignment").value
			NewAppt.UserProperties("NSAccountID").Value = oTarget.UserProperties("NSAccountID").Value
			NewAppt.UserProperties("NSContactID").Value = oTarget.UserProperties("NSContactID").Value
			NewAppt.UserProperties("NSOppID").Value = oTarget.UserProperties("NSOppID").Value
			' The body of the selected mail is carried over into the appointment. If the earlier
			' MailItem cast failed, this line is skipped silently.
			NewAppt.RTFBody = CurrentMessage.RTFBody
			NewAppt.Display()
			NewAppt.Display()
		End If

		' Only the appointment reference is released here.
		NewAppt = Nothing

	End Sub

End Class
