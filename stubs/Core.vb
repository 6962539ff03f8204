' Stand-in for the Office shared library (Microsoft.Office.Core): the two enumerations the add-in uses.
Namespace Microsoft.Office.Core

    Public Enum MsoTriState
        msoFalse = 0
        msoTrue = -1
    End Enum

    Public Enum MsoAlignCmd
        msoAlignCenters
    End Enum

End Namespace
