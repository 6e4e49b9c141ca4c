<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class GeneralDataTests

    <Fact>
    Public Sub IEEEBytesRoundTrip()
        Dim raw() As Byte = Nothing
        ' Both values are exact in single precision, so the round trip must return them unchanged,
        ' not merely close.
        General.IEEEtoBinary(New Single() {12.5F, -3.25F}, raw)
        Dim back() As Single = Nothing
        General.BinarytoIEEE(raw, back)
        Assert.Equal(New Single() {12.5F, -3.25F}, back)
    End Sub

End Class
