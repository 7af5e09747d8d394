Imports Xunit

' The report is made once from the test database that tests/data.sql fills, reached by the settings
' DI5_DB_SERVER, DI5_DB_NAME, DI5_DB_USER and DI5_DB_PASSWORD.
Public Class SummaryReportTests
    Private Shared ReadOnly miProcessAt As New List(Of Integer)
    Private Shared ReadOnly moSheets As Dictionary(Of String, List(Of String)) = MakeReport()

    Private Shared Function NewReport() As DI5_DB_SummaryReport
        Return New DI5_DB_SummaryReport With {
            .diprop_DatabaseSource = If(Environment.GetEnvironmentVariable("DI5_DB_SERVER"), "localhost"),
            .diprop_Database_Name = If(Environment.GetEnvironmentVariable("DI5_DB_NAME"), "di5_test"),
            .diprop_Database_User = If(Environment.GetEnvironmentVariable("DI5_DB_USER"), "di5"),
            .diprop_Database_Password = If(Environment.GetEnvironmentVariable("DI5_DB_PASSWORD"), "di5"),
            .diprop_Database_Prefix = "UT_", .diprop_Database_Language_code = "_en",
            .diprop_LanguageFile = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "English.xml"),
            .diprop_FontName = "Arial", .diprop_FontSize = 10,
            .diprop_FileDestination = IO.Path.GetTempFileName()}
    End Function

    Private Shared Function MakeReport() As Dictionary(Of String, List(Of String))
        Dim oReport = NewReport()
        AddHandler oReport.DI_ProcessAt, Sub(iProcessAt) miProcessAt.Add(iProcessAt)
        oReport.MakeSummaryReport()

        ' The saved workbook: a line "[name]" a sheet, then its rows; sheets are keyed by their title.
        Dim oSheets As New Dictionary(Of String, List(Of String))
        Dim oRows As List(Of String) = Nothing
        For Each sLine In IO.File.ReadAllLines(oReport.diprop_FileDestination)
            If sLine.StartsWith("[") Then
                oRows = New List(Of String)
            Else
                If oRows.Count = 0 Then oSheets(sLine) = oRows
                oRows.Add(sLine)
            End If
        Next
        Return oSheets
    End Function

    <Fact>
    Public Sub MakeValidFileName_DropsWhatAFileNameCannotHold()
        Assert.Equal("My Data 2020", New DI5_DB_SummaryReport().MakeValidFileName("[My] Da/t\a*""?|<>: 2020.#"))
    End Sub

    <Fact>
    Public Sub Report_ListsLeavesSortedAndNumberedAndTheSourcesMissingInformation()
        Assert.Equal({"Sector", "", "",
                      vbTab & "Level 1" & vbTab & "Level 2" & vbTab & "Level 3" & vbTab & "Indicator" & vbTab & "Unit" & vbTab & "Subgroup",
                      "1" & vbTab & "Education" & vbTab & "Literacy",
                      "2" & vbTab & "Health" & vbTab & "Child Health" & vbTab & "Immunization" & vbTab & "DTP3 coverage" & vbTab & "Percent" & vbTab & "Total",
                      "3" & vbTab & "Health" & vbTab & "Nutrition" & vbTab & vbTab & "Underweight" & vbTab & "Percent" & vbTab & "Female"},
                     moSheets("Sector"))
        Dim oSource = moSheets("Source")
        Dim iMissing = oSource.IndexOf(vbTab & "Missing Information")
        Assert.Equal({"Census 2010", "Registry"}, oSource.Skip(iMissing + 1).Select(Function(s) s.Split(vbTab)(1)).OrderBy(Function(s) s))
        Assert.Equal(100, miProcessAt.Last())
    End Sub

    <Fact>
    Public Sub FillIC_KeepsLeavesOnlyOfItsOwnType()
        ' A classification with children gets no row of its own, nor its own indicator; a name that
        ' only starts like a sibling's is still a leaf.
        Assert.DoesNotContain(moSheets("Sector"), Function(s) s.Contains("Life expectancy") OrElse s.EndsWith("Health"))
        Assert.Equal({"1" & vbTab & "Water", "2" & vbTab & "Water Supply"}, moSheets("Theme").Skip(4))
        ' A leaf with no indicator keeps its row, with its indicator cells blank.
        Assert.Equal({"1", "Education", "Literacy"}, moSheets("Sector")(4).Split(vbTab))
        ' Each sheet holds only its own type.
        Assert.Equal({"1" & vbTab & "End Poverty" & vbTab & "Poverty rate" & vbTab & "Percent" & vbTab & "Total"}, moSheets("Goal").Skip(4))
        Assert.Equal(4, moSheets("Conceptual Framework").Count)
    End Sub

    <Fact>
    Public Sub MakeSummaryReport_PassesOnWhatStopsASheet()
        ' Without its language file no sheet can be filled, and no report is saved.
        Dim oReport = NewReport()
        oReport.diprop_LanguageFile = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Missing.xml")
        oReport.diprop_FileDestination = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString())
        Assert.Throws(Of IO.FileNotFoundException)(Sub() oReport.MakeSummaryReport())
        Assert.False(IO.File.Exists(oReport.diprop_FileDestination))
    End Sub
End Class
