' Builds the summary report as a late-bound Excel workbook with one worksheet per indicator
' classification type, each filled by FillIC, and raises a progress percentage after every sheet.
' It also provides the SQL that selects one type's classifications and reads display strings from
' the language XML file. After the workbook is saved, the Excel process is located through its
' main window and killed.
Imports System.Xml


Partial Public Class DI5_DB_SummaryReport

#Region "Public Methods"

    ''' <summary>
    ''' Removes each listed character rather than replacing it, dots included, so any extension is
    ''' lost: "a/b [c].txt" becomes "ab ctxt".
    ''' </summary>
    Public Function MakeValidFileName(ByVal sFileName As String) As String
        sFileName = Replace(sFileName, "[", "")
        sFileName = Replace(sFileName, "]", "")
        sFileName = Replace(sFileName, ".", "")
        sFileName = Replace(sFileName, "\", "")
        sFileName = Replace(sFileName, "/", "")
        sFileName = Replace(sFileName, "*", "")
        sFileName = Replace(sFileName, Microsoft.VisualBasic.Chr(34), "")
        sFileName = Replace(sFileName, "?", "")
        sFileName = Replace(sFileName, "|", "")
        sFileName = Replace(sFileName, "<", "")
        sFileName = Replace(sFileName, ">", "")
        sFileName = Replace(sFileName, ":", "")
        sFileName = Replace(sFileName, "#", "")
        Return sFileName
    End Function

    '=================================================================
    'makes the summary report: one sheet a classification type, saved to diprop_FileDestination
    '=================================================================
    Public Sub MakeSummaryReport()
        Dim oExcel As Object
        Dim oExlWB As Object
        Dim eICType As ICType
        Dim lxlHandle As Integer

        oExcel = CreateObject("Excel.Application")
        oExlWB = oExcel.Workbooks.Add()
        ' The loop covers all seven ICType values, 0 to 6, so progress reaches 100 on the last
        ' sheet: Theme (3) reports CInt(4 * 100 / 7) = 57.
        For eICType = ICType.Sector To ICType.Convention
            FillIC(eICType, oExlWB.Worksheets.Add())
            RaiseEvent DI_ProcessAt(CInt((eICType + 1) * 100 / 7))
        Next
        oExlWB.SaveAs(msFileDestination)
        oExlWB.Close()

        ' Excel is ended through its window. The Windows calls may fail where there are none, and
        ' the saved report does not depend on them.
        Try
            ' A unique caption lets FindWindow pick this Excel instance's "XLMAIN" window rather
            ' than another open copy of Excel.
            oExcel.Caption = "DI5_DB_SummaryReport " & Guid.NewGuid().ToString()
            lxlHandle = FindWindow("XLMAIN", oExcel.Caption)
            oExcel.Quit()
            ' The process is killed after Quit so it cannot linger in the background.
            Terminate_Excel(lxlHandle)
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "Get Codes"

    Private Function Get_IC_Info_Type(ByVal eICType As ICType) As String
        ' The table name is the database prefix, then the base name, then the language code.
        Dim sSQL As String = "SELECT IC_NID, IC_Parent_NId, IC_GId, IC_Name, IC_Global, IC_Info, IC_Type " & _
                             " FROM " & msDBPrefix & "Indicator_Classifications" & msDBLngCode & _
                             "  WHERE IC_Type='"

        ' Each type maps to a two-letter IC_Type code, so Goal yields "WHERE IC_Type='GL' ORDER BY
        ' IC_Parent_NId, IC_Name".
        Select Case eICType
            Case ICType.Sector
                sSQL = sSQL & "SC"
            Case ICType.CF
                sSQL = sSQL & "CF"
            Case ICType.Convention
                sSQL = sSQL & "CN"
            Case ICType.Goal
                sSQL = sSQL & "GL"
            Case ICType.Institution
                sSQL = sSQL & "IT"
            Case ICType.Source
                sSQL = sSQL & "SR"
            Case ICType.Theme
                sSQL = sSQL & "TH"
        End Select
        sSQL = sSQL & "' ORDER BY IC_Parent_NId, IC_Name"

        Get_IC_Info_Type = sSQL
    End Function

    Friend Function GetLanguageFile() As System.Xml.XmlDocument
        Dim lngFile As New Xml.XmlDocument
        lngFile.Load(msLngFile)
        GetLanguageFile = lngFile
        lngFile = Nothing
    End Function
    Friend Function GetLngStringValue(ByVal p_LngDoc As XmlDocument, ByVal p_Key As String) As String
        ' GetElementById finds elements only through attributes the document declares as IDs, and
        ' the key is upper-cased first, so stored IDs must be upper case.
        GetLngStringValue = p_LngDoc.GetElementById(p_Key.ToUpper).Attributes("value").Value
    End Function
#End Region

#Region "Excel Methods"

    Private Sub Terminate_Excel(ByRef lxlHandle As Integer)
        Const PROCESS_ALL_ACCESS As Int32 = &H1F0FFF
        Dim WPid As Integer, ExHandle As Integer
        Call GetWindowThreadProcessId(lxlHandle, WPid)
        ' A zero handle means the process could not be opened, so nothing is terminated or closed.
        ExHandle = OpenProcess(PROCESS_ALL_ACCESS, False, WPid)
        If ExHandle Then
            Call TerminateProcess(ExHandle, 0)
            Call CloseHandle(ExHandle)
        End If
    End Sub

#End Region

#Region "Private Classes"
    Enum DBType
        ACCESS = 1
        SQL_SERVER = 2
        ORACLE = 3
    End Enum
    ''' <summary>
    ''' MakeSummaryReport loops from Sector to Convention and divides by 7, so these values must
    ''' stay contiguous from 0 to 6.
    ''' </summary>
    Private Enum ICType
        Sector = 0
        Goal = 1
        CF = 2
        Theme = 3
        Source = 4
        Institution = 5
        Convention = 6
    End Enum

    Public Delegate Sub DI_ProcessCompleted(ByVal iProcessAt As Integer)
#End Region
End Class
