''' <summary>
''' 日付管理。締日で区切った月（締日 0 または 28 以上は月末締め）と、期首月から始まる
''' 十二か月の年度の範囲を yyyymmdd で求める。
''' </summary>
Public Class Cls日付管理

    Public mint週開始 As Integer
    Public mint期首 As Integer
    Public mint締日 As Integer
    Public mintStartDate As Integer
    Public mintEndDate As Integer
    Public mintStart月日付 As Integer
    Public mintEnd月日付 As Integer
    Public mintStart年日付 As Integer
    Public mintEnd年日付 As Integer

    ''' <summary>mintStartDate～mintEndDate が正しい日付で、順序が正しければ True。</summary>
    Public Function Fnc日付範囲取得() As Boolean
        Dim datFrom, datTo As Date
        ' Both ends must be valid eight-digit dates; equal dates count as a valid range.
        If Not fnc日付変換(mintStartDate, datFrom) OrElse Not fnc日付変換(mintEndDate, datTo) Then Return False
        Return datFrom <= datTo
    End Function

    ''' <summary>mintStartDate を含む締め月と年度の範囲を求める。</summary>
    Public Function Fnc年月範囲取得() As Boolean
        Dim dat As Date
        If Not fnc日付変換(mintStartDate, dat) Then Return False

        ' 締め月は締日の翌日から始まり、終わりの日の年月で呼ぶ。
        Dim dat月 As New Date(dat.Year, dat.Month, 1)
        ' With 締日 20 and a start date on day 25 of some month, the period moves to the next month.
        ' It then runs from day 21 of the start date's month to day 20 of the following month.
        If mint締日 > 0 AndAlso mint締日 < 28 AndAlso dat.Day > mint締日 Then dat月 = dat月.AddMonths(1)
        mintStart月日付 = fnc月初(dat月)
        mintEnd月日付 = fnc月末(dat月)

        ' With 期首 4 and a period in month 2, the year starts in April of the previous calendar
        ' year and ends eleven months later, in March. mint期首 must be 1 to 12, or New Date throws.
        Dim dat年 As New Date(dat月.Year, mint期首, 1)
        If dat月.Month < mint期首 Then dat年 = dat年.AddYears(-1)
        mintStart年日付 = fnc月初(dat年)
        mintEnd年日付 = fnc月末(dat年.AddMonths(11))
        Return True
    End Function

    Private Function fnc月末(ByVal dat月 As Date) As Integer
        ' Day 1 to 27 exists in every month, so building the closing date cannot fail.
        If mint締日 > 0 AndAlso mint締日 < 28 Then Return CInt(New Date(dat月.Year, dat月.Month, mint締日).ToString("yyyyMMdd"))
        Return CInt(dat月.AddMonths(1).AddDays(-1).ToString("yyyyMMdd"))
    End Function

    Private Function fnc月初(ByVal dat月 As Date) As Integer
        ' With 締日 20 and month M, the result is day 20 of the previous month plus one day, which
        ' is day 21 of the previous month.
        If mint締日 > 0 AndAlso mint締日 < 28 Then Return CInt(New Date(dat月.Year, dat月.Month, mint締日).AddMonths(-1).AddDays(1).ToString("yyyyMMdd"))
        Return CInt(dat月.ToString("yyyyMMdd"))
    End Function

    Private Function fnc日付変換(ByVal intDate As Integer, ByRef dat As Date) As Boolean
        ' Returns False for text that is not exactly eight digits forming a real date, such as
        ' month 13. The current culture is used.
        Return Date.TryParseExact(CStr(intDate), "yyyyMMdd", Nothing, Globalization.DateTimeStyles.None, dat)
    End Function

End Class
