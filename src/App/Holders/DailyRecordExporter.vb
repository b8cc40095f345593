' Turns a DailyRecord into an ordered list of name and text pairs for display, based on a
' station's configured column slots. ExportStationFields must run first. It fills the shared
' DisplayColumns list from the station's twenty slots and drops blank and separator entries.
' BuildFieldEntries then walks that list in order and asks GetFieldValue for each column's text,
' which it picks from the record by matching the column name against a fixed set of constants.
' GetDataFolderPath stands apart and builds and caches a data folder path, while failures in
' station loading and field lookup are logged rather than thrown.
Imports NorthernApex
Imports NorthernApex.CabineTRACK.Omega

Namespace App.Holders
Module DailyRecordExporter

    ''' <summary>
    ''' Module-level state shared by every caller. ExportStationFields rewrites it and
    ''' BuildFieldEntries reads it, so entries built before the first export come back empty, and
    ''' any code may change the list between those calls.
    ''' </summary>
    Public DisplayColumns As List(Of String) = New List(Of String)

    Public Function GetDataFolderPath() As String
        ' Static keeps the computed path for the rest of the process, so the special folder,
        ' company name and assembly name are read once, and later calls return the first result
        ' even if those inputs would now differ.
        Static folderPath As String
        If Not folderPath Is Nothing Then Return folderPath

        ' CTX_DB is the Environment.SpecialFolder to start from, and the result has the form
        ' special folder, then CompanyName, then assembly name; the folder is only named here,
        ' never created.
        folderPath = Environment.GetFolderPath(CTX_DB)
        folderPath = IO.Path.Combine(folderPath, My.Application.Info.CompanyName)
        folderPath = IO.Path.Combine(folderPath, Reflection.Assembly.GetExecutingAssembly().GetName().Name)

        Return folderPath
    End Function

    ''' <summary>
    ''' Rebuilds DisplayColumns from the station's twenty display slots. Slot order becomes the
    ''' display order used by BuildFieldEntries.
    ''' </summary>
    Public Sub ExportStationFields(ByVal stationInfo As Station)
        Try
            ' Clearing first means a failure partway through, such as a Nothing stationInfo,
            ' leaves the list empty or partly filled rather than holding the previous station's
            ' columns, because the Catch below does not restore it.
            DisplayColumns.Clear()

            With stationInfo
                DisplayColumns.Add(.DisplayList_01)
                DisplayColumns.Add(.DisplayList_02)
                DisplayColumns.Add(.DisplayList_03)
                DisplayColumns.Add(.DisplayList_04)
                DisplayColumns.Add(.DisplayList_05)
                DisplayColumns.Add(.DisplayList_06)
                DisplayColumns.Add(.DisplayList_07)
                DisplayColumns.Add(.DisplayList_08)
                DisplayColumns.Add(.DisplayList_09)
                DisplayColumns.Add(.DisplayList_10)
                DisplayColumns.Add(.DisplayList_11)
                DisplayColumns.Add(.DisplayList_12)
                DisplayColumns.Add(.DisplayList_13)
                DisplayColumns.Add(.DisplayList_14)
                DisplayColumns.Add(.DisplayList_15)
                DisplayColumns.Add(.DisplayList_16)
                DisplayColumns.Add(.DisplayList_17)
                DisplayColumns.Add(.DisplayList_18)
                DisplayColumns.Add(.DisplayList_19)
                DisplayColumns.Add(.DisplayList_20)
            End With

            Dim removeList As List(Of String) = New List(Of String)

            ' An entry is kept only when it is non-empty and its trimmed text equals none of
            ' CONST_ENUMLine, CONST_Comma or "-"; Nothing, empty and those separator entries are
            ' removed. For example, slots "A", "", "-", "B" leave "A" and "B", while a
            ' whitespace-only slot survives unless it trims to one of the markers.
            For Each columnName As String In DisplayColumns
                If Not String.IsNullOrEmpty(columnName) Then
                    If (columnName.Trim() <> CONST_ENUMLine) AndAlso ((columnName.Trim() <> CONST_Comma) AndAlso (columnName.Trim() <> "-")) Then Continue For
                End If

                ' Matching entries are collected first because removing from DisplayColumns inside
                ' its own For Each would throw.
                removeList.Add(columnName)
            Next

            ' List.Remove drops the first equal item on each call, and every removed occurrence
            ' was added to removeList once, so duplicates such as several empty slots are all
            ' removed. Kept entries are not trimmed, so their surrounding spaces carry into
            ' display names.
            For Each entry As String In removeList
                DisplayColumns.Remove(entry)
            Next

        Catch ex As Exception
            Logger.Log(Logger.LogLevel.Error, GUI_Form_Error, New Object() {ex.ToString()})
        End Try
    End Sub

    ''' <summary>
    ''' Produces one FieldEntry per DisplayColumns entry in slot order, pairing the column name
    ''' exactly as stored with its looked-up text. A repeated column yields repeated entries, and a
    ''' name GetFieldValue cannot match still yields an entry with an empty value instead of being
    ''' skipped.
    ''' </summary>
    Public Function BuildFieldEntries(ByVal record As DailyRecord) As List(Of FieldEntry)
        Dim entries As List(Of FieldEntry) = New List(Of FieldEntry)

        For Each columnName As String In DisplayColumns
            entries.Add(New FieldEntry(columnName, GetFieldValue(columnName, record)))
        Next

        Return entries
    End Function

    ''' <summary>
    ''' Returns String.Empty when the name matches no constant or when the lookup throws. A Nothing
    ''' fieldName makes Trim throw, and that case is logged and likewise returns String.Empty.
    ''' </summary>
    Public Function GetFieldValue(ByVal fieldName As String, ByVal record As DailyRecord) As String
        ' Starting from String.Empty is what makes an unmatched name, or an exception thrown
        ' before assignment, return empty text.
        Dim fieldValue As String = String.Empty

        Try
            ' A Nothing record only fails when a Case matches and reads a member, so an unmatched
            ' name with a Nothing record returns String.Empty without anything being logged.
            With record
                ' The lookup is case-insensitive only for the caller's name, and ignores the spaces
                ' around it. Because fieldName is upper-cased before matching, a constant containing
                ' lowercase letters can never match.
                Select Case fieldName.Trim().ToUpper()
                    ' Cases are tested top to bottom and the first equal constant wins, so if two
                    ' constants held the same text only the earlier field could ever be returned.
                    Case CONST_BarCode : fieldValue = .Bar_Code
                    Case CONST_ListNum : fieldValue = .ListNum
                    Case CONST_KitchenNum : fieldValue = .KitchenNum
                    ' Non-string members are turned into text with ToString or CStr, so the exact
                    ' text depends on each member's own conversion and, for numeric and date
                    ' types, on the current culture.
                    Case CONST_LineNum : fieldValue = .LineNum.ToString()
                    Case CONST_DoorStyle : fieldValue = .Door_Style
                    Case CONST_Profile : fieldValue = .Profile
                    Case CONST_Wood : fieldValue = .Wood
                    Case CONST_Stain : fieldValue = .Stain
                    Case CONST_Descrip : fieldValue = .Descrip
                    Case CONST_Notes : fieldValue = .Notes
                    Case CONST_Quantity : fieldValue = .Quantity.ToString()
                    Case CONST_Thck_Hght : fieldValue = .Thck_Hght.ToString()
                    Case CONST_Wdth_Dpth : fieldValue = .Wdth_Dpth.ToString()
                    Case CONST_Length : fieldValue = .Length.ToString()
                    Case CONST_Sort_Code : fieldValue = .Sort_Code
                    Case CONST_Cab_Nmbr : fieldValue = .Cab_Nmbr.ToString()
                    Case CONST_Raised_Panel_Drawers : fieldValue = CStr(.Raised_Panel_Drawers)
                    Case CONST_Overlay : fieldValue = .Overlay
                    Case CONST_Laminate_Color : fieldValue = .Laminate_Color
                    Case CONST_PanelWidth : fieldValue = .PanelWidth.ToString()
                    Case CONST_PanelHeight : fieldValue = .PanelHeight.ToString()
                    Case CONST_PanelWidth2 : fieldValue = .PanelWidth2.ToString()
                    Case CONST_PanelHeight2 : fieldValue = .PanelHeight2.ToString()
                    Case CONST_Double_Panel_Code : fieldValue = .Double_Panel_Code
                    Case CONST_Bar_Code_LineNum : fieldValue = .Bar_Code_LineNum
                    Case CONST_StationNum : fieldValue = .StationNum.ToString()
                    Case CONST_Scan_Date : fieldValue = .Scan_Date.ToString()
                    Case CONST_Scan_Time : fieldValue = .Scan_Time
                    Case CONST_Print_Precedence : fieldValue = .Print_Precedence.ToString()
                    Case CONST_AR_SQ : fieldValue = .AR_SQ
                    Case CONST_Bar_Code2 : fieldValue = .Bar_Code2
                    Case CONST_visualind : fieldValue = .visualind
                    Case CONST_f_option_01 : fieldValue = .f_option_01
                    Case CONST_f_option_02 : fieldValue = .f_option_02
                    Case CONST_f_option_03 : fieldValue = .f_option_03
                    Case CONST_f_option_04 : fieldValue = .f_option_04
                    Case CONST_f_option_05 : fieldValue = .f_option_05
                    Case CONST_f_option_06 : fieldValue = .f_option_06
                    Case CONST_f_option_07 : fieldValue = .f_option_07
                    Case CONST_f_option_08 : fieldValue = .f_option_08
                    Case CONST_f_option_09 : fieldValue = .f_option_09
                    Case CONST_f_option_10 : fieldValue = .f_option_10
                    Case CONST_f_option_11 : fieldValue = .f_option_11
                    Case CONST_f_option_12 : fieldValue = .f_option_12
                    Case CONST_f_option_13 : fieldValue = .f_option_13
                    Case CONST_f_option_14 : fieldValue = .f_option_14
                    Case CONST_f_option_15 : fieldValue = .f_option_15
                    Case CONST_f_option_16 : fieldValue = .f_option_16
                    Case CONST_f_option_17 : fieldValue = .f_option_17
                    Case CONST_f_option_18 : fieldValue = .f_option_18
                    Case CONST_f_option_19 : fieldValue = .f_option_19
                    Case CONST_f_option_20 : fieldValue = .f_option_20
                    Case CONST_f_option_21 : fieldValue = .f_option_21
                    Case CONST_f_option_22 : fieldValue = .f_option_22
                    Case CONST_f_option_23 : fieldValue = .f_option_23
                    Case CONST_f_note_01 : fieldValue = .f_note_01
                    Case CONST_f_note_02 : fieldValue = .f_note_02
                    Case CONST_f_note_03 : fieldValue = .f_note_03
                    Case CONST_f_note_04 : fieldValue = .f_note_04
                    Case CONST_f_note_05 : fieldValue = .f_note_05
                    Case CONST_f_note_06 : fieldValue = .f_note_06
                    Case CONST_item_class : fieldValue = .item_class
                    Case CONST_cust_no : fieldValue = .cust_no
                    Case CONST_run_no : fieldValue = .run_no.ToString()
                    Case CONST_label_no : fieldValue = .label_no.ToString()
                    Case CONST_s_order : fieldValue = .s_order.ToString()
                    Case CONST_seq : fieldValue = .seq.ToString()
                    Case CONST_comp_type : fieldValue = CStr(.comp_type)
                    Case CONST_more_options : fieldValue = .more_options.ToString()
                    Case CONST_pinner_code : fieldValue = .pinner_code
                    Case CONST_char900 : fieldValue = CStr(.char900)
                    Case CONST_cart : fieldValue = .cart
                    Case CONST_section : fieldValue = .section
                    Case CONST_position : fieldValue = .position
                    Case CONST_orphan : fieldValue = .orphan.ToString()
                    Case CONST_sub2kitchenNum : fieldValue = .sub2kitchenNum
                    Case CONST_create_date : fieldValue = .create_date.ToString()
                    Case CONST_assembly : fieldValue = .assembly
                    Case CONST_pnltype : fieldValue = .pnltype
                    Case CONST_pnlprf : fieldValue = .pnlprf
                    Case CONST_railtype : fieldValue = .railtype
                    Case CONST_stiletype : fieldValue = .stiletype
                    Case CONST_clamp : fieldValue = .clamp.ToString()
                    Case CONST_stilelen : fieldValue = .stilelen.ToString()
                    Case CONST_cab_seq : fieldValue = .cab_seq
                    Case CONST_Prod_list : fieldValue = .Prod_list
                    Case CONST_div : fieldValue = .div
                    Case CONST_area : fieldValue = .area
                    Case CONST_c_type : fieldValue = .c_type
                    Case CONST_cartno : fieldValue = .cartno.ToString()
                    Case CONST_sectionno : fieldValue = .sectionno.ToString()
                    Case CONST_slotno : fieldValue = .slotno.ToString()
                    Case CONST_R4upd : fieldValue = .R4upd.ToString()
                    Case CONST_tag_id : fieldValue = .tag_id
                End Select
            End With

        Catch ex As Exception
            ' Logging instead of rethrowing means a failed lookup shows up as an empty value in
            ' the BuildFieldEntries output rather than stopping the whole list.
            Logger.Log(Logger.LogLevel.Error, GUI_Form_Error, New String() {ex.ToString()})
        End Try

        Return fieldValue
    End Function


    ''' <summary>
    ''' Plain pair of display name and text handed back by BuildFieldEntries; the parameterless
    ''' constructor leaves both properties Nothing.
    ''' </summary>
    Public NotInheritable Class FieldEntry

#Region " Constructors "

        ' basic constructors
        Public Sub New()
        End Sub

        ' extended constructors
        Public Sub New(ByVal displayNameValue As String, ByVal displayValueText As String)
            ' Assigning through the properties stores both values exactly as passed, including
            ' Nothing or untrimmed text, since the setters do no checking.
            Me.DisplayName = displayNameValue
            Me.DisplayValue = displayValueText
        End Sub

#End Region

#Region " Properties "

        Private _displayName As String
        Public Property DisplayName As String
            Get
                Return Me._displayName
            End Get
            Set(ByVal value As String)
                Me._displayName = value
            End Set
        End Property

        Private _displayValue As String
        Public Property DisplayValue As String
            Get
                Return Me._displayValue
            End Get
            Set(ByVal value As String)
                Me._displayValue = value
            End Set
        End Property

#End Region

    End Class

End Module
End Namespace
