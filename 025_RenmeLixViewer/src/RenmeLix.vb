' Wraps native Windows calls that fill a common-controls image list and open WinHelp popups or
' HTML Help, and holds the program's fixed names, its shared runtime state and a family of
' exceptions that carry an error level. CVImageList does not create an image list: it works on a
' handle the caller passes in and adds bitmaps to it, either loaded from a file or copied pixel by
' pixel from a managed Bitmap. CVWinHelper and CVHtmlHelper expose only shared methods; callers
' pass one of their integer topic constants, and the fixed help-file name is supplied for them.
' CVState keeps one shared current instance: each constructor call registers itself, Instance
' returns it, and Dispose clears it only while it is still the current one. Every exception class
' forwards its constructor arguments to CVException, which stores the level.
Imports System.Runtime.InteropServices

''' <summary>
''' Adds bitmaps to a native image list owned by the caller. It never creates or destroys the list,
''' so the handle must stay valid for as long as this object is used.
''' </summary>
Friend Class CVImageList

    ''' <summary>
    ''' The comctl32 image-list calls return the new image's zero-based index, or -1 if the add
    ''' fails.
    ''' </summary>
    Public Declare Auto Function ImageList_Add Lib "comctl32.dll" (ByVal hList As IntPtr, ByVal hbmImage As IntPtr, ByVal hbmMask As IntPtr) As Integer
    Public Declare Auto Function ImageList_AddMasked Lib "comctl32.dll" (ByVal hList As IntPtr, ByVal hbmImage As IntPtr, ByVal crMask As Integer) As Integer
    Public Declare Auto Function ImageList_LoadImage Lib "comctl32.dll" (ByVal hList As IntPtr, ByVal path As IntPtr, ByVal cx As Integer, ByVal cGrow As Integer, ByVal crMask As Integer, ByVal uType As Integer, ByVal uFlags As Integer) As IntPtr
    Public Declare Auto Function ImageList_GetImageCount Lib "comctl32.dll" (ByVal hList As IntPtr) As Integer

    ''' <summary>
    ''' With LR_LOADFROMFILE, LoadImage treats its name argument as a file path instead of a
    ''' resource name, which is why it can be called with a zero module handle.
    ''' </summary>
    Private Const LR_LOADFROMFILE As Integer = &H10
    Private Const IMAGE_BITMAP As Integer = 0

    Public Declare Auto Function CreateCompatibleBitmap Lib "gdi32.dll" (ByVal hDC As IntPtr, ByVal nWidth As Integer, ByVal nHeight As Integer) As IntPtr
    Public Declare Auto Function SetPixel Lib "gdi32.dll" (ByVal hDC As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal crColor As Integer) As Integer
    Public Declare Auto Function CreateCompatibleDC Lib "gdi32.dll" (ByVal hDC As IntPtr) As IntPtr
    Public Declare Auto Function DeleteDC Lib "gdi32.dll" (ByVal hDC As IntPtr) As Integer
    Public Declare Auto Function DeleteObject Lib "gdi32.dll" (ByVal hObj As IntPtr) As Integer
    Public Declare Auto Function SelectObject Lib "gdi32.dll" (ByVal hDC As IntPtr, ByVal hObj As IntPtr) As IntPtr
    Public Declare Auto Function GetDC Lib "user32.dll" (ByVal hWnd As IntPtr) As IntPtr
    ''' <summary>
    ''' The path is declared as IntPtr so that the caller marshals it. With Auto, the pointer from
    ''' StringToHGlobalAuto uses the same platform character set as the LoadImage entry point that
    ''' gets bound.
    ''' </summary>
    Private Declare Auto Function LoadImageFromFile Lib "user32.dll" Alias "LoadImage" (ByVal hInst As IntPtr, ByVal name As IntPtr, ByVal uType As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal fuLoad As Integer) As IntPtr

    ''' <summary>
    ''' Native image-list handle given to the constructor and shared by every call on this object.
    ''' </summary>
    Private _hList As IntPtr
    Public Sub New(ByVal hList As IntPtr)
        _hList = hList
    End Sub
    ''' <summary>
    ''' Asks the native list on each read, so images added to the same handle by other code are
    ''' counted too.
    ''' </summary>
    Public ReadOnly Property Count() As Integer
        Get
            Return ImageList_GetImageCount(_hList)
        End Get
    End Property
    ''' <summary>
    ''' Loads a bitmap file at its real size (cx and cy are 0) and appends it as masked images. If
    ''' the load fails, nothing is added and no exception is raised.
    ''' </summary>
    Sub LoadImage(ByVal sPath As String)
        ' LoadImage needs an unmanaged copy of the path. The copy is kept until after
        ' the call and then freed with FreeHGlobal, the release that matches StringToHGlobalAuto.
        Dim ph As IntPtr = Marshal.StringToHGlobalAuto(sPath)
        Dim i As IntPtr = LoadImageFromFile(IntPtr.Zero, ph, IMAGE_BITMAP, 0, 0, LR_LOADFROMFILE)
        ' A zero handle means LoadImage failed, for example because the file is missing or is not
        ' a bitmap.
        If i.ToInt32 = 0 Then
            Marshal.GetLastWin32Error()
        Else
            ' The list's image width splits the bitmap; magenta pixels become transparent.
            ImageList_AddMasked(_hList, i, &HFF00FF)
            ' The image list keeps its own copy of the added bitmap, so the loaded GDI bitmap is
            ' deleted here to avoid leaking it.
            DeleteObject(i)
        End If
        ' Runs on both branches, so the unmanaged path copy is freed whether or not the load
        ' succeeded.
        Marshal.FreeHGlobal(ph)
    End Sub
    ''' <summary>
    ''' Copies the top-left 16x16 pixels of img into a GDI bitmap and adds it masked, then returns
    ''' the index from ImageList_AddMasked (-1 on failure). img must be at least 16 pixels wide and
    ''' high, or GetPixel throws ArgumentOutOfRangeException.
    ''' </summary>
    Function AddImage(ByVal img As Bitmap) As Integer
        Dim h As IntPtr, hTmp As IntPtr, r As IntPtr

        ' A memory DC based on the screen gives SetPixel a surface to draw into once the new
        ' bitmap is selected.
        h = CreateCompatibleDC(IntPtr.Zero)
        ' The bitmap is made compatible with the screen DC, so it takes the display's colour
        ' format instead of the monochrome format a fresh memory DC would give it.
        hTmp = CreateCompatibleBitmap(GetDC(IntPtr.Zero), 16, 16)
        'create a temporary bitmap and copy pixels 
        r = SelectObject(h, hTmp)
        ' Reads rows y and columns x from 0 to 15. Pixels outside that square are ignored, so a
        ' larger image is cropped and not scaled.
        For y As Integer = 0 To 15
            For x As Integer = 0 To 15
                Dim c As Color = img.GetPixel(x, y)
                ' Packs the colour as a COLORREF, 0x00BBGGRR, and drops alpha. For example, R=255,
                ' G=0, B=255 gives 255 + 0 + 255*65536 = 16711935 = &HFF00FF, which equals the
                ' mask colour, so that pixel turns transparent.
                SetPixel(h, x, y, c.R + (c.G * 256) + (c.B * 256 * 256))
            Next
        Next
        'deselect the bitmap
        SelectObject(h, r)
        ' After the original object is selected back in, hTmp is no longer held by the DC and can
        ' be passed to the image list on its own.
        DeleteDC(h)

        'add the masked bitmap
        Dim idx As Integer = ImageList_AddMasked(_hList, hTmp, &HFF00FF)

        ' The list has copied the pixels, so the temporary bitmap is released after the add.
        DeleteObject(hTmp)

        Return idx
    End Function
End Class
''' <summary>
''' Opens context-sensitive popups from a WinHelp file. Each public integer constant is a context ID
''' that PopupHelp passes as the topic.
''' </summary>
Friend Class CVWinHelper
    ''' <summary>
    ''' Binds the ANSI entry point WinHelpA explicitly. The window handle and data are passed as
    ''' 32-bit integers.
    ''' </summary>
    Public Declare Function WinHelp Lib "User32" Alias "WinHelpA" (ByVal hwnd As Integer, ByVal lpHelpFile As String, ByVal wCommand As Integer, ByVal dwData As Integer) As Integer

    ''' <summary>
    ''' A bare file name with no folder, so the file is found by WinHelp's own lookup rules.
    ''' </summary>
    Public Const CONTEXT_HELPFILE As String = "Scenario_360_WhatsThis.HLP"


    Public Const Start_a_Scenario_360_Analysis As Integer = 501
    Public Const Open_Scenario_360_Help As Integer = 505

    Public Const About As Integer = 1019

    Public Const Insert_Chart_Element As Integer = 525

    Public Const Analysis_New As Integer = 1010
    Public Const Analysis_Save_Analysis_As As Integer = 512
    Public Const Analysis_Load_Template As Integer = 518
    Public Const Analysis_Save_Template As Integer = 519
    Public Const Analysis_Setup_TOC As Integer = 506
    Public Const Analysis_Analysis_TOC As Integer = 513
    Public Const Analysis_Summary As Integer = 507
    Public Const Data_RenmeLix_Data_Center As Integer = 514
    Public Const Start_Scenario_Editing As Integer = 1006
    Public Const View_or_Change_Feature_Attributes As Integer = 1007
    Public Const Data_Dynamic_Updates As Integer = 510
    Public Const Data_Update_Analysis As Integer = 515

    Public Const View_and_Change_Assumption_Values As Integer = 1001
    Public Const List_Indicators As Integer = 1002
    Public Const View_Charts As Integer = 1003
    Public Const Analysis_Diagram As Integer = 517
    Public Const View_Scenario_in_3D As Integer = 504
    Public Const Compare_Scenarios As Integer = 1004
    Public Const Open_or_Save_a_View As Integer = 502
    Public Const Reports_New As Integer = 1013
    Public Const List_Reports As Integer = 1014

    Public Const Alerts_Suspend_Alerts As Integer = 1015
    Public Const Alerts_Run_All As Integer = 1016
    Public Const Alerts_Clear_All As Integer = 1017
    Public Const List_Alerts As Integer = 503

    Public Const Tools_Build_Out_Wizard As Integer = 516
    Public Const Tools_Allocator_Wizard As Integer = 522
    Public Const Tools_License As Integer = 524
    Public Const Tools_Optimizer_Wizard As Integer = 521
    Public Const Tools_TimeScope As Integer = 523

    ''' <summary>
    ''' HELP_CONTEXTPOPUP shows the topic for the given context number in a popup window instead of
    ''' the main help window.
    ''' </summary>
    Public Const HELP_CONTEXTPOPUP As Integer = &H8


    ''' <summary>
    ''' Passes iTopic as the WinHelp data argument. The result of WinHelp is discarded, so a missing
    ''' file or unknown ID does not raise an exception here.
    ''' </summary>
    Public Shared Sub PopupHelp(ByVal hwnd As Integer, ByVal iTopic As Integer)
        WinHelp(hwnd, CONTEXT_HELPFILE, HELP_CONTEXTPOPUP, iTopic)
    End Sub

