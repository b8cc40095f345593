' Tests DailyRecordExporter through its shared members: ExportStationFields turns a Station's
' display list into DisplayColumns, and BuildFieldEntries pairs those columns with a DailyRecord's
' values. DisplayColumns is shared state, so each test sets it first, and Support.vb turns off
' parallel test runs.
Imports NorthernApex.CabineTRACK.Omega
Imports Exporter = App.Holders.DailyRecordExporter

Public Class ExporterTests
    Private Shared Function Door() As DailyRecord
        Return New DailyRecord With {.Bar_Code = "100001", .Wood = "Maple", .Quantity = 2, .Wdth_Dpth = 15.5}
    End Function

    <Fact>
    Public Sub StationFieldsAreExportedWithoutSeparators()
        ' The expected result drops separator entries, the lone dashes and the empty string, and
        ' also skips the entries left as Nothing (DisplayList_08 to _19), while " Wood " keeps its
        ' spaces.
        Exporter.ExportStationFields(New Station With {.DisplayList_01 = "Bar_Code", .DisplayList_02 = " --- ",
            .DisplayList_03 = ",", .DisplayList_04 = "-", .DisplayList_05 = " Wood ", .DisplayList_06 = "",
            .DisplayList_07 = "-", .DisplayList_20 = "Quantity"})
        Assert.Equal(New String() {"Bar_Code", " Wood ", "Quantity"}, Exporter.DisplayColumns)
    End Sub

    <Fact>
    Public Sub MissingStationLeavesNoStaleFields()
        Exporter.ExportStationFields(New Station With {.DisplayList_01 = "Wood"})
        ' Passing Nothing must also clear the "Wood" column that the call above set.
        Exporter.ExportStationFields(Nothing)
        Assert.Empty(Exporter.DisplayColumns)
    End Sub

    <Fact>
    Public Sub FieldEntriesFollowTheStationOrder()
        Exporter.ExportStationFields(New Station With {.DisplayList_01 = "Quantity", .DisplayList_02 = "Bar_Code", .DisplayList_03 = "Wdth_Dpth", .DisplayList_04 = " Wood "})
        Dim entries = Exporter.BuildFieldEntries(Door())
        Assert.Equal(New String() {"Quantity", "Bar_Code", "Wdth_Dpth", " Wood "}, entries.Select(Function(f) f.DisplayName))
        ' 15.5.ToString() uses the current culture, so the exporter's text must come out in that
        ' same culture to match.
        Assert.Equal(New String() {"2", "100001", 15.5.ToString(), "Maple"}, entries.Select(Function(f) f.DisplayValue))
    End Sub

    <Fact>
    Public Sub FieldNamesMatchInAnyCase()
        Assert.Equal("Maple", Exporter.GetFieldValue("wood", Door()))
        Assert.Equal("Maple", Exporter.GetFieldValue("WOOD", Door()))
        Assert.Equal("100001", Exporter.GetFieldValue("bar_CODE", Door()))
    End Sub

    <Fact>
    Public Sub UnknownOrMissingNameGivesEmptyValue()
        Assert.Equal("", Exporter.GetFieldValue("Colour", Door()))
        Assert.Equal("", Exporter.GetFieldValue(Nothing, Door()))
    End Sub
End Class
