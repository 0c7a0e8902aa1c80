' Stand-in for MetroFramework's MetroLabelSize enum.
Namespace MetroFramework
    Public Enum MetroLabelSize
        Small
        Medium
        Tall
    End Enum
End Namespace
