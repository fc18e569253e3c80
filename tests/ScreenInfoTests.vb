<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class ScreenInfoTests
    <Fact>
    Public Sub GetScreenInfo_names_the_primary_Xvfb_screen()
        Dim info As XElement = XElement.Parse(New talrarelScreenInfo().GetScreenInfo())

        ' Exactly one Screen element must be marked primary, since Single fails on none or
        ' several; the values are compared as text.
        Dim primary As XElement = info.<Screen>.Single(Function(s) s.<Primary>.Value = "True")
        Assert.Equal("1280", primary.<Width>.Value)
        Assert.Equal("1024", primary.<Height>.Value)
        Assert.Equal("True", primary.<CurrentScreen>.Value)
    End Sub
End Class
