''' <summary>
''' Declares an empty public class; this declaration defines no members.
''' </summary>
Public Class Main
End Class
