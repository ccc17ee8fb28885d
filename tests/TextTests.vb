''' <summary>
''' Pins DbHandle's text conversions to examples. Amounts in Chinese capital figures are checked
''' with 8 as the second argument, including a zero inside a number (1005000 gets one 零), amounts
''' under one yuan and a trailing fen. Quarter and month numbers out of range give "".
''' </summary>
Public Class TextTests
    Private ReadOnly Handle As New DbHandle

    <Fact>
    Public Sub AmountsInChineseCapitalFigures()
        Assert.Equal("壹仟贰佰叁拾肆元伍角整", Handle.TransNumericToChineseCapital(1234.5D, 8))
        Assert.Equal("壹佰万元整", Handle.TransNumericToChineseCapital(1000000D, 8))
        Assert.Equal("壹佰万零伍仟元整", Handle.TransNumericToChineseCapital(1005000D, 8))
        Assert.Equal("伍角整", Handle.TransNumericToChineseCapital(0.5D, 8))
        Assert.Equal("壹拾元零伍分", Handle.TransNumericToChineseCapital(10.05D, 8))
    End Sub

    <Fact>
    Public Sub SqlTextLosesQuotesAndGetsHalfWidthLettersAndDigits()
        ' Commas, brackets and both kinds of quote are removed. Only full-width capitals and
        ' digits become half-width, so ａ and ， stay as they are.
        Assert.Equal("abcdAZ09ａ，", Handle.ReplaceSqlCharacter("a,b(c)'d""ＡＺ０９ａ，"))
        Assert.Equal("SQL2008", Handle.TransWholeCorner("ＳＱＬ２００８"))
    End Sub

    <Fact>
    Public Sub QuarterAndMonthNames()
        Assert.Equal("四季度", Handle.GetQuarter(4))
        Assert.Equal("", Handle.GetQuarter(5))
        Assert.Equal("十二月份", Handle.GetMonthName(12))
        Assert.Equal("", Handle.GetMonthName(0))
    End Sub
End Class
