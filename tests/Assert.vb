' The few checks the tests make; a failed one throws with what was expected and what was found.
Public Module Assert
    Sub [True](ByVal bValue As Boolean, Optional ByVal sWhat As String = "")
        If Not bValue Then Throw New Exception("expected True " & sWhat)
    End Sub

    Sub [False](ByVal bValue As Boolean, Optional ByVal sWhat As String = "")
        If bValue Then Throw New Exception("expected False " & sWhat)
    End Sub

    Sub Equal(ByVal oExpected As Object, ByVal oActual As Object)
        If TypeOf oExpected Is IEnumerable(Of String) AndAlso TypeOf oActual Is IEnumerable(Of String) Then
            oExpected = String.Join(" | ", CType(oExpected, IEnumerable(Of String)))
            oActual = String.Join(" | ", CType(oActual, IEnumerable(Of String)))
        End If
        If Not Object.Equals(oExpected, oActual) Then Throw New Exception("expected <" & Convert.ToString(oExpected) & "> but found <" & Convert.ToString(oActual) & ">")
    End Sub
End Module
