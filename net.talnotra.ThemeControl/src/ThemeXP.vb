' Declares P/Invoke bindings to the Windows visual styles API in uxtheme.dll, plus one comctl32
' call and two GDI calls, along with the structures and numeric constants those calls take. A
' caller first checks IsSupported, then opens a theme handle for a window with OpenThemeData and a
' class name. It passes part and state ids from the enums below to drawing and measuring functions
' such as DrawThemeBackground and GetThemePartSize, and finally releases the handle with
' CloseThemeData. RECT and SIZE carry geometry in and out by reference. The class holds no state:
' every member is Shared, Const or a nested type, so each theme handle and its lifetime belong to
' the caller.
Imports System.Drawing
Imports System.Runtime.InteropServices

'/ <summary>
'/ Handles theming on Windows XP Systems for Non .Net controls
'/ </summary>

Public NotInheritable Class ThemeXP
    ''' <summary>
    ''' Windows sends this message to a window when the system theme or visual style changes. Theme
    ''' handles opened before the change should be closed with CloseThemeData and opened again,
    ''' because part sizes, colours and bitmaps may all differ afterwards.
    ''' </summary>
    Public Const WM_THEMECHANGED As Integer = &H31A
#Region "Theme Control Externals"
    ' This signature changed with Windows XP SP1
    ' Use InitCommonControls to ensure functionality under Win98
    <DllImport("comctl32.dll", CharSet:=CharSet.Auto)> _
    Public Shared Sub InitCommonControls()
    End Sub

    ''' <summary>
    ''' Both this function and IsAppThemed return a Win32 BOOL, which the default marshalling maps
    ''' to Boolean. Calling either one throws DllNotFoundException on systems that have no
    ''' uxtheme.dll, which is why IsSupported checks the OS version before calling them.
    ''' </summary>
    <DllImport("UxTheme.dll", CharSet:=CharSet.Auto)> _
    Public Shared Function IsThemeActive() As Boolean
    End Function

    <DllImport("UxTheme.dll", CharSet:=CharSet.Auto)> _
    Public Shared Function IsAppThemed() As Boolean
    End Function

    ''' <summary>
    ''' Returns a theme handle for the window, or IntPtr.Zero when no visual style applies or none
    ''' of the listed classes is known. The class list may name several classes separated by
    ''' semicolons, and the first one that matches is used. The class chosen here decides how the
    ''' part and state numbers passed later are read.
    ''' </summary>
    <DllImport("uxtheme.dll", CharSet:=CharSet.Unicode)> _
    Public Shared Function OpenThemeData(ByVal hwnd As IntPtr, ByVal pszClassList As String) As IntPtr
    End Function

    ''' <summary>
    ''' Releases a handle from OpenThemeData, and returns an HRESULT as an Integer. Every handle
    ''' that is opened should be closed exactly once; a handle must not be used after it is closed.
    ''' </summary>
    <DllImport("uxtheme.dll", CharSet:=CharSet.Unicode)> _
    Public Shared Function CloseThemeData(ByVal hTheme As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' Paints the part and state into the device context within pRect. Because pClipRect is
    ''' declared ByRef, a RECT must always be supplied. Passing the same rectangle as pRect clips
    ''' the output to the drawing area. The result is an HRESULT, and S_OK means success.
    ''' </summary>
    <DllImport("uxtheme.dll", CharSet:=CharSet.Unicode)> _
    Public Shared Function DrawThemeBackground(ByVal hTheme As IntPtr, ByVal lHDC As IntPtr, ByVal iPartId As Integer, ByVal iStateId As Integer, ByRef pRect As RECT, ByRef pClipRect As RECT) As Integer
    End Function

    ''' <summary>
    ''' Fills prc on hdc with whatever the parent of hwnd would paint there. Drawing this first lets
    ''' a part that has transparent or rounded edges show the parent's background behind it rather
    ''' than stale pixels.
    ''' </summary>
    <DllImport("uxtheme.dll", CharSet:=CharSet.Unicode)> _
    Public Shared Function DrawThemeParentBackground(ByVal hwnd As IntPtr, ByVal hdc As IntPtr, ByRef prc As RECT) As Integer
    End Function

    ''' <summary>
    ''' Given the outer bounds of a part in pBoundingRect, writes into pContentRect the inner area
    ''' left over after the part's borders and margins. Text and icons should be laid out inside
    ''' that inner rectangle.
    ''' </summary>
    <DllImport("uxtheme.dll", CharSet:=CharSet.Unicode)> _
    Public Shared Function GetThemeBackgroundContentRect(ByVal hTheme As IntPtr, ByVal hdc As IntPtr, ByVal iPartId As Integer, ByVal iStateId As Integer, ByRef pBoundingRect As RECT, ByRef pContentRect As RECT) As Integer
    End Function

    ''' <summary>
    ''' Draws pszText in the part's themed font and colour. An iCharCount of -1 means the whole
    ''' string is drawn. dwTextFlag takes DrawTextFlags values combined with Or, and dwTextFlags2 is
    ''' either NULL or DTT_GRAYED.
    ''' </summary>
    <DllImport("uxtheme.dll", CharSet:=CharSet.Unicode)> _
    Public Shared Function DrawThemeText(ByVal hTheme As IntPtr, ByVal hdc As IntPtr, ByVal iPartId As Integer, ByVal iStateId As Integer, ByVal pszText As String, ByVal iCharCount As Integer, ByVal dwTextFlag As DrawTextFlags, ByVal dwTextFlags2 As DrawTextAdditionalFlags, ByRef pRect As RECT) As Integer
    End Function

    ''' <summary>
    ''' Draws image iImageIndex from the image list handle hIml, using the theme's effects for the
    ''' given part and state, inside pRect.
    ''' </summary>
    <DllImport("uxtheme.dll", CharSet:=CharSet.Unicode)> _
    Public Shared Function DrawThemeIcon(ByVal hTheme As IntPtr, ByVal hdc As IntPtr, ByVal iPartId As Integer, ByVal iStateId As Integer, ByRef pRect As RECT, ByVal hIml As IntPtr, ByVal iImageIndex As Integer) As Integer
    End Function

    ''' <summary>
    ''' Writes the part's width and height into psz, using the THEMESIZE mode chosen in eSize. The
    ''' prc rectangle is passed by reference even when only the size is wanted, so callers must
    ''' supply one.
    ''' </summary>
    <DllImport("uxtheme.dll", CharSet:=CharSet.Unicode)> _
    Public Shared Function GetThemePartSize(ByVal hTheme As IntPtr, ByVal hdc As IntPtr, ByVal iPartId As Integer, ByVal iStateId As Integer, ByRef prc As RECT, ByVal eSize As THEMESIZE, ByRef psz As SIZE) As Integer
    End Function

    ''' <summary>
    ''' Measures the text without drawing it. pBoundingRect limits the layout, and pExtentRect
    ''' receives the rectangle the text would occupy. The flags should match the ones later given to
    ''' DrawThemeText so that the measured and drawn sizes agree.
    ''' </summary>
    <DllImport("uxtheme.dll", CharSet:=CharSet.Unicode)> _
    Public Shared Function GetThemeTextExtent(ByVal hTheme As IntPtr, ByVal hdc As IntPtr, ByVal iPartId As Integer, ByVal iStateId As Integer, ByVal pszText As String, ByVal iCharCount As Integer, ByVal dwTextFlags As DrawTextFlags, ByRef pBoundingRect As RECT, ByRef pExtentRect As RECT) As Integer
    End Function

    ''' <summary>
    ''' Draws the edges chosen by uEdge on the sides chosen by uFlags. When BF_ADJUST is set,
    ''' pContentRect receives the rectangle that lies inside the drawn edge.
    ''' </summary>
    <DllImport("uxtheme.dll", CharSet:=CharSet.Unicode)> _
    Public Shared Function DrawThemeEdge(ByVal hTheme As IntPtr, ByVal hdc As IntPtr, ByVal iPartId As Integer, ByVal iStateId As Integer, ByRef pDestRect As RECT, ByVal uEdge As DrawEdgeEdgeTypes, ByVal uFlags As DrawEdgeBorderFlags, ByRef pContentRect As RECT) As Integer
    End Function
#End Region

#Region "GDI Externals"
    ' Win32 API Prototypes necessary to do our handy work
    <DllImport("gdi32")> _
    Public Shared Function SelectObject(ByVal hDC As IntPtr, ByVal hObject As IntPtr) As IntPtr
    End Function

    ''' <summary>
    ''' SelectObject returns the object that was selected in the device context before. That object
    ''' should be selected back before the new GDI object is passed to DeleteObject, because an
    ''' object that is still selected in a device context cannot be deleted.
    ''' </summary>
    <DllImport("gdi32")> _
    Public Shared Function DeleteObject(ByVal hObject As IntPtr) As Integer
    End Function
#End Region

#Region "Win32 Structs needed for extern calls"
    ''' <summary>
    ''' Sequential layout gives the same field order and size as the Win32 RECT, so the struct can
    ''' be passed ByRef straight to the calls above. Right and Bottom are edge coordinates, not
    ''' sizes. For example, Left=10 and Right=110 give a width of 100.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure RECT
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
        ''' <summary>
        ''' Formats the rectangle as two corner points. Left=10, Top=20, Right=110 and Bottom=70
        ''' produce "(10,20)-(110,70)".
        ''' </summary>
        Public Overrides Function ToString() As String
            Return String.Format("({0},{1})-({2},{3})", Left, Top, Right, Bottom)
        End Function
    End Structure

    ''' <summary>
    ''' Matches the Win32 SIZE layout. GetThemePartSize fills it in.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure SIZE
        Public Width As Integer
        Public Height As Integer
    End Structure
#End Region

#Region "Win32 Constants and Enumerations"

    'HRESULT Types
    Public Enum HRESULT
        ''' <summary>
        ''' Only the two success codes are listed here. The Integer results of the extern calls can
        ''' be compared against S_OK, and failure HRESULTs are negative values that fall outside
        ''' this enum.
        ''' </summary>
        S_OK = 0        'operation successful
        S_FALSE = 1     'operation successful 
    End Enum


#Region "Theme Constants"

    ''' <summary>
    ''' These values are bit flags that are combined with Or. For example, DT_CENTER Or DT_VCENTER
    ''' Or DT_SINGLELINE is 1 + 4 + &amp;H20 = &amp;H25, which centres a single line of text in both
    ''' directions.
    ''' </summary>
    <FlagsAttribute()> _
    Public Enum DrawTextFlags
        ''' <summary>
        ''' DT_TOP and DT_LEFT are both zero, so they are the default alignment. Testing for them
        ''' with And always gives zero, so their presence can only be inferred from the absence of
        ''' the opposite flags.
        ''' </summary>
        DT_TOP = &H0
        DT_LEFT = &H0
        DT_CENTER = &H1
        DT_RIGHT = &H2
        ''' <summary>
        ''' Vertical centring takes effect only when DT_SINGLELINE is set as well.
        ''' </summary>
        DT_VCENTER = &H4
        DT_BOTTOM = &H8
        DT_WORDBREAK = &H10
        DT_SINGLELINE = &H20
        DT_EXPANDTABS = &H40
        DT_TABSTOP = &H80
        DT_NOCLIP = &H100
        DT_EXTERNALLEADING = &H200
        ''' <summary>
        ''' With this flag, the text is measured rather than drawn, and the rectangle is sized to
        ''' fit it.
        ''' </summary>
        DT_CALCRECT = &H400
        DT_NOPREFIX = &H800
        DT_INTERNAL = &H1000
        DT_EDITCONTROL = &H2000
        DT_PATH_ELLIPSIS = &H4000
        DT_END_ELLIPSIS = &H8000
        DT_MODIFYSTRING = &H10000
        DT_RTLREADING = &H20000
        DT_WORD_ELLIPSIS = &H40000
        DT_NOFULLWIDTHCHARBREAK = &H80000
        DT_HIDEPREFIX = &H100000
        DT_PREFIXONLY = &H200000
    End Enum

    ''' <summary>
    ''' This enum is not marked as flags. NULL (zero) asks for normal text, and DTT_GRAYED asks for
    ''' disabled-looking text.
    ''' </summary>
    Public Enum DrawTextAdditionalFlags
        NULL = &H0
        DTT_GRAYED = &H1
    End Enum

    ''' <summary>
    ''' The low four bits choose a raised or sunken style for the outer and inner border. BDR_OUTER
    ''' (3) and BDR_INNER (&amp;HC) cover both choices for one border. Several names share a value,
    ''' so Enum.ToString may return any one of the equal names.
    ''' </summary>
    Public Enum DrawEdgeEdgeTypes
        BDR_RAISEDOUTER = &H1
        BDR_SUNKENOUTER = &H2
        BDR_RAISEDINNER = &H4
        BDR_SUNKENINNER = &H8
        BDR_OUTER = &H3
        BDR_INNER = &HC
        BDR_RAISED = &H5
        BDR_SUNKEN = &HA
        ''' <summary>
        ''' Worked values: EDGE_RAISED = 1 Or 4 = 5, the same value as BDR_RAISED. EDGE_SUNKEN = 2
        ''' Or 8 = &amp;HA, the same value as BDR_SUNKEN. EDGE_ETCHED = 2 Or 4 = 6, and EDGE_BUMP =
        ''' 1 Or 8 = 9.
        ''' </summary>
        EDGE_RAISED = (BDR_RAISEDOUTER Or BDR_RAISEDINNER)
        EDGE_SUNKEN = (BDR_SUNKENOUTER Or BDR_SUNKENINNER)
        EDGE_ETCHED = (BDR_SUNKENOUTER Or BDR_RAISEDINNER)
        EDGE_BUMP = (BDR_RAISEDOUTER Or BDR_SUNKENINNER)
    End Enum

    ''' <summary>
    ''' Bits 1, 2, 4 and 8 choose the left, top, right and bottom sides. The named corner values
    ''' below are just Or combinations of two of those sides.
    ''' </summary>
    Public Enum DrawEdgeBorderFlags
        BF_LEFT = &H1
        BF_TOP = &H2
        BF_RIGHT = &H4
        BF_BOTTOM = &H8
        BF_TOPLEFT = (BF_TOP Or BF_LEFT)
        BF_TOPRIGHT = (BF_TOP Or BF_RIGHT)
        BF_BOTTOMLEFT = (BF_BOTTOM Or BF_LEFT)
        BF_BOTTOMRIGHT = (BF_BOTTOM Or BF_RIGHT)
        ''' <summary>
        ''' BF_RECT is 1 Or 2 Or 4 Or 8 = &amp;HF, which draws all four sides.
        ''' </summary>
        BF_RECT = (BF_LEFT Or BF_TOP Or BF_RIGHT Or BF_BOTTOM)

        BF_DIAGONAL = &H10
        ' For diagonal lines, BF_RECT identifies the direction of the line
        BF_DIAGONAL_ENDTOPRIGHT = (BF_DIAGONAL Or BF_TOP Or BF_RIGHT)
        ''' <summary>
        ''' When the diagonal bit (&amp;H10) is set, the side bits give the direction of the line
        ''' instead of choosing sides. For example, BF_DIAGONAL_ENDTOPRIGHT is &amp;H10 Or 2 Or 4 =
        ''' &amp;H16.
        ''' </summary>
        BF_DIAGONAL_ENDTOPLEFT = (BF_DIAGONAL Or BF_TOP Or BF_LEFT)
        BF_DIAGONAL_ENDBOTTOMLEFT = (BF_DIAGONAL Or BF_BOTTOM Or BF_LEFT)
        BF_DIAGONAL_ENDBOTTOMRIGHT = (BF_DIAGONAL Or BF_BOTTOM Or BF_RIGHT)

        BF_MIDDLE = &H800
        BF_SOFT = &H1000
        ''' <summary>
        ''' Works together with the pContentRect argument of DrawThemeEdge, which receives the area
        ''' left inside the edge.
        ''' </summary>
        BF_ADJUST = &H2000
        BF_FLAT = &H4000
        BF_MONO = &H8000
    End Enum

    ''' <summary>
    ''' This value is passed as the eSize argument of GetThemePartSize to choose which size the
    ''' theme reports.
    ''' </summary>
    Public Enum THEMESIZE
        '/ <summary>
        '/ minimum size
        '/ </summary>
        TS_MIN = 0
        '/ <summary>
        '/ size without stretching
        '/ </summary>
        TS_TRUE = 1
        '/ <summary>
        '/ size that theme mgr will use to draw part
        '/ </summary>
        TS_DRAW = 2
    End Enum

#End Region

#Region "CLASS_BUTTON"

    '/ <summary>
    '/ BP_/PBS_ | ABP_/ABS_
    '/ </summary>
    Public Enum UxThemeButtonParts
        ''' <summary>
        ''' Part ids start at 1, and each value only has meaning for the class that was named in
        ''' OpenThemeData. For example, 1 is BP_PUSHBUTTON for the Button class but
        ''' CP_DROPDOWNBUTTON for the ComboBox class. Values are cast to Integer when they are
        ''' passed as iPartId.
        ''' </summary>
        BP_PUSHBUTTON = 1
        BP_RADIOBUTTON = 2
        BP_CHECKBOX = 3
        BP_GROUPBOX = 4
        BP_USERBUTTON = 5
    End Enum

    '/ <summary>
    '/ BP_PUSHBUTTON states
    '/ </summary>
    Public Enum UxThemePushButtonStates
        ''' <summary>
        ''' State ids are passed as iStateId and must belong to the part that is passed with them.
        ''' Putting a push button state on a checkbox part draws an unrelated image or fails.
        ''' </summary>
        PBS_NORMAL = 1
        PBS_HOT = 2
        PBS_PRESSED = 3
        PBS_DISABLED = 4
        PBS_DEFAULTED = 5
    End Enum

    '/ <summary>
    '/ BP_RADIOBUTTON states
    '/ </summary>
    Public Enum UxThemeRadioButtonStates
        ''' <summary>
        ''' The states form two groups of four: unchecked (1 to 4) and checked (5 to 8). Inside each
        ''' group the order is normal, hot, pressed, disabled.
        ''' </summary>
        RBS_UNCHECKEDNORMAL = 1
        RBS_UNCHECKEDHOT = 2
        RBS_UNCHECKEDPRESSED = 3
        RBS_UNCHECKEDDISABLED = 4
        RBS_CHECKEDNORMAL = 5
        RBS_CHECKEDHOT = 6
        RBS_CHECKEDPRESSED = 7
        RBS_CHECKEDDISABLED = 8
    End Enum

    '/ <summary>
    '/ BP_CHECKBOX states
    '/ </summary>
    Public Enum UxThemeCheckBoxStates
        ''' <summary>
        ''' The states form three groups of four. The state is group*4 + offset, where the groups
        ''' are unchecked 0, checked 1 and mixed 2, and the offsets are normal 1, hot 2, pressed 3
        ''' and disabled 4. For example, checked and hot gives 1*4 + 2 = 6, which is CBS_CHECKEDHOT.
        ''' </summary>
        CBS_UNCHECKEDNORMAL = 1
        CBS_UNCHECKEDHOT = 2
        CBS_UNCHECKEDPRESSED = 3
        CBS_UNCHECKEDDISABLED = 4
        CBS_CHECKEDNORMAL = 5
        CBS_CHECKEDHOT = 6
        CBS_CHECKEDPRESSED = 7
        CBS_CHECKEDDISABLED = 8
        CBS_MIXEDNORMAL = 9
        CBS_MIXEDHOT = 10
        CBS_MIXEDPRESSED = 11
        CBS_MIXEDDISABLED = 12
    End Enum

    '/ <summary>
    '/ BP_GROUPBOX states
    '/ </summary>
    Public Enum UxThemeGroupBoxStates
        GBS_NORMAL = 1
        GBS_DISABLED = 2
    End Enum

#End Region

#Region "CLASS_CLOCK"

    '/ <summary>
    '/ "Clock" class Parts
    '/ </summary>
    Public Enum UxThemeCLOCKParts
        ''' <summary>
        ''' These ids apply to the Clock class, which has a single part and a single state.
        ''' </summary>
        CLP_TIME = 1
    End Enum

    '/ <summary>
    '/ CLP Parts for "Clock" class
    '/ </summary>
    Public Enum UxThemeCLOCKStates
        CLS_NORMAL = 1
    End Enum

#End Region

#Region "CLASS_COMBOBOX"
    '/ <summary>
    '/ "ComboBox" class Parts
    '/ </summary>
    Public Enum UxThemeComboBoxParts
        ''' <summary>
        ''' These part ids apply only to a handle opened for the ComboBox class.
        ''' </summary>
        CP_DROPDOWNBUTTON = 1
        CP_EDITTEXT = 2
    End Enum

    '/ <summary>
    '/ CP_DROPDOWNBUTTON states
    '/ </summary>
    Public Enum UxThemeComboBoxStates
        CBXS_NORMAL = 1
        CBXS_HOT = 2
        CBXS_PRESSED = 3
        CBXS_DISABLED = 4
    End Enum

    '/ <summary>
    '/ CP_DROPDOWNBUTTONRIGHT part
    '/ </summary>
    Public Enum UxCPDROPDOWNBUTTONStates
        ''' <summary>
        ''' The member of this enum is a ComboBox part id, not a state, so it is passed as iPartId
        ''' alongside the values of UxThemeComboBoxParts.
        ''' </summary>
        CP_DROPDOWNBUTTONRIGHT = 6
    End Enum

    '/ <summary>
    '/ CP_BORDER part
    '/ </summary>
    Public Enum UxCPBORDERStates
        ''' <summary>
        ''' The member of this enum is also a ComboBox part id, and it is passed as iPartId.
        ''' </summary>
        CP_BORDERNOSCROLL = 4
    End Enum

#End Region

#Region "CLASS_EDIT"
    '/ <summary>
    '/ "Edit" class Parts
    '/ </summary>
    Public Enum UxThemeEDITParts
        ''' <summary>
        ''' These part ids apply to the Edit class. EP_EDITTEXT is drawn with the states in the next
        ''' enum.
        ''' </summary>
        EP_EDITTEXT = 1
        EP_CARET = 2
    End Enum

    Public Enum UxThemeEDITTEXTStates
        ''' <summary>
        ''' The numbering here differs from the push button states: 4 means disabled, but 3 means
        ''' selected rather than pressed.
        ''' </summary>
        ETS_NORMAL = 1
        ETS_HOT = 2
        ETS_SELECTED = 3
        ETS_DISABLED = 4
        ETS_FOCUSED = 5
        ETS_READONLY = 6
        ETS_ASSIST = 7
    End Enum

#End Region

#Region "CLASS_EXPLORERBAR"

    '/ <summary>
    '/ "ExplorerBar" class Parts
    '/ </summary>
    Public Enum UxThemeEXPLORERBARParts
        ''' <summary>
        ''' These part ids apply to the ExplorerBar class. The state enums that follow each belong
        ''' to one of these parts, as their names show.
        ''' </summary>
        EBP_HEADERBACKGROUND = 1
        EBP_HEADERCLOSE = 2
        EBP_HEADERPIN = 3
        EBP_IEBARMENU = 4
        EBP_NORMALGROUPBACKGROUND = 5
        EBP_NORMALGROUPCOLLAPSE = 6
        EBP_NORMALGROUPEXPAND = 7
        EBP_NORMALGROUPHEAD = 8
        EBP_SPECIALGROUPBACKGROUND = 9
        EBP_SPECIALGROUPCOLLAPSE = 10
        EBP_SPECIALGROUPEXPAND = 11
        EBP_SPECIALGROUPHEAD = 12
    End Enum

    ''' <summary>
    ''' Three-state parts number their states normal 1, hot 2 and pressed 3. The header pin adds a
    ''' selected copy of each state at 4 to 6.
    ''' </summary>
    Public Enum UxThemeHEADERCLOSEStates
        EBHC_NORMAL = 1
        EBHC_HOT = 2
        EBHC_PRESSED = 3
    End Enum

    Public Enum UxThemeHEADERPINStates
        EBHP_NORMAL = 1
        EBHP_HOT = 2
        EBHP_PRESSED = 3
        EBHP_SELECTEDNORMAL = 4
        EBHP_SELECTEDHOT = 5
        EBHP_SELECTEDPRESSED = 6
    End Enum

    Public Enum UxThemeIEBARMENUStates
        EBM_NORMAL = 1
        EBM_HOT = 2
        EBM_PRESSED = 3
    End Enum

    Public Enum UxThemeNORMALGROUPCOLLAPSEStates
        EBNGC_NORMAL = 1
        EBNGC_HOT = 2
        EBNGC_PRESSED = 3
    End Enum

    Public Enum UxThemeNORMALGROUPEXPANDStates
        EBNGE_NORMAL = 1
        EBNGE_HOT = 2
        EBNGE_PRESSED = 3
    End Enum

    Public Enum UxThemeSPECIALGROUPCOLLAPSEStates
        EBSGC_NORMAL = 1
        EBSGC_HOT = 2
        EBSGC_PRESSED = 3
    End Enum

    Public Enum UxThemeSPECIALGROUPEXPANDStates
        EBSGE_NORMAL = 1
        EBSGE_HOT = 2
        EBSGE_PRESSED = 3
    End Enum

#End Region

#Region "CLASS_HEADER"

    '/ <summary>
    '/ "Header" class Parts
    '/ </summary>
    Public Enum UxThemeHEADERParts
        ''' <summary>
        ''' These part ids apply to the Header class. Each of the first three parts has its own
        ''' normal, hot and pressed states, and the sort arrow uses up or down.
        ''' </summary>
        HP_HEADERITEM = 1
        HP_HEADERITEMLEFT = 2
        HP_HEADERITEMRIGHT = 3
        HP_HEADERSORTARROW = 4
    End Enum

    Public Enum UxThemeHEADERITEMStates
        HIS_NORMAL = 1
        HIS_HOT = 2
        HIS_PRESSED = 3
    End Enum

    Public Enum UxThemeHEADERITEMLEFTStates
        HILS_NORMAL = 1
        HILS_HOT = 2
        HILS_PRESSED = 3
    End Enum

    Public Enum UxThemeHEADERITEMRIGHTStates
        HIRS_NORMAL = 1
        HIRS_HOT = 2
        HIRS_PRESSED = 3
    End Enum

    Public Enum UxThemeHEADERSORTARROWStates
        HSAS_SORTEDUP = 1
        HSAS_SORTEDDOWN = 2
    End Enum

#End Region

#Region "CLASS_LISTVIEW"

    '/ <summary>
    '/ "ListView" class Parts
    '/ </summary>
    Public Enum UxThemeLISTVIEWParts
        ''' <summary>
        ''' These part ids apply to the ListView class. Only LVP_LISTITEM has a state enum here.
        ''' </summary>
        LVP_LISTITEM = 1
        LVP_LISTGROUP = 2
        LVP_LISTDETAIL = 3
        LVP_LISTSORTEDDETAIL = 4
        LVP_EMPTYTEXT = 5
    End Enum

    '/ <summary>
    '/ LVP_LISTITEM states
    '/ </summary>
    Public Enum UxThemeLISTITEMStates
        LIS_NORMAL = 1
        LIS_HOT = 2
        LIS_SELECTED = 3
        LIS_DISABLED = 4
        LIS_SELECTEDNOTFOCUS = 5
    End Enum

#End Region

#Region "CLASS_MENU"

    '/ <summary>
    '/ "Menu" class Parts
    '/ </summary>
    Public Enum UxThemeMenuParts
        ''' <summary>
        ''' These part ids apply to the Menu class. MP_MENUITEM and MP_CHEVRON each have their own
        ''' state set below.
        ''' </summary>
        MP_MENUITEM = 1
        MP_MENUDROPDOWN = 2
        MP_MENUBARITEM = 3
        MP_MENUBARDROPDOWN = 4
        MP_CHEVRON = 5
        MP_SEPARATOR = 6
    End Enum

    '/ <summary>
    '/ MP_MENUITEM states
    '/ </summary>
    Public Enum UxThemeMenuStates
        MS_NORMAL = 1
        MS_SELECTED = 2
        MS_DEMOTED = 3
    End Enum

    '/ <summary>
    '/ MP_CHEVRON states
    '/ </summary>
    Public Enum UxThemeChevronStates
        CHEVS_NORMAL = 1
        CHEVS_HOT = 2
        CHEVS_PRESSED = 3
    End Enum

#End Region

#Region "CLASS_MENUBAND"

    '/ <summary>
    '/ "MenuBand" class Parts
    '/ </summary>
    Public Enum UxThemeMENUBANDParts
        ''' <summary>
        ''' These part ids apply to the MenuBand class, and the states that follow are listed for
        ''' MDP_NEWAPPBUTTON.
        ''' </summary>
        MDP_NEWAPPBUTTON = 1
        MDP_SEPERATOR = 2
    End Enum

    '/ <summary>
    '/ MDP_NEWAPPBUTTON states
    '/ </summary>
    Public Enum UxThemeMENUBANDStates
        MDS_NORMAL = 1
        MDS_HOT = 2
        MDS_PRESSED = 3
        MDS_DISABLED = 4
        MDS_CHECKED = 5
        MDS_HOTCHECKED = 6
    End Enum

#End Region

#Region "CLASS_PROGRESS"

    '/ <summary>
    '/ "Progress" class Parts
    '/ </summary>
    Public Enum UxThemePROGRESSParts
        ''' <summary>
        ''' These part ids apply to the Progress class. The bar is drawn first, then chunks are
        ''' drawn inside the bar's content rectangle.
        ''' </summary>
        PP_BAR = 1
        PP_BARVERT = 2
        PP_CHUNK = 3
        PP_CHUNKVERT = 4
    End Enum

#End Region

#Region "CLASS_REBAR"

    '/ <summary>
    '/ "Rebar" class Parts
    '/ </summary>
    Public Enum UxThemeRebarParts
        ''' <summary>
        ''' These part ids apply to the Rebar class. No state enum is declared for them.
        ''' </summary>
        RP_GRIPPER = 1
        RP_GRIPPERVERT = 2
        RP_BAND = 3
        RP_CHEVRON = 4
        RP_CHEVRONVERT = 5
        RP_BACKGROUND = 6
    End Enum

#End Region

#Region "CLASS_SCROLLBAR"

    '/ <summary>
    '/ "Scrollbar" class Parts
    '/ </summary>
    Public Enum UxThemeSCROLLBARParts
        ''' <summary>
        ''' These part ids apply to the Scrollbar class. Arrow buttons use UxThemeARROWBTNStates,
        ''' and the thumb and track parts use UxThemeSCROLLBARStates.
        ''' </summary>
        SBP_ARROWBTN = 1
        SBP_THUMBBTNHORZ = 2
        SBP_THUMBBTNVERT = 3
        SBP_LOWERTRACKHORZ = 4
        SBP_UPPERTRACKHORZ = 5
        SBP_LOWERTRACKVERT = 6
        SBP_UPPERTRACKVERT = 7
        SBP_GRIPPERHORZ = 8
        SBP_GRIPPERVERT = 9
        SBP_SIZEBOX = 10
    End Enum

    '/ <summary>
    '/ SBP_ARROWBTN states 
    '/ </summary>
    Public Enum UxThemeARROWBTNStates
        ''' <summary>
        ''' The states form four direction groups of four: up 0, down 1, left 2 and right 3. The
        ''' state is group*4 + offset, where the offsets are normal 1, hot 2, pressed 3 and disabled
        ''' 4. For example, right and disabled gives 3*4 + 4 = 16.
        ''' </summary>
        ABS_UPNORMAL = 1
        ABS_UPHOT = 2
        ABS_UPPRESSED = 3
        ABS_UPDISABLED = 4
        ABS_DOWNNORMAL = 5
        ABS_DOWNHOT = 6
        ABS_DOWNPRESSED = 7
        ABS_DOWNDISABLED = 8
        ABS_LEFTNORMAL = 9
        ABS_LEFTHOT = 10
        ABS_LEFTPRESSED = 11
        ABS_LEFTDISABLED = 12
        ABS_RIGHTNORMAL = 13
        ABS_RIGHTHOT = 14
        ABS_RIGHTPRESSED = 15
        ABS_RIGHTDISABLED = 16
    End Enum

    '/ <summary>
    '/ SCRBS_ | SCRBS_ states 
    '/ </summary>
    Public Enum UxThemeSCROLLBARStates
        ''' <summary>
        ''' These plain four states serve the thumb and track parts that have no direction.
        ''' </summary>
        SCRBS_NORMAL = 1
        SCRBS_HOT = 2
        SCRBS_PRESSED = 3
        SCRBS_DISABLED = 4
    End Enum

    '/ <summary>
    '/ SBP_GRIPPER states 
    '/ </summary>
    Public Enum UxThemeGLYPHStates
        GLPS_CLOSED = 1
        GLPS_OPENED = 2
    End Enum

    '/ <summary>
    '/ SBP_SIZEBOX states
    '/ </summary>
    Public Enum UxThemeSIZEBOXStates
        SZB_RIGHTALIGN = 1
        SZB_LEFTALIGN = 2
    End Enum

#End Region

#Region "CLASS_SPIN"

    '/ <summary>
    '/ "Spin" class Parts
    '/ </summary>
    Public Enum UxThemeSPINStates
        ''' <summary>
        ''' Despite the enum's name, its members are Spin class part ids, so they are passed as
        ''' iPartId. The up and down state enums below supply the matching state.
        ''' </summary>
        SPNP_UP = 1
        SPNP_DOWN = 2
        SPNP_UPHORZ = 3
        SPNP_DOWNHORZ = 4
    End Enum

    ''' <summary>
    ''' These values repeat the numbers 1 to 4 used by SPNP_. They have meaning only for the class
    ''' whose handle they are used with.
    ''' </summary>
    Public Enum UxThemePageParts
        PGRP_UP = 1
        PGRP_DOWN = 2
        PGRP_UPHORZ = 3
        PGRP_DOWNHORZ = 4
    End Enum

    '/ <summary>
    '/ PGRP_UP | PGRP_DOWN states
    '/ </summary>
    Public Enum UxThemeUPStates
        ''' <summary>
        ''' The up and down parts each keep their own four states: normal 1, hot 2, pressed 3 and
        ''' disabled 4. The horizontal versions follow the same order.
        ''' </summary>
        UPS_NORMAL = 1
        UPS_HOT = 2
        UPS_PRESSED = 3
        UPS_DISABLED = 4
    End Enum

    Public Enum UxThemeDOWNStates
        DNS_NORMAL = 1
        DNS_HOT = 2
        DNS_PRESSED = 3
        DNS_DISABLED = 4
    End Enum

    '/ <summary>
    '/ PGRP_UPHORZ | PGRP_DOWNHORZ states
    '/ </summary>
    Public Enum UxThemeUPHORZStates
        UPHZS_NORMAL = 1
        UPHZS_HOT = 2
        UPHZS_PRESSED = 3
        UPHZS_DISABLED = 4
    End Enum

    Public Enum UxThemeDOWNHORZStates
        DNHZS_NORMAL = 1
        DNHZS_HOT = 2
        DNHZS_PRESSED = 3
        DNHZS_DISABLED = 4
    End Enum

#End Region

#Region "CLASS_STARTPANEL"
    '/ <summary>
    '/ "StartPanel" class Parts
    '/ </summary>
    Public Enum UxThemeSTARTPANELParts
        ''' <summary>
        ''' These part ids apply to the StartPanel class. Only the more-programs arrow and the
        ''' log-off buttons have states here.
        ''' </summary>
        SPP_USERPANE = 1
        SPP_MOREPROGRAMS = 2
        SPP_MOREPROGRAMSARROW = 3
        SPP_PROGLIST = 4
        SPP_PROGLISTSEPARATOR = 5
        SPP_PLACESLIST = 6
        SPP_PLACESLISTSEPARATOR = 7
        SPP_LOGOFF = 8
        SPP_LOGOFFBUTTONS = 9
        SPP_USERPICTURE = 10
        SPP_PREVIEW = 11
    End Enum

    '/ <summary>
    '/ SPP_MOREPROGRAMSARROW states
    '/ </summary>
    Public Enum UxThemeMOREPROGRAMSARROWStates
        SPS_NORMAL = 1
        SPS_HOT = 2
        SPS_PRESSED = 3
    End Enum

    '/ <summary>
    '/ SPP_LOGOFFBUTTONS states
    '/ </summary>
    Public Enum UxThemeLOGOFFBUTTONSStates
        SPLS_NORMAL = 1
        SPLS_HOT = 2
        SPLS_PRESSED = 3
    End Enum

#End Region

#Region "CLASS_STATUS"
    '/ <summary>
    '/ "Status" class Parts
    '/ </summary>
    Public Enum UxThemeStatusParts
        ''' <summary>
        ''' These part ids apply to the Status class. No state enum is declared for them.
        ''' </summary>
        SP_PANE = 1
        SP_GRIPPERPANE = 2
        SP_GRIPPER = 3
    End Enum

#End Region

#Region "CLASS_TAB"

    '/ <summary>
    '/ "Tab" class Parts
    '/ </summary>
    Public Enum UxThemeTABParts
        ''' <summary>
        ''' These part ids apply to the Tab class. The tab item parts come in edge variants, and
        ''' each variant has a matching state enum below.
        ''' </summary>
        TABP_TABITEM = 1
        TABP_TABITEMLEFTEDGE = 2
        TABP_TABITEMRIGHTEDGE = 3
        TABP_TABITEMBOTHEDGE = 4
        TABP_TOPTABITEM = 5
        TABP_TOPTABITEMLEFTEDGE = 6
        TABP_TOPTABITEMRIGHTEDGE = 7
        TABP_TOPTABITEMBOTHEDGE = 8
        TABP_PANE = 9
        TABP_BODY = 10
    End Enum

    '/ <summary>
    '/ TABP_TABITEM states
    '/ </summary>
    Public Enum UxThemeTABITEMStates
        ''' <summary>
        ''' Every tab item state set uses the same order, with 5 meaning focused, so the same number
        ''' picks the same look in each variant.
        ''' </summary>
        TIS_NORMAL = 1
        TIS_HOT = 2
        TIS_SELECTED = 3
        TIS_DISABLED = 4
        TIS_FOCUSED = 5
    End Enum

    '/ <summary>
    '/ TABP_TABITEMLEFTEDGE states
    '/ </summary>
    Public Enum UxThemeTABITEMLEFTEDGEStates
        TILES_NORMAL = 1
        TILES_HOT = 2
        TILES_SELECTED = 3
        TILES_DISABLED = 4
        TILES_FOCUSED = 5
    End Enum

    '/ <summary>
    '/ TABP_TABITEMRIGHTEDGE states
    '/ </summary>
    Public Enum UxThemeTABITEMRIGHTEDGEStates
        TIRES_NORMAL = 1
        TIRES_HOT = 2
        TIRES_SELECTED = 3
        TIRES_DISABLED = 4
        TIRES_FOCUSED = 5
    End Enum

    '/ <summary>
    '/ TABP_TABITEMBOTHEDGES states
    '/ </summary>
    Public Enum UxThemeTABITEMBOTHEDGESStates
        TIBES_NORMAL = 1
        TIBES_HOT = 2
        TIBES_SELECTED = 3
        TIBES_DISABLED = 4
        TIBES_FOCUSED = 5
    End Enum

    '/ <summary>
    '/ TABP_TOPTABITEM states
    '/ </summary>
    Public Enum UxThemeTOPTABITEMStates
        TTIS_NORMAL = 1
        TTIS_HOT = 2
        TTIS_SELECTED = 3
        TTIS_DISABLED = 4
        TTIS_FOCUSED = 5
    End Enum

    '/ <summary>
    '/ TABP_TOPTABITEMLEFTEDGE states
    '/ </summary>
    Public Enum UxThemeTOPTABITEMLEFTEDGEStates
        TTILES_NORMAL = 1
        TTILES_HOT = 2
        TTILES_SELECTED = 3
        TTILES_DISABLED = 4
        TTILES_FOCUSED = 5
    End Enum

    '/ <summary>
    '/ TABP_TOPTABITEMRIGHTEDGE states
    '/ </summary>
    Public Enum UxThemeTOPTABITEMRIGHTEDGEStates
        TTIRES_NORMAL = 1
        TTIRES_HOT = 2
        TTIRES_SELECTED = 3
        TTIRES_DISABLED = 4
        TTIRES_FOCUSED = 5
    End Enum

    '/ <summary>
    '/ TABP_TOPTABITEMBOTHEDGES states
    '/ </summary>
    Public Enum UxThemeTOPTABITEMBOTHEDGESStates
        TTIBES_NORMAL = 1
        TTIBES_HOT = 2
        TTIBES_SELECTED = 3
        TTIBES_DISABLED = 4
        TTIBES_FOCUSED = 5
    End Enum 
#End Region

#Region "CLASS_TASKBAND"

    '/ <summary>
    '/ "TaskBand" class Parts
    '/ </summary>
    Public Enum UxThemeTASKBANDParts
        ''' <summary>
        ''' These part ids apply to the TaskBand class. No state enum is declared for them.
        ''' </summary>
        TDP_GROUPCOUNT = 1
        TDP_FLASHBUTTON = 2
        TDP_FLASHBUTTONGROUPMENU = 3
    End Enum

#End Region

#Region "CLASS_TASKBAR"

    '/ <summary>
    '/ "TaskBar" class Parts
    '/ </summary>
    Public Enum UxThemeTASKBARParts
        ''' <summary>
        ''' These part ids apply to the TaskBar class, one for each screen edge the bar can sit on.
        ''' </summary>
        TBP_BACKGROUNDBOTTOM = 1
        TBP_BACKGROUNDRIGHT = 2
        TBP_BACKGROUNDTOP = 3
        TBP_BACKGROUNDLEFT = 4
        TBP_SIZINGBARBOTTOM = 5
        TBP_SIZINGBARRIGHT = 6
        TBP_SIZINGBARTOP = 7
        TBP_SIZINGBARLEFT = 8
    End Enum

#End Region

#Region "CLASS_TOOLBAR"

    '/ <summary>
    '/ "ToolBar" class Parts
    '/ </summary>
    Public Enum UxThemeToolBarParts
        ''' <summary>
        ''' These part ids apply to the ToolBar class. The states below are listed for TP_BUTTON.
        ''' </summary>
        TP_BUTTON = 1
        TP_DROPDOWNBUTTON = 2
        TP_SPLITBUTTON = 3
        TP_SPLITBUTTONDROPDOWN = 4
        TP_SEPARATOR = 5
        TP_SEPARATORVERT = 6
    End Enum

    '/ <summary>
    '/ TP_BUTTON states
    '/ </summary>
    Public Enum UxThemeToolBarStates
        ''' <summary>
        ''' TS_NORMAL does not collide with TS_MIN or the other THEMESIZE members because each enum
        ''' scopes its own names. Because of that, members must be written qualified, as in
        ''' ThemeXP.UxThemeToolBarStates.TS_NORMAL.
        ''' </summary>
        TS_NORMAL = 1
        TS_HOT = 2
        TS_PRESSED = 3
        TS_DISABLED = 4
        TS_CHECKED = 5
        TS_HOTCHECKED = 6
    End Enum

#End Region

#Region "CLASS_TOOLTIP"
    '/ <summary>
    '/ "ToolTip" class Parts
    '/ </summary>
    Public Enum UxThemeTOOLTIPParts
        ''' <summary>
        ''' These part ids apply to the ToolTip class. The standard, balloon and close parts each
        ''' have their own state enum below.
        ''' </summary>
        TTP_STANDARD = 1
        TTP_STANDARDTITLE = 2
        TTP_BALLOON = 3
        TTP_BALLOONTITLE = 4
        TTP_CLOSE = 5
    End Enum

    '/ <summary>
    '/ TTP_BALLOON states
    '/ </summary>
    Public Enum UxThemeBALLOONStates
        TTBS_NORMAL = 1
        TTBS_LINK = 2
    End Enum

    '/ <summary>
    '/ TTP_STANDARD states
    '/ </summary>
    Public Enum UxThemeSTANDARDStates
        TTSS_NORMAL = 1
        TTSS_LINK = 2
    End Enum

    '/ <summary>
    '/ TTP_CLOSE states
    '/ </summary>
    Public Enum UxThemeCLOSEStates
        TTCS_NORMAL = 1
        TTCS_HOT = 2
        TTCS_PRESSED = 3
    End Enum
#End Region

#Region "CLASS_TRACKBAR"
    '/ <summary>
    '/ "TrackBar" class Parts
    '/ </summary>
    Public Enum UxThemeTRACKBARParts
        ''' <summary>
        ''' These part ids apply to the TrackBar class. Each thumb orientation has its own state
        ''' enum, and the track and tic parts have a single normal state.
        ''' </summary>
        TKP_TRACK = 1
        TKP_TRACKVERT = 2
        TKP_THUMB = 3
        TKP_THUMBBOTTOM = 4
        TKP_THUMBTOP = 5
        TKP_THUMBVERT = 6
        TKP_THUMBLEFT = 7
        TKP_THUMBRIGHT = 8
        TKP_TICS = 9
        TKP_TICSVERT = 10
    End Enum

    Public Enum UxThemeTRACKBARStates
        TKS_NORMAL = 1
    End Enum

    Public Enum UxThemeTRACKStates
        TRS_NORMAL = 1
    End Enum

    Public Enum UxThemeTRACKVERTStates
        TRVS_NORMAL = 1
    End Enum

    Public Enum UxThemeTHUMBStates
        ''' <summary>
        ''' In the thumb states, 4 means focused and 5 means disabled, the reverse of push buttons,
        ''' where 4 is disabled. State numbers must not be carried from one enum to another.
        ''' </summary>
        TUS_NORMAL = 1
        TUS_HOT = 2
        TUS_PRESSED = 3
        TUS_FOCUSED = 4
        TUS_DISABLED = 5
    End Enum

    Public Enum UxThemeTHUMBBOTTOMStates
        TUBS_NORMAL = 1
        TUBS_HOT = 2
        TUBS_PRESSED = 3
        TUBS_FOCUSED = 4
        TUBS_DISABLED = 5
    End Enum

    Public Enum UxThemeTHUMBTOPStates
        TUTS_NORMAL = 1
        TUTS_HOT = 2
        TUTS_PRESSED = 3
        TUTS_FOCUSED = 4
        TUTS_DISABLED = 5
    End Enum

    Public Enum UxThemeTHUMBVERTStates
        TUVS_NORMAL = 1
        TUVS_HOT = 2
        TUVS_PRESSED = 3
        TUVS_FOCUSED = 4
        TUVS_DISABLED = 5
    End Enum

    Public Enum UxThemeTHUMBLEFTStates
        TUVLS_NORMAL = 1
        TUVLS_HOT = 2
        TUVLS_PRESSED = 3
        TUVLS_FOCUSED = 4
        TUVLS_DISABLED = 5
    End Enum

    Public Enum UxThemeTHUMBRIGHTStates
        TUVRS_NORMAL = 1
        TUVRS_HOT = 2
        TUVRS_PRESSED = 3
        TUVRS_FOCUSED = 4
        TUVRS_DISABLED = 5
    End Enum

    Public Enum UxThemeTICSStates
        TSS_NORMAL = 1
    End Enum

    Public Enum UxThemeTICSVERTStates
        TSVS_NORMAL = 1
    End Enum
#End Region

#Region "CLASS_TRAYNOTIFY"

    '/ <summary>
    '/ "TrayNotify" class Parts
    '/ </summary>
    Public Enum UxThemeTRAYNOTIFYParts
        ''' <summary>
        ''' These part ids apply to the TrayNotify class. No state enum is declared for them.
        ''' </summary>
        TNP_BACKGROUND = 1
        TNP_ANIMBACKGROUND = 2
    End Enum

#End Region

#Region "CLASS_TREEVIEW"

    '/ <summary>
    '/ "TreeView" class Parts
    '/ </summary>
    Public Enum UxThemeTREEVIEWParts
        ''' <summary>
        ''' These part ids apply to the TreeView class. Tree items use the states below, and glyphs
        ''' use UxThemeGLYPHStates.
        ''' </summary>
        TVP_TREEITEM = 1
        TVP_GLYPH = 2
        TVP_BRANCH = 3
    End Enum

    '/ <summary>
    '/ TVP_TREEITEM states
    '/ </summary>
    Public Enum UxThemeTREEITEMStates
        TREIS_NORMAL = 1
        TREIS_HOT = 2
        TREIS_SELECTED = 3
        TREIS_DISABLED = 4
        TREIS_SELECTEDNOTFOCUS = 5
    End Enum
#End Region

#Region "CLASS_WINDOW"

    '/ <summary>
    '/ "Window" class Parts
    '/ </summary>
    Public Enum UxThemeWindowParts
        ''' <summary>
        ''' These part ids apply to the Window class: captions, frames, caption buttons, scroll
        ''' parts and sizing templates, numbered 1 to 37. Each part family has its own state enum
        ''' below.
        ''' </summary>
        WP_CAPTION = 1
        WP_SMALLCAPTION = 2
        WP_MINCAPTION = 3
        WP_SMALLMINCAPTION = 4
        WP_MAXCAPTION = 5
        WP_SMALLMAXCAPTION = 6
        WP_FRAMELEFT = 7
        WP_FRAMERIGHT = 8
        WP_FRAMEBOTTOM = 9
        WP_SMALLFRAMELEFT = 10
        WP_SMALLFRAMERIGHT = 11
        WP_SMALLFRAMEBOTTOM = 12
        WP_SYSBUTTON = 13
        WP_MDISYSBUTTON = 14
        WP_MINBUTTON = 15
        WP_MDIMINBUTTON = 16
        WP_MAXBUTTON = 17
        WP_CLOSEBUTTON = 18
        WP_SMALLCLOSEBUTTON = 19
        WP_MDICLOSEBUTTON = 20
        WP_RESTOREBUTTON = 21
        WP_MDIRESTOREBUTTON = 22
        WP_HELPBUTTON = 23
        WP_MDIHELPBUTTON = 24
        WP_HORZSCROLL = 25
        WP_HORZTHUMB = 26
        WP_VERTSCROLL = 27
        WP_VERTTHUMB = 28
        WP_DIALOG = 29
        WP_CAPTIONSIZINGTEMPLATE = 30
        WP_SMALLCAPTIONSIZINGTEMPLATE = 31
        WP_FRAMELEFTSIZINGTEMPLATE = 32
        WP_SMALLFRAMELEFTSIZINGTEMPLATE = 33
        WP_FRAMERIGHTSIZINGTEMPLATE = 34
        WP_SMALLFRAMERIGHTSIZINGTEMPLATE = 35
        WP_FRAMEBOTTOMSIZINGTEMPLATE = 36
        WP_SMALLFRAMEBOTTOMSIZINGTEMPLATE = 37
    End Enum

    '/ <summary>
    '/ WP_CAPTION | WP_SMALLCAPTION | WP_MINCAPTION | WP_SMALLMINCAPTION | WP_MAXCAPTION | WP_SMALLMAXCAPTION states
    '/ </summary>
    Public Enum UxThemeCaptionStates
        ''' <summary>
        ''' Caption states describe whether the window is active, inactive or disabled, not whether
        ''' the mouse is over it.
        ''' </summary>
        CS_ACTIVE = 1
        CS_INACTIVE = 2
        CS_DISABLED = 3
    End Enum

    Public Enum UxThemeMaxCaptionStates
        MXCS_ACTIVE = 1
        MXCS_INACTIVE = 2
        MXCS_DISABLED = 3
    End Enum

    Public Enum UxThemeMinCaptionStates
        MNCS_ACTIVE = 1
        MNCS_INACTIVE = 2
        MNCS_DISABLED = 3
    End Enum

    '/ <summary>
    '/ WP_FRAMELEFT | WP_FRAMERIGHT | WP_FRAMEBOTTOM | WP_SMALLFRAMELEFT | WP_SMALLFRAMERIGHT | WP_SMALLFRAMEBOTTOM states
    '/ </summary>
    Public Enum UxThemeFrameStates
        FS_ACTIVE = 1
        FS_INACTIVE = 2
    End Enum

    '/ <summary>
    '/ WP_MINBUTTON | WP_MDIMINBUTTON states
    '/ </summary>
    Public Enum UxThemeMinButtonStates
        MINBS_NORMAL = 1
        MINBS_HOT = 2
        ''' <summary>
        ''' The caption buttons call state 3 "pushed". It has the same value as "pressed" in the
        ''' control classes.
        ''' </summary>
        MINBS_PUSHED = 3
        MINBS_DISABLED = 4
    End Enum

    '/ <summary>
    '/ WP_MAXBUTTON states
    '/ </summary>
    Public Enum UxThemeMaxButtonStates
        MAXBS_NORMAL = 1
        MAXBS_HOT = 2
        MAXBS_PUSHED = 3
        MAXBS_DISABLED = 4
    End Enum

    '/ <summary>
    '/ WP_CLOSEBUTTON | WP_MDICLOSEBUTTON states
    '/ </summary>
    Public Enum UxThemeCloseButtonStates
        ''' <summary>
        ''' CBS_NORMAL does not collide with the CBS_ checkbox states, since each enum scopes its
        ''' names. Members must be written with their enum name.
        ''' </summary>
        CBS_NORMAL = 1
        CBS_HOT = 2
        CBS_PUSHED = 3
        CBS_DISABLED = 4
    End Enum

    '/ <summary>
    '/ WP_RESTOREBUTTON | WP_MDIRESTOREBUTTON states
    '/ </summary>
    Public Enum UxThemeRestoreButtonStates
        ''' <summary>
        ''' RBS_ names are reused here for the restore button. Qualify them with
        ''' UxThemeRestoreButtonStates so they are not confused with the radio button states.
        ''' </summary>
        RBS_NORMAL = 1
        RBS_HOT = 2
        RBS_PUSHED = 3
        RBS_DISABLED = 4
    End Enum

    '/ <summary>
    '/ WP_HELPBUTTON | WP_MDIHELPBUTTON states
    '/ </summary>
    Public Enum UxThemeHelpButtonStates
        HBS_NORMAL = 1
        HBS_HOT = 2
        HBS_PUSHED = 3
        HBS_DISABLED = 4
    End Enum

    '/ <summary>
    '/ WP_HORZSCROLL states
    '/ </summary>
    Public Enum UxThemeHorzScrollStates
        HSS_NORMAL = 1
        HSS_HOT = 2
        HSS_PUSHED = 3
        HSS_DISABLED = 4
    End Enum

    '/ <summary>
    '/ WP_HORZTHUMB states
    '/ </summary>
    Public Enum UxThemeHorzThumbStates
        HTS_NORMAL = 1
        HTS_HOT = 2
        HTS_PUSHED = 3
        HTS_DISABLED = 4
    End Enum

    '/ <summary>
    '/ WP_VERTSCROLL states 
    '/ </summary>
    Public Enum UxThemeVertScrollStates
        VSS_NORMAL = 1
        VSS_HOT = 2
        VSS_PUSHED = 3
        VSS_DISABLED = 4
    End Enum

    '/ <summary>
    '/ WP_SYSBUTTON | WP_MDISYSBUTTON states 
    '/ </summary>
    Public Enum UxThemeSysButtonStates
        SBS_NORMAL = 1
        SBS_HOT = 2
        SBS_PUSHED = 3
        SBS_DISABLED = 4
    End Enum

    '/ <summary>
    '/ WP_VERTTHUMB states 
    '/ </summary>
    Public Enum UxThemeVertThumbStates
        VTS_NORMAL = 1
        VTS_HOT = 2
        VTS_PUSHED = 3
        VTS_DISABLED = 4
    End Enum

#End Region

#End Region

#Region "Helper Methods"
    '/ <summary>
    '/ Returns a boolean indicating whether the Operating System is running a Windows XP Theme
    '/ </summary>
    '/ <remarks>Will return false if it is either disabled or is not supported.</remarks>
    Public Shared Function IsSupported() As Boolean
        ' AndAlso short-circuits from left to right, so the uxtheme calls only run on the NT
        ' platform at version 5.1 or later. For example, on version 5.0 the version test fails and
        ' IsThemeActive is never called. IsThemeActive reports that visual styles are on, and
        ' IsAppThemed reports that this application may use them.
        If Environment.OSVersion.Platform = PlatformID.Win32NT _
          AndAlso Environment.OSVersion.Version >= New Version(5, 1) _
           AndAlso IsThemeActive() AndAlso _
            IsAppThemed() Then

            ' Reached only when every check passes, so themed drawing can go ahead.
            Return True
        End If

        ' Callers should fall back to classic, unthemed drawing when this returns False.
        Return False
    End Function
#End Region
End Class
