' The hardware-key licence check finds no key on this machine and stays in force.
Public Class HardwareKeyTests

    <Fact>
    Public Sub CheckHardwareKeyAnswersFalseWithoutKey()
        Assert.False(General.checkHardwareKey("1D2D", ""))
        Assert.False(General.checkHardwareKey("not hex", ""))
    End Sub

End Class
