' Stand-in for the maker's OMEGA data models: the constants, station, daily record, tag
' observation and host reply types the program reads.
Namespace NorthernApex.CabineTRACK.Omega

    Public Module OmegaConstants

        ' Names of the DailyRecord fields, upper-cased, as matched by DailyRecordExporter.
        Public Const CONST_BarCode As String = "BAR_CODE"
        Public Const CONST_ListNum As String = "LISTNUM"
        Public Const CONST_KitchenNum As String = "KITCHENNUM"
        Public Const CONST_LineNum As String = "LINENUM"
        Public Const CONST_DoorStyle As String = "DOOR_STYLE"
        Public Const CONST_Profile As String = "PROFILE"
        Public Const CONST_Wood As String = "WOOD"
        Public Const CONST_Stain As String = "STAIN"
        Public Const CONST_Descrip As String = "DESCRIP"
        Public Const CONST_Notes As String = "NOTES"
        Public Const CONST_Quantity As String = "QUANTITY"
        Public Const CONST_Thck_Hght As String = "THCK_HGHT"
        Public Const CONST_Wdth_Dpth As String = "WDTH_DPTH"
        Public Const CONST_Length As String = "LENGTH"
        Public Const CONST_Sort_Code As String = "SORT_CODE"
        Public Const CONST_Cab_Nmbr As String = "CAB_NMBR"
        Public Const CONST_Raised_Panel_Drawers As String = "RAISED_PANEL_DRAWERS"
        Public Const CONST_Overlay As String = "OVERLAY"
        Public Const CONST_Laminate_Color As String = "LAMINATE_COLOR"
        Public Const CONST_PanelWidth As String = "PANELWIDTH"
        Public Const CONST_PanelHeight As String = "PANELHEIGHT"
        Public Const CONST_PanelWidth2 As String = "PANELWIDTH2"
        Public Const CONST_PanelHeight2 As String = "PANELHEIGHT2"
        Public Const CONST_Double_Panel_Code As String = "DOUBLE_PANEL_CODE"
        Public Const CONST_Bar_Code_LineNum As String = "BAR_CODE_LINENUM"
        Public Const CONST_StationNum As String = "STATIONNUM"
        Public Const CONST_Scan_Date As String = "SCAN_DATE"
        Public Const CONST_Scan_Time As String = "SCAN_TIME"
        Public Const CONST_Print_Precedence As String = "PRINT_PRECEDENCE"
        Public Const CONST_AR_SQ As String = "AR_SQ"
        Public Const CONST_Bar_Code2 As String = "BAR_CODE2"
        Public Const CONST_visualind As String = "VISUALIND"
        Public Const CONST_f_option_01 As String = "F_OPTION_01"
        Public Const CONST_f_option_02 As String = "F_OPTION_02"
        Public Const CONST_f_option_03 As String = "F_OPTION_03"
        Public Const CONST_f_option_04 As String = "F_OPTION_04"
        Public Const CONST_f_option_05 As String = "F_OPTION_05"
        Public Const CONST_f_option_06 As String = "F_OPTION_06"
        Public Const CONST_f_option_07 As String = "F_OPTION_07"
        Public Const CONST_f_option_08 As String = "F_OPTION_08"
        Public Const CONST_f_option_09 As String = "F_OPTION_09"
        Public Const CONST_f_option_10 As String = "F_OPTION_10"
        Public Const CONST_f_option_11 As String = "F_OPTION_11"
        Public Const CONST_f_option_12 As String = "F_OPTION_12"
        Public Const CONST_f_option_13 As String = "F_OPTION_13"
        Public Const CONST_f_option_14 As String = "F_OPTION_14"
        Public Const CONST_f_option_15 As String = "F_OPTION_15"
        Public Const CONST_f_option_16 As String = "F_OPTION_16"
        Public Const CONST_f_option_17 As String = "F_OPTION_17"
        Public Const CONST_f_option_18 As String = "F_OPTION_18"
        Public Const CONST_f_option_19 As String = "F_OPTION_19"
        Public Const CONST_f_option_20 As String = "F_OPTION_20"
        Public Const CONST_f_option_21 As String = "F_OPTION_21"
        Public Const CONST_f_option_22 As String = "F_OPTION_22"
        Public Const CONST_f_option_23 As String = "F_OPTION_23"
        Public Const CONST_f_note_01 As String = "F_NOTE_01"
        Public Const CONST_f_note_02 As String = "F_NOTE_02"
        Public Const CONST_f_note_03 As String = "F_NOTE_03"
        Public Const CONST_f_note_04 As String = "F_NOTE_04"
        Public Const CONST_f_note_05 As String = "F_NOTE_05"
        Public Const CONST_f_note_06 As String = "F_NOTE_06"
        Public Const CONST_item_class As String = "ITEM_CLASS"
        Public Const CONST_cust_no As String = "CUST_NO"
        Public Const CONST_run_no As String = "RUN_NO"
        Public Const CONST_label_no As String = "LABEL_NO"
        Public Const CONST_s_order As String = "S_ORDER"
        Public Const CONST_seq As String = "SEQ"
        Public Const CONST_comp_type As String = "COMP_TYPE"
        Public Const CONST_more_options As String = "MORE_OPTIONS"
        Public Const CONST_pinner_code As String = "PINNER_CODE"
        Public Const CONST_char900 As String = "CHAR900"
        Public Const CONST_cart As String = "CART"
        Public Const CONST_section As String = "SECTION"
        Public Const CONST_position As String = "POSITION"
        Public Const CONST_orphan As String = "ORPHAN"
        Public Const CONST_sub2kitchenNum As String = "SUB2KITCHENNUM"
        Public Const CONST_create_date As String = "CREATE_DATE"
        Public Const CONST_assembly As String = "ASSEMBLY"
        Public Const CONST_pnltype As String = "PNLTYPE"
        Public Const CONST_pnlprf As String = "PNLPRF"
        Public Const CONST_railtype As String = "RAILTYPE"
        Public Const CONST_stiletype As String = "STILETYPE"
        Public Const CONST_clamp As String = "CLAMP"
        Public Const CONST_stilelen As String = "STILELEN"
        Public Const CONST_cab_seq As String = "CAB_SEQ"
        Public Const CONST_Prod_list As String = "PROD_LIST"
        Public Const CONST_div As String = "DIV"
        Public Const CONST_area As String = "AREA"
        Public Const CONST_c_type As String = "C_TYPE"
        Public Const CONST_cartno As String = "CARTNO"
        Public Const CONST_sectionno As String = "SECTIONNO"
        Public Const CONST_slotno As String = "SLOTNO"
        Public Const CONST_R4upd As String = "R4UPD"
        Public Const CONST_tag_id As String = "TAG_ID"

        ' Separator entries a station's display list may hold.
        Public Const CONST_Comma As String = ","
        Public Const CONST_ENUMLine As String = "---"

        ' Format string for form errors; takes one argument.
        Public Const GUI_Form_Error As String = "Form error: {0}"

        ' Base folder for the program's data.
        Public Const CTX_DB As Environment.SpecialFolder = Environment.SpecialFolder.ApplicationData

    End Module

    Public Class Station
        Public Number As Integer
        Public Name As String
        Public DisplayList_01 As String
        Public DisplayList_02 As String
        Public DisplayList_03 As String
        Public DisplayList_04 As String
        Public DisplayList_05 As String
        Public DisplayList_06 As String
        Public DisplayList_07 As String
        Public DisplayList_08 As String
        Public DisplayList_09 As String
        Public DisplayList_10 As String
        Public DisplayList_11 As String
        Public DisplayList_12 As String
        Public DisplayList_13 As String
        Public DisplayList_14 As String
        Public DisplayList_15 As String
        Public DisplayList_16 As String
        Public DisplayList_17 As String
        Public DisplayList_18 As String
        Public DisplayList_19 As String
        Public DisplayList_20 As String
        Public ErrMsg As String
    End Class

    Public Class DailyRecord
        Public Bar_Code As String
        Public ListNum As String
        Public KitchenNum As String
        Public LineNum As Integer
        Public Door_Style As String
        Public Profile As String
        Public Wood As String
        Public Stain As String
        Public Descrip As String
        Public Notes As String
        Public Quantity As Integer
        Public Thck_Hght As Double
        Public Wdth_Dpth As Double
        Public Length As Double
        Public Sort_Code As String
        Public Cab_Nmbr As Integer
        Public Raised_Panel_Drawers As Boolean
        Public Overlay As String
        Public Laminate_Color As String
        Public PanelWidth As Double
        Public PanelHeight As Double
        Public PanelWidth2 As Double
        Public PanelHeight2 As Double
        Public Double_Panel_Code As String
        Public Bar_Code_LineNum As String
        Public StationNum As Integer
        Public Scan_Date As Date
        Public Scan_Time As String
        Public Print_Precedence As Integer
        Public AR_SQ As String
        Public Bar_Code2 As String
        Public visualind As String
        Public f_option_01 As String
        Public f_option_02 As String
        Public f_option_03 As String
        Public f_option_04 As String
        Public f_option_05 As String
        Public f_option_06 As String
        Public f_option_07 As String
        Public f_option_08 As String
        Public f_option_09 As String
        Public f_option_10 As String
        Public f_option_11 As String
        Public f_option_12 As String
        Public f_option_13 As String
        Public f_option_14 As String
        Public f_option_15 As String
        Public f_option_16 As String
        Public f_option_17 As String
        Public f_option_18 As String
        Public f_option_19 As String
        Public f_option_20 As String
        Public f_option_21 As String
        Public f_option_22 As String
        Public f_option_23 As String
        Public f_note_01 As String
        Public f_note_02 As String
        Public f_note_03 As String
        Public f_note_04 As String
        Public f_note_05 As String
        Public f_note_06 As String
        Public item_class As String
        Public cust_no As String
        Public run_no As Integer
        Public label_no As Integer
        Public s_order As Integer
        Public seq As Integer
        Public comp_type As Char
        Public more_options As Boolean
        Public pinner_code As String
        Public char900 As Char
        Public cart As String
        Public section As String
        Public position As String
        Public orphan As Boolean
        Public sub2kitchenNum As String
        Public create_date As Date
        Public assembly As String
        Public pnltype As String
        Public pnlprf As String
        Public railtype As String
        Public stiletype As String
        Public clamp As Integer
        Public stilelen As Double
        Public cab_seq As String
        Public Prod_list As String
        Public div As String
        Public area As String
        Public c_type As String
        Public cartno As Integer
        Public sectionno As Integer
        Public slotno As Integer
        Public R4upd As Boolean
        Public tag_id As String
    End Class

    Public Class TagObservation

        Public Enum ObservationType
            Read
            Write
        End Enum

        Public ReadOnly ObservedAt As DateTime
        Public ReadOnly TagId As String
        Public ReadOnly Antenna As Integer
        Public ReadOnly LastSeen As DateTime
        Public ReadOnly Rssi As Integer
        Public ReadOnly ReadCount As Integer
        Public ReadOnly Type As ObservationType

        Public Sub New(observedAt As DateTime, tagId As String, antenna As Integer, lastSeen As DateTime, rssi As Integer, readCount As Integer, type As ObservationType)
            Me.ObservedAt = observedAt
            Me.TagId = tagId
            Me.Antenna = antenna
            Me.LastSeen = lastSeen
            Me.Rssi = rssi
            Me.ReadCount = readCount
            Me.Type = type
        End Sub

        ' One tab-separated line.
        Public Overrides Function ToString() As String
            Return String.Join(vbTab, ObservedAt.ToString("o"), TagId, Antenna.ToString(), LastSeen.ToString("o"), Rssi.ToString(), ReadCount.ToString(), Type.ToString())
        End Function

    End Class

    Public Enum PostResult
        None
        Success
        Failed
        Rejected
    End Enum

    Public Class AuthenticationReply
        Public HasError As Boolean
        Public ErrMsg As String
        Public AssignedStationNumber As Integer
    End Class

    Public NotInheritable Class SupportedHardware
        ' Scanner model name.
        Public Const SymbolStingerII As String = "STI-II"
    End Class

End Namespace
