Imports HostRunner
Imports Xunit

' Pellelix.IP (004, 006) and Pellelix.IP.Common (003, 005): the activities and their inline functions.
Public Class DataManipulationTests

    Private Shared Function Run(ByVal activity As String, ByVal ParamArray arguments() As String) As HostResult
        Return Host.Invoke(GetType(Pellelix.IP.ReplaceText).Assembly, activity, arguments)
    End Function

    <Fact>
    Public Sub ReplaceTextAppliesInlineFunctions()
        Dim result = Run("Replace Text", "Input String=hello world", "Pattern=world", "Replacement Text=<@Upper(there)>")
        Assert.Equal("hello THERE", result("Output String"))
        Assert.Equal("Success", result("Replace Result"))
    End Sub

End Class
