Namespace Global.MyNNSvb.cls共通処理

    ''' <summary>
    ''' 日付管理：締日（0 又は 31 は月末）による月の期間と、期首月による年度の期間を求める。
    ''' 締日 20 なら 3月度は 2/21～3/20、3/25 は 4月度。年度は期首月の月度の初日から 12 か月度。
    ''' </summary>
    Public Class cls日付管理
        Public mint週開始 As Integer
        Public mint期首 As Integer
        ''' <summary>
        ''' Values 1–30 close the 月度 on that day; 0 or below and 31 or above mean month-end, as
        ''' fnc月末締 decides.
        ''' </summary>
        Public mint締日 As Integer
        ''' <summary>
        ''' The two inputs in yyyymmdd form; set them before calling Fnc日付範囲取得 or Fnc年月範囲取得, which
        ''' write the four result fields below.
        ''' </summary>
        Public mintStartDate As Integer     'yyyymmdd
        Public mintEndDate As Integer
        Public mintStart月日付 As Integer
        Public mintEnd月日付 As Integer
        Public mintStart年日付 As Integer
        Public mintEnd年日付 As Integer

        ''' <summary>mintStartDate の月度の初日と mintEndDate の月度の末日</summary>
        Public Function Fnc日付範囲取得() As Boolean
            ' With 締日 20 and a start of 3/25, fnc月度 gives the April 月度, and its first day is the
            ' March 月度's last day 3/20 plus one, so 3/21.
            mintStart月日付 = fnc日付(fnc月度初日(fnc月度(fnc日(mintStartDate))))
            mintEnd月日付 = fnc日付(fnc月度末日(fnc月度(fnc日(mintEndDate))))
            Return True
        End Function

        ''' <summary>mintStartDate の年度の初日と mintEndDate の年度の末日</summary>
        Public Function Fnc年月範囲取得() As Boolean
            mintStart年日付 = fnc日付(fnc月度初日(fnc年度初月(fnc日(mintStartDate))))
            ' AddMonths(11) moves from the year's first 月度 to its twelfth, whose last day ends the
            ' year.
            mintEnd年日付 = fnc日付(fnc月度末日(fnc年度初月(fnc日(mintEndDate)).AddMonths(11)))
            Return True
        End Function

        Private Function fnc月末締() As Boolean
            Return mint締日 <= 0 Or mint締日 >= 31
        End Function

        ''' <summary>日付の属する月度（その月の 1 日で表す）</summary>
        Private Function fnc月度(ByVal dtm As Date) As Date
            Dim dtm月 As New Date(dtm.Year, dtm.Month, 1)
            ' Days after the closing day belong to the next month's 月度; with month-end closing
            ' every day stays in its own month.
            If Not fnc月末締() AndAlso dtm.Day > mint締日 Then dtm月 = dtm月.AddMonths(1)
            Return dtm月
        End Function

        Private Function fnc月度末日(ByVal dtm月 As Date) As Date
            Dim intLast As Integer = Date.DaysInMonth(dtm月.Year, dtm月.Month)
            If fnc月末締() Then Return dtm月.AddDays(intLast - 1)
            ' Math.Min clamps the closing day to short months: with 締日 30, February's 月度 ends on
            ' its last day.
            Return dtm月.AddDays(Math.Min(mint締日, intLast) - 1)
        End Function

        Private Function fnc月度初日(ByVal dtm月 As Date) As Date
            ' With 締日 30, the March 月度 starts after February's end (Feb 28) on 3/1, and the April
            ' 月度 starts after 3/30 on 3/31, so consecutive 月度 never overlap or leave gaps.
            Return fnc月度末日(dtm月.AddMonths(-1)).AddDays(1)
        End Function

        Private Function fnc年度初月(ByVal dtm As Date) As Date
            Dim dtm月 As Date = fnc月度(dtm)
            Dim intYear As Integer = dtm月.Year
            ' A 月度 earlier in the calendar than the 期首 month belongs to the year started the
            ' previous calendar year; with 期首 4, a February 月度 goes back one year.
            If dtm月.Month < mint期首 Then intYear -= 1
            Return New Date(intYear, mint期首, 1)
        End Function

        Private Function fnc日(ByVal intDate As Integer) As Date
            ' An integer that is not a real date, such as 0, makes the Date constructor throw.
            Return New Date(intDate \ 10000, (intDate \ 100) Mod 100, intDate Mod 100)
        End Function

        Private Function fnc日付(ByVal dtm As Date) As Integer
            Return dtm.Year * 10000 + dtm.Month * 100 + dtm.Day
        End Function
    End Class

    ''' <summary>四捨五入：mdecInData を mintInKETA 桁に丸めて mdecOutData へ（型 1：0 から遠い方へ）。</summary>
    Public Class cls4Out5in
        Public mdecInData As Decimal
        Public mintInType As Integer
        Public mintInKETA As Integer
        Public mdecOutData As Decimal

        Public Sub sub4Out5In()
            ' AwayFromZero rounds halves outward: with 1 digit, 1.25 becomes 1.3 and -1.25 becomes
            ' -1.3; a negative digit count makes Math.Round throw.
            mdecOutData = Math.Round(mdecInData, mintInKETA, MidpointRounding.AwayFromZero)
        End Sub
    End Class

End Namespace
