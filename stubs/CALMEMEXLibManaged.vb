' Stand-in for the licence library CALMEMEXLibManaged. It always refuses: no licence file is
' accepted and no licence bits are read.
Public Module CALMEMEXLibManaged

    ''' <summary>Checks the licence file; the answer is never the add-in's return key.</summary>
    Public Function CallInstantPLUS(command As Integer, keyCode As String, licenceFile As String) As Integer
        Return 0
    End Function

    ''' <summary>Reads a number field of the licence; there is none, so the value is 0 and an error code comes back.</summary>
    Public Function WR_LFGetNum(handle As Integer, field As Integer, ByRef value As Long) As Long
        value = 0
        Return 1
    End Function

End Module
