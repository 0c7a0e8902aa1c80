' Fills a filter template with a search string and an upper bound for a prefix range, and lets
' Enter in the search box run the search. buildSearch returns the text to use as a restriction.
Imports System.Drawing.Drawing2D
Imports System.Math
Imports System.Windows.Forms.ListView
Imports MadMilkman.Ini
Imports MetroFramework
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Interop.Word

Partial Public Class dlgSend
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Replaces the &lt;&lt;mString&gt;&gt; and &lt;&lt;UpperLimit&gt;&gt; placeholders in
    ''' RestrictClause with the cleaned search string and its upper bound.
    ''' </summary>
    Private Function buildSearch(RestrictClause As String, pFunc As String, mString As String) As String
        On Error Resume Next
        buildSearch = ""
        Dim tempstring As String
        Dim nextletter As String

        'fix for single quotes
        If InStr(mString, "'") = 1 Then
            mString = Mid(mString, 2, Len(Trim(mString)))
        End If
        ' InStr finds the first quote, so a trailing quote is stripped only when no other quote
        ' comes before it.
        If InStr(mString, "'") = Len(Trim(mString)) Then
            mString = Mid(mString, 1, Len(Trim(mString)) - 1)
        End If

        If UCase(Microsoft.VisualBasic.ChrW(AscW(Mid(mString, Len(mString), 1)))) = "Z" Then
            nextletter = Microsoft.VisualBasic.ChrW(AscW(Mid(mString, Len(mString), 1))) + "z"
        Else
            nextletter = Microsoft.VisualBasic.ChrW(AscW(Mid(mString, Len(mString), 1)) + 1)
        End If

        ' The upper bound swaps the last character, e.g. "Smith" gives "Smiti" and "Baz" gives
        ' "Bazz". It is built after the outer quotes are stripped, so it does not keep them.
        tempstring = Microsoft.VisualBasic.Left(mString, Len(mString) - 1) & nextletter

        ' Input quotes are marked with "~" so that only they are doubled after substitution, and
        ' the template's own quotes are left alone.
        mString = Replace(mString, "'", "~")
        tempstring = Replace(tempstring, "'", "~")

        buildSearch = RestrictClause
        buildSearch = Replace(buildSearch, "<<mString>>", mString)
        buildSearch = Replace(buildSearch, "<<UpperLimit>>", tempstring)

        buildSearch = Replace(buildSearch, "~", "''")
    End Function

    Private Sub SearchString_KeyDown(sender As Object, e As KeyEventArgs) Handles SearchString.KeyDown
        ' Enter only runs the search while the search button is enabled.
        If e.KeyCode = Keys.Enter AndAlso SearchButton.Enabled Then
            Button2_Click(sender, e)
        End If
    End Sub


End Class
