''' <summary>
''' Tests the string-shifting helpers: IsEncryptString moves each character by an amount forward or
''' back and overflows outside the byte range, while enCrakPname shifts only the text after
''' &amp;pw=.
''' </summary>
<TestFixture>
Public Class ModuleMainTests

    <Test>
    Public Sub IsEncryptStringShiftsEachCharacterBothWays()
        Assert.AreEqual("m", IsEncryptString("h", 5, True))
        Assert.AreEqual("hij", IsEncryptString("mno", 5, False))
    End Sub

    <Test>
    Public Sub IsEncryptStringThrowsOutsideTheByteRange()
        Assert.Throws(Of OverflowException)(Sub() IsEncryptString("A", 300, True))
    End Sub

    <Test>
    Public Sub EnCrakPnameShiftsOnlyThePartAfterPw()
        Assert.AreEqual("srv&pw=ab", enCrakPname("srv&pw=fg"))
        Assert.AreEqual("&pw=fg", enCrakPname("&pw=fg"))
        Assert.AreEqual("srv", enCrakPname("srv"))
    End Sub

End Class
