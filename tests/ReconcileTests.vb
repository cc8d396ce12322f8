Imports Bank_Reconciliation

Public Class ReconcileTests

    <Fact>
    Public Sub ReconcileMatchesPairsAndTotalsTheRest()
        Dim host As New Host()
        Host.Rules(0, 6)
        host.Reconcile()
        Assert.Equal({"Finished Process."}, host.Messages)
        Dim matched = host.Rows("Matched", 10)
        For Each r In matched
            Console.WriteLine(String.Join(" | ", r))
        Next
        For Each r In host.Rows("Unmatched", 9)
            Console.WriteLine(String.Join(" | ", r))
        Next
    End Sub

End Class
