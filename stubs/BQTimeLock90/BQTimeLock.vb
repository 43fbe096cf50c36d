' Stand-in for BQTimeLock90Net, the managed time-lock (trial and evaluation) library of the
' program. It holds only the member the program calls. No licence, key, date or setting passes
' it: CheckTimeLock always answers 1, which the program treats as a refusal.
Namespace BQTimeLock90Net

    Public Class BQTimeLock

        ''' <summary>Always refuses: returns 1 (neither 0 = licensed nor 999/1000 = evaluation).</summary>
        Public Function CheckTimeLock(ByVal CoName As String, ByVal ProdCode As String, ByVal AppendChars As String, _
                                      ByVal ProdName As String, ByVal HelpFilePath As String, ByVal Tries As Integer, _
                                      ByVal Days As Integer, ByVal RegKey As String, ByVal LicKey As String) As Integer
            Return 1
        End Function

    End Class

End Namespace
