' Stands in for ADO Extensions (ADOX: Catalog, Table, Column, Property), the schema objects of an
' ADO database. The add-in declares these; members come as code calls them.
Namespace ADOX
    Public Class Catalog
    End Class

    Public Class Table
    End Class

    Public Class Column
    End Class

    Public Class [Property]
    End Class
End Namespace