End Class
''' <summary>
''' Opens topics, the table of contents, the index or the search pane of a compiled HTML Help file
''' through hhctrl.ocx. The numeric constants are context IDs that DisplayTopic passes with
''' HH_HELP_CONTEXT.
''' </summary>
Friend Class CVHtmlHelper

    ''' <summary>
    ''' Mirrors the HH_FTS_QUERY structure that HH_DISPLAY_SEARCH expects by reference. Pack:=1
    ''' keeps the fields in order with no padding between them.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1)>
    Private Structure tagHH_FTS_QUERY
        Public cbStruct As Integer
        Public fUniCodeStrings As Integer
        ''' <summary>
        ''' The LPTStr strings are marshalled as native pointers in the character set chosen by the
        ''' Auto declaration.
        ''' </summary>
        <MarshalAs(UnmanagedType.LPTStr)> Public pszSearchQuery As String
        Public iProximity As Integer
        Public fStemmedSearch As Integer
        Public fTitleOnly As Integer
        Public fExecute As Integer
        <MarshalAs(UnmanagedType.LPTStr)> Public pszWindow As String
    End Structure

    Private Declare Auto Function HtmlHelp Lib "hhctrl.ocx" Alias "HtmlHelp" (ByVal hwndCaller As Integer, ByVal pszFile As String, ByVal uCommand As Integer, ByVal dwData As Integer) As Integer
    ''' <summary>
    ''' Same native HtmlHelp entry point, declared again so that dwData can be passed as a reference
    ''' to the search structure instead of an integer.
    ''' </summary>
    Private Declare Auto Function HtmlHelp2 Lib "hhctrl.ocx" Alias "HtmlHelp" (ByVal hwndCaller As Integer, ByVal pszFile As String, ByVal uCommand As Integer, ByRef dwData As CVHtmlHelper.tagHH_FTS_QUERY) As Integer
    Private Const HH_DISPLAY_TOPIC As Integer = &H0
    Private Const HH_DISPLAY_INDEX As Integer = &H2
    Private Const HH_DISPLAY_TOC As Integer = &H1
    Private Const HH_DISPLAY_SEARCH As Integer = &H3
    ''' <summary>
    ''' HH_HELP_CONTEXT looks up a numeric context ID in the help file's map and opens the topic it
    ''' is mapped to.
    ''' </summary>
    Private Const HH_HELP_CONTEXT As Integer = &HF
    Private Const HH_CLOSE_ALL As Integer = &H12

    Public Const HTML_HELP_FILE As String = "Scenario_360_help.chm"

    ''' <summary>
    ''' Only the integer value reaches HtmlHelp, so the constant names here do not affect which
    ''' topic opens.
    ''' </summary>
    Public Const About_categories As Integer = 1
    Public Const Changing_the_name_or_description_of_an_analysis As Integer = 2
    Public Const Creating_categories As Integer = 3
    Public Const Deleting_an_analysis As Integer = 4
    Public Const About_assumptions As Integer = 5
    Public Const Creating_a_new_assumption As Integer = 6
    Public Const Creating_a_new_assumption_using_an_existing_assumption As Integer = 7
    Public Const Creating_a_numeric_assumption As Integer = 8
    Public Const Creating_a_text_assumption As Integer = 9
    Public Const Creating_an_alert_for_an_assumption As Integer = 10
    Public Const Deleting_an_assumption As Integer = 11
    Public Const Filtering_the_list_of_assumptions As Integer = 12
    Public Const The_assumption_list As Integer = 13
    Public Const About_data As Integer = 14
    Public Const Adding_data_to_an_analysis As Integer = 15
    Public Const Changing_the_name_or_description_of_a_data_layer As Integer = 16
    Public Const Deleting_a_data_layer As Integer = 17
    Public Const Deleting_an_attribute_from_a_data_layer As Integer = 18
    Public Const Filtering_attributes_in_a_data_layer As Integer = 19
    Public Const Making_a_data_layer_dynamic_ As Integer = 20
    Public Const The_data_list As Integer = 21
    Public Const About_scenarios As Integer = 22
    Public Const Changing_the_name_or_description_of_a_scenario As Integer = 23
    Public Const Creating_a_new_scenario As Integer = 24
    Public Const Deleting_a_scenario As Integer = 26
    Public Const About_geodatabases As Integer = 28
    Public Const Creating_a_new_analysis As Integer = 29
    Public Const Creating_a_new_analysis_from_an_existing_map_document_or_analysis As Integer = 30
    Public Const CV_interface As Integer = 32
    Public Const CV_Setup_tab As Integer = 33
    Public Const CV_toolbar As Integer = 34
    Public Const Starting_RenmeLix As Integer = 35
    Public Const Turning_the_RenmeLix_extension_on_off As Integer = 36
    Public Const What_is_RenmeLix As Integer = 37
    Public Const What_is_SiteBuilder_3D As Integer = 38
    Public Const Working_with_the_Category_view As Integer = 39
    Public Const Working_with_the_Tree_view As Integer = 40
    Public Const Exiting_RenmeLix As Integer = 41
    Public Const Saving_an_analysis As Integer = 43
    Public Const Saving_an_analysis_as_a_new_analysis As Integer = 44
    Public Const Saving_your_work As Integer = 45
    Public Const About_attributes As Integer = 46
    Public Const Creating_a_new_attribute As Integer = 47
    Public Const The_attribute_list As Integer = 48
    Public Const About_alerts As Integer = 49
    Public Const Viewing_alert_properties As Integer = 50
    Public Const Clearing_alerts As Integer = 51
    Public Const Running_alerts As Integer = 52
    Public Const Selecting_alerted_features As Integer = 53
    Public Const Viewing_alerts_in_the_map_view As Integer = 54
    Public Const Viewing_all_alerts_in_an_analysis As Integer = 55
    Public Const Changing_the_name_or_description_of_an_alert As Integer = 56
    Public Const Creating_a_new_alert As Integer = 57
    Public Const Creating_a_new_alert_using_an_existing_alert As Integer = 58
    Public Const Deleting_an_alert As Integer = 59
    Public Const Editing_alert_conditions As Integer = 60
    Public Const The_alert_list As Integer = 61
    Public Const Viewing_assumption_properties As Integer = 64
    Public Const About_assumption_slider_bars As Integer = 65
    Public Const Changing_assumption_values As Integer = 66
    Public Const Organizing_assumption_slider_bars As Integer = 67
    Public Const Changing_the_name_or_description_of_an_assumption As Integer = 68
    Public Const Viewing_attribute_properties As Integer = 78
    Public Const Changing_the_name_or_description_of_an_attribute As Integer = 79
    Public Const Creating_a_new_attribute_using_an_existing_attribute As Integer = 81
    Public Const Creating_a_new_dynamic_attribute As Integer = 82
    Public Const Deleting_an_attribute As Integer = 84
    Public Const Filtering_the_list_of_attributes As Integer = 85
    Public Const Saving_views As Integer = 87
    Public Const About_formulas As Integer = 97
    Public Const The_RenmeLix_interface As Integer = 99
    Public Const The_CV_Setup_tab As Integer = 100
    Public Const The_CV_toolbar As Integer = 101
    Public Const Rename_or_delete_a_category As Integer = 109
    Public Const Reordering_categories As Integer = 110
    Public Const About_indicators As Integer = 111
    Public Const Viewing_indicator_properties As Integer = 112
    Public Const Changing_the_name_or_description_of_an_indicator As Integer = 115
    Public Const Creating_a_new_indicator As Integer = 116
    Public Const Creating_a_new_indicator_using_an_existing_indicator As Integer = 117
    Public Const Creating_an_alert_for_an_indicator As Integer = 118
    Public Const Deleting_an_indicator As Integer = 119
    Public Const The_indicator_list As Integer = 120
    Public Const Moving_an_analysis As Integer = 122
    Public Const Viewing_scenario_properties As Integer = 127
    Public Const Choosing_a_layout_for_scenario_comparison As Integer = 128
    Public Const Choosing_what_to_display_for_scenario_comparison As Integer = 129
    Public Const Comparing_scenarios As Integer = 130
    Public Const Synchronizing_map_extents_in_the_comparison_view As Integer = 131
    Public Const The_scenario_list As Integer = 136
    Public Const About_analyses As Integer = 137
    Public Const Viewing_analysis_properties As Integer = 144
    Public Const Organizing_indicators As Integer = 62
    Public Const Changing_the_name_or_subtitle_of_a_chart As Integer = 25
    Public Const Creating_a_chart_for_an_indicator As Integer = 31
    Public Const Creating_a_new_chart As Integer = 63
    Public Const Creating_a_new_chart_using_an_existing_chart As Integer = 69
    Public Const Deleting_a_chart As Integer = 70
    Public Const Displaying_chart_values As Integer = 71
    Public Const Editing_features As Integer = 72
    Public Const Exporting_a_RenmeLix_1_3_scenario As Integer = 73
    Public Const Filtering_the_list_of_indicators As Integer = 74
    Public Const GetFromClosest As Integer = 75
    Public Const Importing_a_RenmeLix_1_3_scenario As Integer = 76
    Public Const MinDistance As Integer = 77
    Public Const Moving_and_resizing_chart_windows As Integer = 42
    Public Const Opening_an_existing_analysis As Integer = 80
    Public Const Organizing_and_displaying_charts As Integer = 83
    Public Const OverlapArea As Integer = 86
    Public Const OverlapWeightedAve As Integer = 88
    Public Const The_chart_list As Integer = 90
    Public Const Transitioning_from_RenmeLix_v_1_3 As Integer = 27
    Public Const Using_where_conditions As Integer = 91
    Public Const Viewing_chart_information As Integer = 92
    Public Const Welcome_to_RenmeLix As Integer = 93
    Public Const What_s_new_in_RenmeLix_2_0 As Integer = 94
    Public Const Data_properties As Integer = 89
    Public Const ESRI_data_and_maps As Integer = 95
    Public Const The_RenmeLix_Data_Center As Integer = 96
    Public Const The_Recent_Analysis_list As Integer = 98
    Public Const Using_the_help_system As Integer = 102
    Public Const Creating_a_chart_that_shows_attribute_values As Integer = 103
    Public Const About_charts As Integer = 104

    ''' <summary>
    ''' These values are the same numbers as CV_interface (32), What_is_SiteBuilder_3D (38) and
    ''' Saving_your_work (45). Because only the number is passed, each pair opens whatever single
    ''' topic the file maps to that number.
    ''' </summary>
    Public Const AngleTo_angle_to_function As Integer = 32
    Public Const NetworkGetFromClosest_network_get_from_closest_function As Integer = 38
    Public Const NetworkMinDistance_minimum_distance_along_a_network_function As Integer = 45


    ''' <summary>
    ''' Context IDs in the 560 to 592 range, used the same way as the lower-numbered ones.
    ''' </summary>
    Public Const Constructing_formulas_using_the_Formula_Editor As Integer = 592
    Public Const Conversion_factors As Integer = 560
    Public Const Viewing_an_analysis_summary As Integer = 561
    Public Const About_creating_attribute_formulas_in_the_Formula_Wizard As Integer = 562
    Public Const About_the_Formula_Wizard As Integer = 563
    Public Const Creating_reports As Integer = 566
    Public Const Setting_dynamic_updates_to_run_automatically_or_manually As Integer = 565
    Public Const About_dynamic_updates As Integer = 564
    Public Const Selecting_an_assumption As Integer = 567
    Public Const Selecting_an_attribute As Integer = 568
    Public Const Selecting_an_indicator As Integer = 569
    Public Const Selecting_a_chart As Integer = 570
    Public Const About_analysis_diagrams As Integer = 583
    Public Const Saving_and_loading_analysis_templates As Integer = 584

    ''' <summary>
    ''' Context IDs in the 400 range for build-out topics, also opened through DisplayTopic.
    ''' </summary>
    Public Const About_build_out As Integer = 400
    Public Const About_density As Integer = 403
    Public Const About_efficiency As Integer = 404
    Public Const Entering_building_information As Integer = 405

    Public Const Saving_settings_during_build_out_analysis_set_up As Integer = 407
    Public Const Setting_up_a_spatial_build_out_analysis As Integer = 409
    Public Const Understanding_floor_area_ratio_FAR As Integer = 411
    Public Const Using_the_Advanced_option As Integer = 412
    Public Const Working_with_residential_commercial_and_mixed_use_buildings As Integer = 414
    Public Const Data_required_to_set_up_a_build_out_analysis As Integer = 415

    ''' <summary>
    ''' Opens a topic by context ID. The caller window passed is 0, so the help window has no owner,
    ''' and the return value is whatever HtmlHelp returns (0 when it fails).
    ''' </summary>
    Public Shared Function DisplayTopic(ByVal iTopic As Integer, Optional ByVal hwndOwner As Integer = 0) As Integer
        Return HtmlHelp(0, HTML_HELP_FILE, HH_HELP_CONTEXT, iTopic)
    End Function

    ''' <summary>
    ''' Opens a topic by page path instead of by ID. For example, sPage "x.htm" builds
    ''' "Scenario_360_help.chm::/x.htm&gt;mainwin".
    ''' </summary>
    Public Shared Function DisplayTopic(ByVal sPage As String) As Integer
        ' The "file::/page>window" form names a page inside the .chm and the window type "mainwin"
        ' defined in it.
        Return HtmlHelp(0, HTML_HELP_FILE & "::/" & sPage & ">mainwin", HH_DISPLAY_TOPIC, 0)
    End Function

    ''' <summary>
    ''' Opens the help viewer on its full-text search pane with an empty query.
    ''' </summary>
    Public Shared Function DisplaySearch(Optional ByVal hwndOwner As Integer = 0) As Integer

        Dim fts_query As New CVHtmlHelper.tagHH_FTS_QUERY

        ' Size of the structure as HtmlHelp reads it. Six 4-byte integers plus two 4-byte string
        ' pointers gives 6*4 + 2*4 = 32.
        fts_query.cbStruct = 32
        ' A nonzero fExecute asks the viewer to run the query right away; here the query is the
        ' empty string.
        fts_query.fExecute = 1
        fts_query.fStemmedSearch = 0
        fts_query.fTitleOnly = 0
        fts_query.fUniCodeStrings = 0
        fts_query.iProximity = 0
        fts_query.pszSearchQuery = ""
        fts_query.pszWindow = ""

        Return HtmlHelp2(0, HTML_HELP_FILE, HH_DISPLAY_SEARCH, fts_query)
    End Function

    ''' <summary>
    ''' Opens the viewer on its contents tab; the data argument is 0 because HH_DISPLAY_TOC needs
    ''' none.
    ''' </summary>
    Public Shared Function DisplayTOC(Optional ByVal hwndOwner As Integer = 0) As Integer
        Return HtmlHelp(0, HTML_HELP_FILE, HH_DISPLAY_TOC, 0)
    End Function

    ''' <summary>
    ''' Opens the viewer on its index tab, with no preset keyword.
    ''' </summary>
    Public Shared Function DisplayIndex(Optional ByVal hwndOwner As Integer = 0) As Integer
        Return HtmlHelp(0, HTML_HELP_FILE, HH_DISPLAY_INDEX, 0)
    End Function

    ''' <summary>
    ''' Closes every help window opened by this process. HH_CLOSE_ALL takes no file, so an empty
    ''' name is passed, and On Error Resume Next lets the call fail without raising an exception.
    ''' </summary>
    Public Shared Sub CloseHtmlHelp()
        On Error Resume Next
        HtmlHelp(0, "", HH_CLOSE_ALL, 0)
    End Sub

End Class
''' <summary>
''' Holds fixed registry key names, value names, file and folder names and dataset names. It reads
''' nothing itself; other code combines these into paths and lookups.
''' </summary>
Public Class CVInfo
    'Registry Keys
    Public Const CVEvalTitle As String = "****EVALUATION****"
    Public Const CVBetaTitle As String = "****BETA****"
    ''' <summary>
    ''' Key path ending in a backslash, so a subkey name can be appended directly.
    ''' </summary>
    Public Const CVRegProductKey As String = "SOFTWARE\RenmeLix\"
    Public Const CVRegDataDirValue As String = "dataDir"

    'S360
    Public Const S360RegProductKey As String = "SOFTWARE\RenmeLix\Scenario 360\2.0"
    Public Const S360RegInstallDirValue As String = "installDir"
    Public Const S360RegTemplateDirValue As String = "TemplateDir"

    Public Const UserRegKey As String = "Volatile Environment"
    Public Const UserRegAppDataValue As String = "APPDATA"

    'File names and extensions
    Public Const CVHistoryName As String = "CVHistory.xml"
    Public Const CVReportsFolder As String = "Reports"
    Public Const CVWebShotsFolder As String = "WebShots"
    Public Const CVBackupFolder As String = "~Backup"
    Public Const CVDataFolder As String = "Data"
    Public Const CV3DFolder As String = "3D"
    Public Const CVImagesFolder As String = "Compare Images"

    Public Const CVBaseName As String = "CVAnalysis"
    ''' <summary>
    ''' Built by concatenation, giving "CVAnalysis.gdb"; the next three names follow the same
    ''' pattern with other extensions.
    ''' </summary>
    Public Const CVFGDBName As String = CVBaseName & ".gdb"
    Public Const CVMxdName As String = CVBaseName & ".mxd"
    Public Const CVMdbName As String = CVBaseName & ".mdb"
    Public Const CVLdbName As String = CVBaseName & ".ldb"
    ''' <summary>
    ''' Does not use CVBaseName, so changing the base name leaves this file name as it is.
    ''' </summary>
    Public Const CVXmlName As String = "CVAnalysisInfo.xml"

    'Defaults
    Public Const DefaultScenarioName As String = "Scenario 1"

    'Table Names
    Public Const CVHistoryDataSetName As String = "CV_HISTORY"
    Public Const CVUnitsName As String = "CVUnits.xml"
    Public Const CVUnitsDataSetName As String = "CV_USER_UNITS"
    Public Const CVConversionsName As String = "CVConversions.xml"
    Public Const CVConversionsDataSetName As String = "CV_USER_CONVERSIONS"

    'Supercalc constants
    Public Const S360_ProgressAnimationAVIFile As String = "S360.avi"

    'CV 1.3 keys for accessing imported scenarios
    Public Const CV13RegProductKey As String = "SOFTWARE\The Zenlavio Family Foundation\RenmeLix(TM)\CVInstall\"
    Public Const CV13InstallDirValue As String = "installDir"

End Class
''' <summary>
''' Runtime state for the program, reached through a shared current instance instead of being passed
''' around.
''' </summary>
Class CVState
    <DebuggerStepThrough()>
    Public Sub New()
        ' Each new instance replaces the shared one, so the most recently constructed instance is
        ' the one Instance returns.
        aState = Me
    End Sub
    <DebuggerStepThrough()>
    Public Shared Function Instance() As CVState
        ' Returns Nothing before any instance is built and after the current one is disposed.
        ' Callers must allow for that.
        Return aState
    End Function
    <DebuggerStepThrough()>
    Public Sub Dispose()
        ' The identity check means disposing an older instance cannot clear a newer one. For
        ' example, after New A, New B and then A.Dispose, Instance still returns B.
        If aState Is Me Then
            aState = Nothing
        End If
    End Sub

#Region "Local Variables"
    ''' <summary>
    ''' Shared across all instances and written only by New and Dispose.
    ''' </summary>
    Private Shared aState As CVState
    Private _isAnalysis As Boolean = False

    ''' <summary>
    ''' Holds the CompactMDBAfterCVEdit setting. This class only stores it and never acts on it.
    ''' </summary>
    Private _bCompactAfterCVEdit As Boolean = False

    Private _sDefaultFolder As String = ""
    Private _sInstallFolder As String = ""
    Private _sApplicationDataFolder As String = ""
    Private _sTemplateFolder As String = ""
    Private _sS360ProgrssAnimationAVI As String = ""

    ''' <summary>
    ''' These fields start with defaults (the RenmeLix distributor, a permanent licence, the
    ''' extension disabled) until their properties are set.
    ''' </summary>
    Private _eDistributor As ecv_Distributors = ecv_Distributors.CVD_RENMELIX
    Private _eLicenseType As ecv_License = ecv_License.Permanent
    Private _bCVExtensionEnabled As Boolean = False
    Private _sMapDocPath As String = ""
    Private _sArcMapActiveMapName As String = ""
    Private _bArcMapActiveMapIsScenario As Boolean = True

    Private _bEditWorkspaceIsCVA As Boolean = False
    Private _sEditMapName As String = ""
    Private _bArcEditingEnabled As Boolean = False

    Private _ContextItem As Object
    Private _ContextFlags As Object
#End Region

#Region "Public Properties"

    'Product and company names
    Public Shared ReadOnly Property CVVersion() As Version
        <DebuggerStepThrough()> Get
            ' Read from the assembly that contains this code, so it reports this library's version
            ' and not the host program's.
            Return System.Reflection.Assembly.GetExecutingAssembly().GetName().Version
        End Get
    End Property
    Public Shared ReadOnly Property ProductName() As String
        <DebuggerStepThrough()> Get
            ' Looked up through ResourceLoader on every read; nothing is cached.
            Return ResourceLoader.LoadString("str_productname")
        End Get
    End Property
    Public Shared ReadOnly Property CompanyName() As String
        <DebuggerStepThrough()> Get
            Return ResourceLoader.LoadString("str_companyname")
        End Get
    End Property

    'Distributor
    Public Property Distributor() As ecv_Distributors
        <DebuggerStepThrough()> Get
            Return _eDistributor
        End Get
        <DebuggerStepThrough()> Set(ByVal value As ecv_Distributors)
            _eDistributor = value
        End Set
    End Property

    'Progress Animation
    Public ReadOnly Property S360ProgressAnimationPath() As String
        <DebuggerStepThrough()> Get
            Return _sS360ProgrssAnimationAVI
        End Get
    End Property

    'License
    Public Property LicenseType() As ecv_License
        <DebuggerStepThrough()> Get
            Return _eLicenseType
        End Get
        <DebuggerStepThrough()> Set(ByVal value As ecv_License)
            _eLicenseType = value
        End Set
    End Property

    'IsAnalysis
    Public Property IsAnalysis() As Boolean
        <DebuggerStepThrough()> Get
            Return _isAnalysis
        End Get
        <DebuggerStepThrough()> Set(ByVal value As Boolean)
            _isAnalysis = value
        End Set
    End Property

    'Compaction after CV modifies the geodatabase
    Public Property CompactMDBAfterCVEdit() As Boolean
        <DebuggerStepThrough()> Get
            Return _bCompactAfterCVEdit
        End Get
        <DebuggerStepThrough()> Set(ByVal value As Boolean)
            _bCompactAfterCVEdit = value
        End Set
    End Property

    'CV Extension Enabled
    Public Property CVExtensionEnabled() As Boolean
        <DebuggerStepThrough()> Get
            Return _bCVExtensionEnabled
        End Get
        <DebuggerStepThrough()> Set(ByVal value As Boolean)
            _bCVExtensionEnabled = value
        End Set
    End Property

    'Windows Context Menu Item
    Public Property ContextItem() As Object
        Get
            Return _ContextItem
        End Get
        Set(ByVal value As Object)
            _ContextItem = value
            _ContextFlags = Nothing
        End Set
    End Property

    'Windows Context Menu Flags
    Public Property ContextFlags() As Object
        Get
            Return _ContextFlags
        End Get
        Set(ByVal value As Object)
            _ContextFlags = value
        End Set
    End Property
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Resets the analysis and editing fields when an analysis closes. Distributor, licence,
    ''' extension flag, folders and context values are left as they are, and
    ''' ArcEditingEnabledChanged is not raised.
    ''' </summary>
    <DebuggerStepThrough()>
    Public Sub AnalysisClosed()

        _isAnalysis = False

        _bArcEditingEnabled = False

        _bEditWorkspaceIsCVA = False
        _sArcMapActiveMapName = ""
        _sEditMapName = ""
    End Sub
