' Builds an Excel worksheet for one indicator classification hierarchy of the requested type, with
' one row for each indicator-unit-subgroup combination under each leaf classification. It reads
' the classifications into a DataTable and builds each row's path label by joining ancestor names
' with the "{[~-~]}" separator. It then marks the rows that have descendants and queries the IUS
' links of each remaining leaf. Records are gathered as object arrays, copied into a
' two-dimensional block with a header row and serial numbers, written to the sheet in one
' assignment from row 4, then sorted and formatted. The title in cell A1 comes from the language
' file, and a source report adds a list of sources with empty information below the table.
Imports DI5_DB

Partial Public Class DI5_DB_SummaryReport



    '=================================================================
    'procedure used to dispaly information regarcding indicator classification
    '=================================================================
    Private Function FillIC(ByVal eICType As ICType, ByVal oExlWS As Object)
        ' The table holds one row per classification: ID and Parent_ID from the database, LABEL as
        ' the full path from the root joined with "{[~-~]}", and ACT_LABEL as the classification's
        ' own name.
        Dim dt As New System.Data.DataTable
        Dim dcPk(0) As DataColumn
        'setting the column infomarion for these ie each indetifer
        dcPk(0) = dt.Columns.Add("ID", GetType(Integer))
        dcPk(0).Unique = True
        ' A duplicate IC_Nid makes Rows.Add fail, and the error is passed on with the sheet
        ' unfilled.
        dt.PrimaryKey = dcPk
        dt.Columns.Add("Parent_ID", GetType(Integer))
        dt.Columns.Add("LABEL", GetType(String))
        dt.Columns.Add("ACT_LABEL", GetType(String))

        Dim dbCommand As DI5_DB.DataBase
        Dim sArrayString() As String
        Dim rRow As System.Data.DataRow
        Dim rDataRows() As System.Data.DataRow
        Dim rdICLevel As IDataReader
        Dim i As Integer
        Dim x As Integer
        Dim lLevel As Integer
        Dim oSortKeys() As Object
        Dim dvRecords As DataView
        Dim oTemp As Object
        Dim oRecArray As Object
        Dim oRecTemp As Object
        Dim lvExcelRow    As Integer
        Dim lvCol         As Integer
        Dim lvSrNo        As Integer
        Dim lvArrayLength As Integer
        Dim lvLevelLength As Integer
        Dim lvUnitLength As Integer
        Dim lvSubgroupLength As Integer
        Dim lvIndex As Integer

        Dim xDoc As Xml.XmlDocument
        Dim strICX As String

        Dim colRecords As Collection
        '
        Dim rRow1 As DataRowView
        Dim rows As DataTable, drEdit As DataRow, dr As DataRow
        Try
            dbCommand = New DI5_DB.DataBase(meDBType, msDBName, msDBPassword, msDBSource, msDBUser)
            rdICLevel = dbCommand.ExecuteReader(Get_IC_Info_Type(eICType), CommandBehavior.Default)
            While rdICLevel.Read()
                rRow = dt.NewRow()
                ' The parent is looked up only among rows already added, so a child gets a path
                ' label only when its parent came earlier in the reader; otherwise its label is
                ' its own name and it behaves as a root.
                rDataRows = dt.Select("ID=" & rdICLevel.Item("IC_Parent_NID").ToString())

                rRow("ID") = rdICLevel.Item("IC_Nid")
                rRow("Parent_ID") = rdICLevel.Item("IC_Parent_NID")
                rRow("ACT_LABEL") = rdICLevel.Item("IC_Name").ToString()
                'find the parnet row in the table and determine label structure
                If rDataRows.Length > 0 Then
                    'set the level hierarcht in the icarray
                    sArrayString = Split(rDataRows(0).Item("LABEL").ToString(), "{[~-~]}")
                    ' lLevel counts the segments of the deepest parent label, so the deepest label
                    ' has lLevel + 1 segments; for example, child C of parent "A{[~-~]}B" sees 2
                    ' segments, giving lLevel = 2, while a tree of roots only leaves lLevel at 0.
                    If lLevel < sArrayString.Length Then lLevel = sArrayString.Length 'set the maximum depth
                    rRow("LABEL") = rDataRows(0).Item("LABEL").ToString() & "{[~-~]}" & rdICLevel.Item("IC_Name").ToString()
                Else
                    rRow("LABEL") = rdICLevel.Item("IC_Name")
                End If

                dt.Rows.Add(rRow)
            End While

            dt.AcceptChanges()

            ' A row whose label plus the separator starts another row's label has a descendant and
            ' gets Parent_ID -99, so only leaf classifications are queried below. The inner loop
            ' walks a copy, so the edits to dt do not disturb it, and it stops at the first
            ' descendant found.
            rows = dt.Copy
            For Each dr In dt.Rows
                For Each drEdit In rows.Rows
                    If drEdit("LABEL").ToString.StartsWith(dr("LABEL").ToString & "{[~-~]}") Then
                        'edit it   
                        dr("Parent_ID") = "-99"
                        dt.AcceptChanges()
                        Exit For
                    End If
                Next drEdit
            Next dr
            ' The loop below reads dt.Rows, whose order this view sort does not change; the rows
            ' are put in order by the worksheet sort further down.
            dt.DefaultView.Sort = "LABEL" ' sort per the label column
            rdICLevel.Close()
            rdICLevel = Nothing
            sArrayString = Nothing
            'since there is only the label level and no indicator level (the down most level is actually survey label)
            'while designing the array structure no leaves section was thought of we did this hack of converting all the 
            'children with no leaves into paraent for the purspose of the struture.
            lvArrayLength = lLevel + 1 + 3 'indicator,unit,subgroup,trend
            ' Record layout for lLevel = 2: slots 0 to 2 hold the level names, 3 the indicator, 4
            ' the unit and 5 the subgroup, so lvArrayLength is 6.
            lvLevelLength = lLevel + 1
            lvUnitLength = lvLevelLength + 1
            lvSubgroupLength = lvUnitLength + 1
            lvIndex = 0 'this is the position of the actual data abse index of the indicator -1
            colRecords = New Collection
            oTemp = New Object(lvArrayLength - 1) {}
            For i = 0 To dt.Rows.Count - 1
                sArrayString = Split(dt.Rows(i).Item("LABEL").ToString(), "{[~-~]}")


                ' Rows marked -99 have children and produce no records of their own.
                If dt.Rows(i).Item("Parent_ID").ToString() <> "-99" Then
                    'extract the information
                    Try
                        ' The join links IUS to this classification and to the language-suffixed
                        ' indicator, unit and subgroup tables, giving one row per assigned
                        ' indicator-unit-subgroup; the classification ID is concatenated into the
                        ' SQL text.
                        dvRecords = dbCommand.ExtractDataView("SELECT IUS.IUSNId, I.Indicator_Name, U.Unit_Name, SG.Subgroup_val FROM " & msDBPrefix & _
                        "Indicator_Unit_Subgroup IUS, " & msDBPrefix & _
                        "Indicator_Classifications_IUS CIUS, " & msDBPrefix & _
                        "Indicator" & _
                        msDBLngCode & _
                        " I, " & msDBPrefix & _
                        "Unit" & _
                        msDBLngCode & _
                        " U, " & msDBPrefix & _
                        "Subgroup_Vals" & _
                        msDBLngCode & _
                        " SG " & _
                        " WHERE IUS.IUSNId = CIUS.IUSNID AND  " & _
                        " CIUS.IC_NId = " & dt.Rows(i).Item("ID") & " " & _
                        " AND IUS.Indicator_NId=I.Indicator_NId AND IUS.Unit_NId=U.Unit_NId AND IUS.Subgroup_Val_NId=SG.Subgroup_Val_NId")
                    Catch exp As Exception
                        ' A query failure is shown in a message box and then rethrown, so the
                        ' outer Finally still releases the reader, database object and view.
                        MsgBox(exp.Message)
                        Throw
                    End Try

                    If dvRecords.Count > 0 Then
                        For Each rRow1 In dvRecords
                            ' A fresh array is made for each record because the collection holds a
                            ' reference to each array added; level slots past a shallow leaf's own
                            ' segments stay Nothing.
                            oTemp = New Object(lvArrayLength - 1) {}
                            For x = 0 To UBound(sArrayString)
                                oTemp(x) = sArrayString(x)
                            Next

                            oTemp(lvLevelLength) = rRow1.Item("Indicator_Name").ToString()
                            oTemp(lvUnitLength) = rRow1.Item("Unit_Name").ToString()

                            oTemp(lvSubgroupLength) = rRow1.Item("Subgroup_val").ToString()
                            colRecords.Add(oTemp)

                        Next
                    Else
                        'THERE WAS NO ASSIONGMENT HAD TO BE MANIPUALTED A BIT

                        oTemp = New Object(lvArrayLength - 1) {}
                        For x = 0 To UBound(sArrayString)
                            oTemp(x) = sArrayString(x)
                        Next
                        ' A leaf without assignments still gets one record. After the loop x is
                        ' the slot just past the last label segment, so the three empty strings
                        ' land there, which for a leaf shallower than lLevel is a level slot
                        ' rather than the indicator slot.
                        oTemp(x) = ""
                        oTemp(x + 1) = ""
                        oTemp(x + 2) = ""
                        colRecords.Add(oTemp)
                    End If
                End If
            Next

            'here we have the array updated , can start putting it ib the Excel sheet
            xDoc = GetLanguageFile()
            ' The block is one row and one column larger than the records: row 0 holds headers and
            ' column 0 serial numbers, so record slot x goes to column x + 1.
            oRecArray = New Object(colRecords.Count, lvArrayLength) {}
            For x = 0 To lLevel
                oRecArray(0, x + 1) = "Level " & x + 1
            Next
            ' After the loop x is lLevel + 1, so the indicator, unit and subgroup headings fall in
            ' columns lLevel + 2 to lLevel + 4, matching record slots lvLevelLength to
            ' lvSubgroupLength shifted by one.
            oRecArray(0, x + 1) = GetLngStringValue(xDoc, "INDICATOR")
            oRecArray(0, x + 2) = GetLngStringValue(xDoc, "UNIT")
            oRecArray(0, x + 3) = GetLngStringValue(xDoc, "SUBGROUP")


            For i = 1 To colRecords.Count
                ' Collection indexes start at 1, matching data rows 1 to Count of the block.
                oRecArray(i, 0) = i
                For x = 0 To lvArrayLength - 1
                    oRecArray(i, x + 1) = colRecords.Item(i)(x)
                Next
            Next


            ' After the loop i is Count + 1, so rows 4 to Count + 4 and columns 1 to lvArrayLength
            ' + 1 fit the block: headers on row 4, data from row 5. lvExcelRow, set next to Count
            ' + 5, leaves one blank row before the source list.
            oExlWS.Range(oExlWS.Cells(4, 1), oExlWS.Cells(4 + i - 1, lvArrayLength + 1)).Value = oRecArray
            '
            lvExcelRow = 4 + i

            With oExlWS.Range(oExlWS.Cells(4, 1), oExlWS.Cells(4 + i - 1, lvArrayLength + 1)).Font
                .Name = msFontName
            End With

            With oExlWS.Range(oExlWS.Cells(4, 1), oExlWS.Cells(4 + i - 1, lvArrayLength + 1)).Font
                .Size = miFontSize
            End With
            'sort the body
            Try
                ' The sort range starts below the header at row 5 and, since i is Count + 1,
                ' reaches one row past the data; the keys are sheet columns 2 to 4, the first
                ' three level columns. Any error raised by the sort or renumbering is caught and
                ' ignored, leaving the rows as written.
                oRecTemp = oExlWS.Range(oExlWS.Cells(5, 1), oExlWS.Cells(5 + i - 1, lvArrayLength + 1))

                oSortKeys = New Object(2) {}


                oSortKeys(0) = oExlWS.Range(oExlWS.Cells(5, 2), oExlWS.Cells(5 + i - 1, 2))
                oSortKeys(1) = oExlWS.Range(oExlWS.Cells(5, 3), oExlWS.Cells(5 + i - 1, 3))
                oSortKeys(2) = oExlWS.Range(oExlWS.Cells(5, 4), oExlWS.Cells(5 + i - 1, 4))


                oRecTemp.Sort(Key1:=oSortKeys(0), Order1:=Excel.XlSortOrder.xlAscending, _
                              Key2:=oSortKeys(1), Order2:=Excel.XlSortOrder.xlAscending, _
                              Key3:=oSortKeys(2), Order3:=Excel.XlSortOrder.xlAscending, _
                              Header:=Excel.XlYesNoGuess.xlGuess, OrderCustom:=1, MatchCase:=False, _
                              Orientation:=Excel.XlSortOrientation.xlSortColumns, _
                              DataOption1:=Excel.XlSortDataOption.xlSortTextAsNumbers)

                ' Serial numbers move with their rows during the sort, so column 1 of rows 5 to
                ' Count + 4 is rewritten as 1 to Count.
                For lvSrNo = 1 To i - 1
                    oExlWS.cells(lvSrNo + 4, 1) = CStr(lvSrNo)
                Next

            Catch ex As Exception

            Finally
                oRecTemp = Nothing
            End Try


            ' If eICType matches none of these cases, strICX stays Nothing and A1 gets no title
            ' text.
            Select Case eICType
                Case ICType.Sector
                    strICX = GetLngStringValue(xDoc, "SECTOR")
                Case ICType.Goal
                    strICX = GetLngStringValue(xDoc, "GOAL")
                Case ICType.CF
                    strICX = GetLngStringValue(xDoc, "CF")
                Case ICType.Institution
                    strICX = GetLngStringValue(xDoc, "INSTITUTION")
                Case ICType.Theme
                    strICX = GetLngStringValue(xDoc, "THEME")
                Case ICType.Convention
                    strICX = GetLngStringValue(xDoc, "CONVENTION")
                Case ICType.Source
                    strICX = GetLngStringValue(xDoc, "SOURCE")

            End Select

            oExlWS.Cells(1, 1).Value = strICX

            oExlWS.Cells(1, 1).Font.SIZE = 14
            '============

            'update the format
            'this occur coz of msissing data for which the row is skipped
            '=========================
            'FORMATING FOR THE FILLING PART AS SUCH
            oExlWS.Range(oExlWS.Cells(4, 1), oExlWS.Cells(4, lvArrayLength + 1)).Borders.LineStyle = Excel.XlLineStyle.xlContinuous




            ' Borders are set on header row 4 only, across all lvArrayLength + 1 columns.
            oExlWS.Range(oExlWS.Cells(4, 1), oExlWS.Cells(4, lvArrayLength + 1)).Borders.ColorIndex = Excel.XlColorIndex.xlAutomatic

            ' Columns 2 to lLevel + 2 hold the levels and get width 20. After the loop lvCol is
            ' lLevel + 1, so the indicator column lLevel + 3 gets width 40, and the unit and
            ' subgroup columns lLevel + 4 and lLevel + 5 are auto-fitted.
            For lvCol = 0 To lLevel

                oExlWS.Range(oExlWS.Cells(4, lvCol + 1 + 1), oExlWS.Cells(4, lvCol + 1 + 1)).ColumnWidth = 20
            Next

            oExlWS.Range(oExlWS.Cells(4, lvCol + 2), oExlWS.Cells(4, lvCol + 2)).ColumnWidth = 40

            oExlWS.Range(oExlWS.Cells(4, lvCol + 3), oExlWS.Cells(4 + i, lvCol + 4)).Columns.AutoFit()

            ' The collection is emptied so it can be reused for the source list.
            colRecords = New Collection


            'Filling destinct collection if its a source report
            If eICType = ICType.Source Then
                'fill all the sources and determine which source has missing information
                dvRecords = dbCommand.ExtractDataView("SELECT IC_Name " & _
                                    " FROM " & _
                                    msDBPrefix & _
                                    "Indicator_Classifications" & _
                                    msDBLngCode & _
                                    "  WHERE (isnull(IC_Info) or trim(IC_Info)='') AND IC_TYPE='SR' AND IC_PArent_NID<>-1 ")
                ' Sources whose IC_Info is null or blank are listed, skipping rows whose parent is
                ' -1. lvArrayLength becomes 1, so the block has a serial column and a name column.
                lvArrayLength = 1


                ' When no such source exists, nothing is written below the main table.
                If dvRecords.Count > 0 Then
                    For Each rRow1 In dvRecords
                        oTemp = New Object(0) {}
                        oTemp(0) = rRow1.Item("IC_Name").ToString()
                        colRecords.Add(oTemp)

                    Next


                    ' The layout follows the main block: row 0 carries the heading in column 1,
                    ' and each later row holds its serial number and source name.
                    oRecArray = New Object(colRecords.Count, lvArrayLength) {}
                    oRecArray(0, 1) = "Missing Information"

                    'here we have the array updated , can start putting it ib the Excel sheet
                    For i = 1 To colRecords.Count
                        oRecArray(i, 0) = i
                        For x = 0 To lvArrayLength - 1

                            oRecArray(i, 1) = colRecords.Item(i)(x)
                        Next
                    Next
                    ' i ends at Count + 1, so the block covers rows lvExcelRow + 1 to lvExcelRow +
                    ' Count + 1, beginning after the blank row below the main table.
                    oExlWS.Range(oExlWS.Cells(lvExcelRow + 1, 1), oExlWS.Cells(lvExcelRow + 1 + i - 1, lvArrayLength + 1)).Value = oRecArray


                    'update the format
                    'this occur coz of msissing data for which the row is skipped
                    '=========================
                    'FORMATING FOR THE FILLING PART AS SUCH
                    oExlWS.Range(oExlWS.Cells(lvExcelRow + 1, 1), oExlWS.Cells(lvExcelRow + 1 + i - 1, lvArrayLength + 1)).Font.Name = msFontName

                    oExlWS.Range(oExlWS.Cells(lvExcelRow + 1, 1), oExlWS.Cells(lvExcelRow + 1 + i - 1, lvArrayLength + 1)).Font.Size = miFontSize

                End If

            End If
        Finally
            ' Each resource is checked before release because the Try may exit before it was
            ' assigned; on the normal path the reader is already Nothing, since it was closed
            ' after the hierarchy was read.
            If Not IsNothing(rdICLevel) Then
                rdICLevel.Close()
                rdICLevel = Nothing
            End If

            If Not IsNothing(dbCommand) Then
                dbCommand.Dispose()
                dbCommand = Nothing
            End If

            If Not IsNothing(dvRecords) Then
                dvRecords.Dispose()
                dvRecords = Nothing
            End If
        End Try
    End Function


End Class
