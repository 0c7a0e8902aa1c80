' Stand-in for MetroFramework's MetroLabelWeight enum.
Namespace MetroFramework
    Public Enum MetroLabelWeight
        Light
        Regular
        Bold
    End Enum
End Namespace
