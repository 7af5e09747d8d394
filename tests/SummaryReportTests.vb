Imports Xunit

Public Class SummaryReportTests
    <Fact>
    Public Sub MakeValidFileName_DropsWhatAFileNameCannotHold()
        Assert.Equal("My Data 2020", New DI5_DB_SummaryReport().MakeValidFileName("[My] Da/t\a*""?|<>: 2020.#"))
    End Sub
End Class
