Imports MyNNSvb.cls共通処理

''' <summary>日付管理（締日による月度、期首月による年度）と四捨五入の規則。</summary>
Public Class 日付四捨五入Tests

    Private Shared Function fnc範囲(ByVal int締日 As Integer, ByVal intDate As Integer) As Integer()
        ' The fiscal year starts in month 4, and one day is used as both start and end, so the
        ' ranges are the month period and the year that contain that day.
        Dim obj As New cls日付管理 With {.mint期首 = 4, .mint締日 = int締日, .mintStartDate = intDate, .mintEndDate = intDate}
        ' The date range is worked out before the year-month range, and the test reads results
        ' from both calls.
        obj.Fnc日付範囲取得()
        obj.Fnc年月範囲取得()
        Return {obj.mintStart月日付, obj.mintEnd月日付, obj.mintStart年日付, obj.mintEnd年日付}
    End Function

    <Fact>
    Public Sub 締日20の月度と年度()
        '3/15 は 3月度（2/21～3/20）、年度は 4月度の初日 2023/3/21 から 3月度の末日 2024/3/20 まで
        Assert.Equal({20240221, 20240320, 20230321, 20240320}, fnc範囲(20, 20240315))
        '3/25 は締日を過ぎて 4月度、したがって次の年度
        Assert.Equal({20240321, 20240420, 20240321, 20250320}, fnc範囲(20, 20240325))
    End Sub

    <Fact>
    Public Sub 月末締の月度と年度()
        ' A closing day of 0 gives calendar months: 15 March falls in 1–31 March, and the year
        ' runs from 1 April to 31 March.
        Assert.Equal({20240301, 20240331, 20230401, 20240331}, fnc範囲(0, 20240315))
        ' A closing day of 31 behaves as month end even in February: the leap day 29 February 2024
        ' ends the period.
        Assert.Equal({20240201, 20240229, 20230401, 20240331}, fnc範囲(31, 20240229))
    End Sub

    <Fact>
    Public Sub 四捨五入は0から遠い方へ丸める()
        ' mintInType stays 1 for every case; each tuple is an input, a number of digits, and the
        ' expected result.
        Dim obj As New cls4Out5in With {.mintInType = 1}
        For Each udt In {(2.5D, 0, 3D), (-2.5D, 0, -3D), (0.123455D, 5, 0.12346D), (-0.123454D, 5, -0.12345D)}
            obj.mdecInData = udt.Item1
            obj.mintInKETA = udt.Item2
            obj.sub4Out5In()
            Assert.Equal(udt.Item3, obj.mdecOutData)
        Next
    End Sub

End Class
