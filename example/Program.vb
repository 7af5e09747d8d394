' Makes the summary report of one database: Example SERVER DATABASE USER PASSWORD OUTPUT_FOLDER
Module Program
    ''' <summary>
    ''' WithEvents lets moReport_DI_ProcessAt below handle the report's progress event.
    ''' </summary>
    Private WithEvents moReport As New DI5_DB_SummaryReport

    Sub Main(ByVal args() As String)
        With moReport
            .diprop_DatabaseSource = args(0)
            .diprop_Database_Name = args(1)
            .diprop_Database_User = args(2)
            .diprop_Database_Password = args(3)
            .diprop_Database_Prefix = "UT_"
            .diprop_Database_Language_code = "_en"
            .diprop_LanguageFile = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "English.xml")
            .diprop_FontName = "Arial"
            .diprop_FontSize = 10
            ' MakeValidFileName strips dots, so the extension is added after cleaning the database
            ' name.
            .diprop_FileDestination = IO.Path.Combine(args(4), .MakeValidFileName(args(1)) & ".xls")
            .MakeSummaryReport()
            Console.WriteLine("Saved " & .diprop_FileDestination)
        End With
    End Sub

    ''' <summary>
    ''' Gets CInt((type + 1) * 100 / 7) after each of the seven sheets, for example 14 after the
    ''' first and 100 after the last.
    ''' </summary>
    Private Sub moReport_DI_ProcessAt(ByVal iProcessAt As Integer) Handles moReport.DI_ProcessAt
        Console.WriteLine(iProcessAt & "%")
    End Sub
End Module
