' Stand-in for MetroFramework's MetroLinkWeight enum.
Namespace MetroFramework
    Public Enum MetroLinkWeight
        Light
        Regular
        Bold
    End Enum
End Namespace