#End Region

#Region "Public Events"
    ''' <summary>
    ''' Handlers receive the new enabled value as bEnabled.
    ''' </summary>
    Public Event ArcEditingEnabledChanged(ByVal bEnabled As Boolean)

    Public Event SpatialEditCompleted()
    <DebuggerStepThrough()>
    Public Sub OnSpatialEditCompleted()
        RaiseEvent SpatialEditCompleted()
    End Sub

#End Region
End Class

''' <summary>
''' Base class for the program's exceptions. It cannot be created directly; each subclass passes a
''' message, an optional inner exception and an error level.
''' </summary>
Public MustInherit Class CVException
    Inherits Exception

    ''' <summary>
    ''' Protected, so subclasses can change the level after construction; outside code sees it only
    ''' through the read-only ErrorLevel.
    ''' </summary>
    Protected _ErrorLevel As ecv_ErrorLevel

    ''' <summary>
    ''' Keeps ex as InnerException, so the original error and its stack trace stay available to
    ''' whoever catches this exception.
    ''' </summary>
    Public Sub New(ByVal message As String, ByVal ex As Exception, ByVal level As ecv_ErrorLevel)
        MyBase.New(message, ex)
        _ErrorLevel = level
    End Sub
    Public Sub New(ByVal message As String, ByVal level As ecv_ErrorLevel)
        MyBase.New(message)
        _ErrorLevel = level
    End Sub

    Public ReadOnly Property ErrorLevel() As ecv_ErrorLevel
        Get
            Return _ErrorLevel
        End Get
    End Property

End Class
''' <summary>
''' Like the other subclasses below, it adds nothing beyond its type, which lets callers catch
''' errors by area while still reading ErrorLevel.
''' </summary>
Friend Class AnalysisException
    Inherits CVException

    Public Sub New(ByVal message As String, ByVal ex As Exception, ByVal level As ecv_ErrorLevel)
        MyBase.New(message, ex, level)
    End Sub

    Public Sub New(ByVal message As String, ByVal level As ecv_ErrorLevel)
        MyBase.New(message, level)
    End Sub

End Class
''' <summary>
''' Inside this namespace an unqualified ApplicationException means this class and not
''' System.ApplicationException; it derives from CVException, not from that type.
''' </summary>
Friend Class ApplicationException
    Inherits CVException

    Public Sub New(ByVal message As String, ByVal ex As Exception, ByVal level As ecv_ErrorLevel)
        MyBase.New(message, ex, level)
    End Sub
    Public Sub New(ByVal message As String, ByVal level As ecv_ErrorLevel)
        MyBase.New(message, level)
    End Sub

End Class
Friend Class ArcException
    Inherits CVException

    Public Sub New(ByVal message As String, ByVal ex As Exception, ByVal level As ecv_ErrorLevel)
        MyBase.New(message, ex, level)
    End Sub
    Public Sub New(ByVal message As String, ByVal level As ecv_ErrorLevel)
        MyBase.New(message, level)
    End Sub

End Class
''' <summary>
''' Derives from ArcException, so a catch for ArcException also takes it. Its only constructor has
''' no inner exception.
''' </summary>
Friend Class ArcInvalidFieldsException
    Inherits ArcException

    Public Sub New(ByVal message As String, ByVal level As ecv_ErrorLevel)
        MyBase.New(message, level)
    End Sub

End Class
Friend Class ArcEventsException
    Inherits CVException

    Public Sub New(ByVal message As String, ByVal ex As Exception, ByVal level As ecv_ErrorLevel)
        MyBase.New(message, ex, level)
    End Sub
    Public Sub New(ByVal message As String, ByVal level As ecv_ErrorLevel)
        MyBase.New(message, level)
    End Sub
End Class
Friend Class DataAccessException
    Inherits CVException

    Public Sub New(ByVal message As String, ByVal ex As Exception, ByVal level As ecv_ErrorLevel)
        MyBase.New(message, ex, level)
    End Sub
    Public Sub New(ByVal message As String, ByVal level As ecv_ErrorLevel)
        MyBase.New(message, level)
    End Sub

End Class
Friend Class ErrorException
    Inherits CVException

    Public Sub New(ByVal message As String, ByVal ex As Exception, ByVal level As ecv_ErrorLevel)
        MyBase.New(message, ex, level)
    End Sub
    Public Sub New(ByVal message As String, ByVal level As ecv_ErrorLevel)
        MyBase.New(message, level)
    End Sub
End Class
Friend Class ExtensionException
    Inherits CVException

    Public Sub New(ByVal message As String, ByVal ex As Exception, ByVal level As ecv_ErrorLevel)
        MyBase.New(message, ex, level)
    End Sub
    Public Sub New(ByVal message As String, ByVal level As ecv_ErrorLevel)
        MyBase.New(message, level)
    End Sub
End Class
Friend Class FormsException
    Inherits CVException
    Public Sub New(ByVal message As String, ByVal ex As Exception, ByVal level As ecv_ErrorLevel)
        MyBase.New(message, ex, level)
    End Sub
    Public Sub New(ByVal message As String, ByVal level As ecv_ErrorLevel)
        MyBase.New(message, level)
    End Sub
End Class
Friend Class GuiException
    Inherits CVException

    Public Sub New(ByVal message As String, ByVal ex As Exception, ByVal level As ecv_ErrorLevel)
        MyBase.New(message, ex, level)
    End Sub
    Public Sub New(ByVal message As String, ByVal level As ecv_ErrorLevel)
        MyBase.New(message, level)
    End Sub

End Class
Friend Class UtilitiesException
    Inherits CVException

    Public Sub New(ByVal message As String, ByVal ex As Exception, ByVal level As ecv_ErrorLevel)
        MyBase.New(message, ex, level)
    End Sub
    Public Sub New(ByVal message As String, ByVal level As ecv_ErrorLevel)
        MyBase.New(message, level)
    End Sub

End Class
Friend Class LicenseException
    Inherits CVException

    Public Sub New(ByVal message As String, ByVal ex As Exception, ByVal level As ecv_ErrorLevel)
        MyBase.New(message, ex, level)
    End Sub
    Public Sub New(ByVal message As String, ByVal level As ecv_ErrorLevel)
        MyBase.New(message, level)
    End Sub

End Class
''' <summary>
''' Derives from DataAccessException, so handlers for data-access errors also catch conversion
''' failures.
''' </summary>
Friend Class ConversionException
    Inherits DataAccessException

    Public Sub New(ByVal message As String, ByVal ex As Exception, ByVal level As ecv_ErrorLevel)
        MyBase.New(message, ex, level)
    End Sub
    Public Sub New(ByVal message As String, ByVal level As ecv_ErrorLevel)
        MyBase.New(message, level)
    End Sub
End Class
''' <summary>
''' Follows the same two-constructor pattern as its sibling classes and also derives directly from
''' CVException.
''' </summary>
Friend Class ReportException
    Inherits CVException
    Public Sub New(ByVal message As String, ByVal ex As Exception, ByVal level As ecv_ErrorLevel)
        MyBase.New(message, ex, level)
    End Sub
    Public Sub New(ByVal message As String, ByVal level As ecv_ErrorLevel)
        MyBase.New(message, level)
    End Sub

End Class
