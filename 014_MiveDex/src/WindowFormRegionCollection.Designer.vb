
<System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
Friend NotInheritable Class WindowFormRegionCollection
    Inherits    Microsoft.Office.Tools.Outlook.FormRegionCollectionBase
    
    
    Public Sub New(ByVal list As System.Collections.Generic.IList(Of Microsoft.Office.Tools.Outlook.IFormRegion))
        MyBase.New(list)
    End Sub
    
    Friend ReadOnly Property SalesOutlookAppt() As SalesOutlookAppt
        Get
            Dim formRegion As Microsoft.Office.Tools.Outlook.IFormRegion
            For Each formRegion In Me
                If (TypeOf(formRegion) Is SalesOutlookAppt) Then 
                    Return CType(formRegion,SalesOutlookAppt)
                End If
            Next
            Return Nothing
        End Get
    End Property
    
    Friend ReadOnly Property JalviLinContact() As JalviLinContact
        Get
            Dim formRegion As Microsoft.Office.Tools.Outlook.IFormRegion
            For Each formRegion In Me
                If (TypeOf(formRegion) Is JalviLinContact) Then 
                    Return CType(formRegion,JalviLinContact)
                End If
            Next
            Return Nothing
        End Get
    End Property
    
    Friend ReadOnly Property SalesOutlookTask() As SalesOutlookTask
        Get
            Dim formRegion As Microsoft.Office.Tools.Outlook.IFormRegion
            For Each formRegion In Me
                If (TypeOf(formRegion) Is SalesOutlookTask) Then 
                    Return CType(formRegion,SalesOutlookTask)
                End If
            Next
            Return Nothing
        End Get
    End Property
End Class
