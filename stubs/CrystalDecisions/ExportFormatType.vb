' Stand-in for the Crystal Reports runtime's export formats: only the one the page uses.
Namespace CrystalDecisions.Shared
    Public Enum ExportFormatType
        PortableDocFormat
    End Enum
End Namespace
