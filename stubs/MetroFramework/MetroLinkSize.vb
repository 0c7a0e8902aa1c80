' Stand-in for MetroFramework's MetroLinkSize enum.
Namespace MetroFramework
    Public Enum MetroLinkSize
        Small
        Medium
        Tall
    End Enum
End Namespace
