' Paints button, radio button, check box and group box visuals onto a caller's Graphics, using the
' Windows visual-style (uxtheme) drawing calls when they are available and plain WinForms
' ControlPaint drawing otherwise. Each public DrawX method tries its DrawThemeX sibling and, if
' that throws, calls DrawClassicX. Every DrawThemeX method throws on any failed step to trigger
' that fallback. Theme handles are opened lazily, one per parts class, cached in a hashtable
' shared by all themed calls. They are all closed and the support flag is re-checked when the
' window receives the theme-changed message, and again on Dispose. The low-level helpers each take
' a device context from the Graphics and release it in a Finally block before any managed drawing
' resumes.
Option Strict On

Imports System.ComponentModel

''' <summary> Windows XP Style support Paint Class. </summary>
<ToolboxBitmap(GetType(ThemeControlPaint), "ThemeControlPaint.bmp"), _
 DefaultEvent("ThemeChanged")> _
Public Class ThemeControlPaint
    Inherits Control

    ''' <summary> Theme Handle </summary>
    Protected Class ThemeHandle
        ''' <summary>
        ''' Native theme data handle for this parts class; IntPtr.Zero means not yet opened or
        ''' already released, and both Open and Release test it so they can be called repeatedly.
        ''' </summary>
        Public Handle As IntPtr
        ''' <summary>
        ''' Class name string passed to the theme API when opening; GetThemeHandle sets it from the
        ''' matching ThemePartsClass member.
        ''' </summary>
        Public PartsClassName As String

        Public Sub New(ByVal PartsClass As String)
            PartsClassName = PartsClass
        End Sub

        ''' <summary>
        ''' Closes the handle only if one is open, then zeroes it so a second call does nothing and
        ''' a later Open reopens it.
        ''' </summary>
        Public Sub Release()
            If Not Handle.Equals(IntPtr.Zero) Then
                ThemeXP.CloseThemeData(Handle)
                Handle = IntPtr.Zero
            End If
        End Sub

        ''' <summary>
        ''' Returns True at once when the handle is already open, so callers may call Open before
        ''' every draw; otherwise it opens theme data for PartsClassName and reports whether a
        ''' non-zero handle came back. The zero Handle is passed as the window argument, so the data
        ''' is opened with no window.
        ''' </summary>
        Public Function Open() As Boolean
            If Handle.Equals(IntPtr.Zero) Then
                Handle = ThemeXP.OpenThemeData(Handle, PartsClassName)
                If Handle.Equals(IntPtr.Zero) Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return True
            End If
        End Function
    End Class

    ''' <summary> Theme Parts Class </summary>
    Public Enum ThemePartsClass
        ''' <summary>
        ''' Keys of the handle cache; GetThemeHandle turns each member into the class name spelled
        ''' the same way, so adding a member needs a matching Case there or lookup throws.
        ''' </summary>
        Window = 0
        Button = 1
        Rebar = 2
        Toolbar = 3
        Status = 4
        ListView = 5
        Header = 6
        Progress = 7
        Tab = 8
        TrackBar = 9
        Tooltip = 10
        Treeview = 11
        Spin = 12
        Scrollbar = 13
        Edit = 14
        ComboBox = 15
        TaskBar = 16
        TaskBand = 17
        StartPanel = 18
        ExplorerBar = 19
    End Enum

    ''' <summary>
    ''' The System.Windows.Forms.Button.UseVisualStyleBackColor control state.
    ''' <seealso cref="ThemeControlPaint.DrawThemeButton"/>
    ''' </summary>
    Public Enum ButtonState
        ''' <summary>
        ''' Passed unchanged as the integer state to the push-button part in DrawThemeButton;
        ''' DrawClassicButton instead maps Pressed, Disabled and everything else onto the WinForms
        ''' ButtonState.
        ''' </summary>
        Normal = 1
        Hot = 2
        Pressed = 3
        Disabled = 4
        Defaulted = 5
    End Enum

    ''' <summary>
    ''' The System.Windows.Forms.RadioButton.UseVisualStyleBackColor control state.
    ''' <seealso cref="ThemeControlPaint.DrawThemeRadioButton"/>
    ''' </summary>
    Public Enum RadioButtonState
        ''' <summary>
        ''' Used directly as the theme state for the radio part; the classic path groups the four
        ''' Pressed and four Disabled values and adds Checked for the four Checked values.
        ''' </summary>
        UnCheckedNormal = 1
        UnCheckedHot = 2
        UnCheckedPressed = 3
        UnCheckedDisabled = 4
        CheckedNormal = 5
        CheckedHot = 6
        CheckedPressed = 7
        CheckedDisabled = 8
    End Enum

    ''' <summary>
    ''' The System.Windows.Forms.CheckBox.UseVisualStyleBackColor control state.
    ''' <seealso cref="ThemeControlPaint.DrawThemeCheckBox"/>
    ''' </summary>
    Public Enum CheckBoxState
        ''' <summary>
        ''' Mixed values are the indeterminate state; the classic path draws them as an unchecked
        ''' box with a filled square, because only the Checked group adds the Checked flag.
        ''' </summary>
        UnCheckedNormal = 1
        UnCheckedHot = 2
        UnCheckedPressed = 3
        UnCheckedDisabled = 4
        CheckedNormal = 5
        CheckedHot = 6
        CheckedPressed = 7
        CheckedDisabled = 8
        MixedNormal = 9
        MixedHot = 10
        MixedPressed = 11
        MixedDisabled = 12
    End Enum

    ''' <summary>
    ''' The System.Windows.Forms.GroupBox.UseVisualStyleBackColor control state.
    ''' <seealso cref="DrawThemeGroupBox"/>
    ''' </summary>
    Public Enum GroupBoxState
        ''' <summary>
        ''' Sent as the theme state of the group box part; the classic path only tests for Disabled
        ''' to pick grey text.
        ''' </summary>
        Normal = 1
        Disabled = 2
    End Enum

    ''' <summary>
    ''' Occurs when Theme changed.
    ''' </summary>
    Delegate Sub ThemeChangedEventHandler(ByRef sender As Object)
    ''' <summary>
    ''' Raised from WndProc after all cached handles are closed and ThemeSupported has been
    ''' recomputed, so handlers that repaint will reopen fresh handles.
    ''' </summary>
    Public Event ThemeChanged As ThemeChangedEventHandler

    ''' <summary>
    ''' Theme Handle Hashtable
    ''' </summary>
    Protected colThemeHandle As New Hashtable

    ''' <summary>
    ''' Theme Supported
    ''' </summary>
    Private blnThemeSupported As Boolean


    ''' <summary>
    ''' Returns the cached ThemeHandle for a parts class, creating it unopened on first request.
    ''' Opening is left to InitializeThemeParts at draw time, so a handle obtained here may still
    ''' have a zero Handle.
    ''' </summary>
    Protected Overridable Function GetThemeHandle(ByVal partsclass As ThemePartsClass) As ThemeHandle
        ' ReleaseAllThemeHandle sets the table to Nothing, so it is rebuilt here on the first
        ' request after a theme change or release.
        If colThemeHandle Is Nothing Then colThemeHandle = New Hashtable
        If colThemeHandle.ContainsKey(partsclass) Then
        Else
            Select Case partsclass
                Case ThemePartsClass.Window
                    colThemeHandle.Add(ThemePartsClass.Window, New ThemeHandle("Window"))
                Case ThemePartsClass.Button
                    colThemeHandle.Add(ThemePartsClass.Button, New ThemeHandle("Button"))
                Case ThemePartsClass.Rebar
                    colThemeHandle.Add(ThemePartsClass.Rebar, New ThemeHandle("Rebar"))
                Case ThemePartsClass.Toolbar
                    colThemeHandle.Add(ThemePartsClass.Toolbar, New ThemeHandle("Toolbar"))
                Case ThemePartsClass.Status
                    colThemeHandle.Add(ThemePartsClass.Status, New ThemeHandle("Status"))
                Case ThemePartsClass.ListView
                    colThemeHandle.Add(ThemePartsClass.ListView, New ThemeHandle("ListView"))
                Case ThemePartsClass.Header
                    colThemeHandle.Add(ThemePartsClass.Header, New ThemeHandle("Header"))
                Case ThemePartsClass.Progress
                    colThemeHandle.Add(ThemePartsClass.Progress, New ThemeHandle("Progress"))
                Case ThemePartsClass.Tab
                    colThemeHandle.Add(ThemePartsClass.Tab, New ThemeHandle("Tab"))
                Case ThemePartsClass.TrackBar
                    colThemeHandle.Add(ThemePartsClass.TrackBar, New ThemeHandle("TrackBar"))
                Case ThemePartsClass.Tooltip
                    colThemeHandle.Add(ThemePartsClass.Tooltip, New ThemeHandle("Tooltip"))
                Case ThemePartsClass.Treeview
                    colThemeHandle.Add(ThemePartsClass.Treeview, New ThemeHandle("Treeview"))
                Case ThemePartsClass.Spin
                    colThemeHandle.Add(ThemePartsClass.Spin, New ThemeHandle("Spin"))
                Case ThemePartsClass.Scrollbar
                    colThemeHandle.Add(ThemePartsClass.Scrollbar, New ThemeHandle("Scrollbar"))
                Case ThemePartsClass.Edit
                    colThemeHandle.Add(ThemePartsClass.Edit, New ThemeHandle("Edit"))
                Case ThemePartsClass.ComboBox
                    colThemeHandle.Add(ThemePartsClass.ComboBox, New ThemeHandle("ComboBox"))
                Case ThemePartsClass.TaskBar
                    colThemeHandle.Add(ThemePartsClass.TaskBar, New ThemeHandle("TaskBar"))
                Case ThemePartsClass.TaskBand
                    colThemeHandle.Add(ThemePartsClass.TaskBand, New ThemeHandle("TaskBand"))
                Case ThemePartsClass.StartPanel
                    colThemeHandle.Add(ThemePartsClass.StartPanel, New ThemeHandle("StartPanel"))
                Case ThemePartsClass.ExplorerBar
                    colThemeHandle.Add(ThemePartsClass.ExplorerBar, New ThemeHandle("ExplorerBar"))
                ' Reached only for integers outside the enum's defined members, for example a
                ' value cast from 20.
                Case Else
                    Throw New ApplicationException("This theme parts is not supported.")
            End Select
        End If
        ' Each key maps to one instance, so every caller for the same class shares one handle and
        ' one Open.
        Return CType(colThemeHandle(partsclass), ThemeHandle)
    End Function

    ''' <summary>
    ''' Initialize class instance
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ' Support is decided once here and again only on a theme-changed message; a failed open
        ' can also turn it off in between.
        InitializeThemeSupported()
    End Sub

#Region "Dispose"
    ''' <summary>
    ''' Dispose releases Theme Handle
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        '' Release Theme Handle
        ReleaseAllThemeHandle()
        ' Handles are closed on both the disposing and finalizer paths before the base control
        ' releases its window.
        MyBase.Dispose(disposing)
    End Sub
#End Region

    ''' <summary>
    ''' False either when the platform reports no theme support or after a theme part failed to open
    ''' with an exception; each DrawX method then goes straight to its classic path.
    ''' </summary>
    Public ReadOnly Property ThemeSupported() As Boolean
        Get
            Return blnThemeSupported
        End Get
    End Property

    Protected Overridable Sub InitializeThemeSupported()
        Try
            ' Any exception from the support check, for example the theme library being
            ' unavailable, is treated as no support instead of failing construction.
            blnThemeSupported = ThemeXP.IsSupported()
        Catch ex As Exception
            blnThemeSupported = False
        End Try
    End Sub

    ''' <summary>
    ''' Open Theme Handle
    ''' </summary>
    Protected Function InitializeThemeParts(ByRef themeh As ThemeHandle) As Boolean
        Dim blnSuccess As Boolean = False
        ' Opens the given handle if themes are supported. It returns False without touching the
        ' handle when support is off, and also when Open reports a zero handle. An exception from
        ' Open, unlike a plain False, also switches support off, so every later DrawX call uses
        ' classic drawing until the next theme-changed message.
        If blnThemeSupported Then
            Try
                blnSuccess = themeh.Open()
            Catch ex As Exception
                blnSuccess = False
                System.Diagnostics.Debug.WriteLine("ThemeControlPaint.InitializeThemeParts: ERROR")
                System.Diagnostics.Debug.WriteLine(ex.ToString())
                '' Theme parts Drawingの初期化に失敗した場合には
                '' ThemeSupported を強制的に False にする
                blnThemeSupported = False
                System.Diagnostics.Debug.WriteLine("テーマパーツの初期化に失敗したため、ThemeSupported = False を設定しました。")
            End Try
        End If
        Return blnSuccess
    End Function

    ''' <summary>
    ''' Closes every cached handle and drops the table; GetThemeHandle rebuilds it on demand, so
    ''' calling this between draws only costs a reopen.
    ''' </summary>
    Public Sub ReleaseAllThemeHandle()
        If colThemeHandle Is Nothing Then
            '' Releaseなし
        Else
            Dim hs As IDictionaryEnumerator
            hs = colThemeHandle.GetEnumerator
            While hs.MoveNext
                Try
                    ' Each release is guarded separately so one failing handle does not leave the
                    ' others open.
                    CType(hs.Value, ThemeHandle).Release()
                Catch ex As Exception
                    System.Diagnostics.Debug.WriteLine("ThemeControl.ReleaseAllThemeHandle ERROR:")
                    System.Diagnostics.Debug.WriteLine(ex.ToString())
                End Try
            End While
            ' Clearing the table, not just the handles, ensures new ThemeHandle objects are built
            ' after a theme change.
            colThemeHandle = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Receive Message ThemeChanged
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As Message)
        ' The base handler runs first so normal message processing is unchanged; the theme work is
        ' added after it.
        MyBase.WndProc(m)
        If m.Msg = ThemeXP.WM_THEMECHANGED Then
            '' Release 
            ReleaseAllThemeHandle()
            ' Re-checking support here can also restore it after InitializeThemeParts forced it to
            ' False.
            InitializeThemeSupported()
            System.Diagnostics.Debug.WriteLine("ThemeControlPaint.ThemeChanged ( Event )")
            RaiseEvent ThemeChanged(Me)
        End If
    End Sub

#Region "ThemeParts"
    ''' <summary>
    ''' ClipRegion of Parent Paint
    ''' </summary>
    Public Function DrawThemeParentBackground(ByVal hwnd As IntPtr, ByVal g As Graphics, ByVal bounds As Rectangle) As Boolean
        ' Asks the theme API to paint the parent window's background into bounds of this Graphics,
        ' which lets a transparent control show what lies behind it. Success needs support and a
        ' zero (S_OK) result; no theme handle is involved.
        Dim blnSuccess As Boolean = False
        Dim hdc As IntPtr
        Dim hr As Integer
        blnSuccess = ThemeSupported()
        If blnSuccess Then
            Try
                ' While the device context is held, GDI+ calls on g fail, so it must be released
                ' in the Finally before the caller draws anything else.
                hdc = g.GetHdc()
                hr = ThemeXP.DrawThemeParentBackground(hwnd, hdc, RectangleToRECT(bounds))
                If hr = 0 Then
                Else
                    blnSuccess = False
                End If
            Catch ex As Exception
                blnSuccess = False
                System.Diagnostics.Debug.WriteLine("ThemeControl.DrawThemeParentBackground: ERROR")
                System.Diagnostics.Debug.WriteLine(bounds.ToString)
                System.Diagnostics.Debug.WriteLine(ex.ToString())
            Finally
                Try
                    ' Guarded because GetHdc may not have succeeded, leaving hdc unset; an error
                    ' here is ignored so the computed result is still returned.
                    g.ReleaseHdc(hdc)
                Catch ex As Exception
                End Try
            End Try
        End If
        Return blnSuccess
    End Function

    ''' <summary>
    ''' Draw theme background
    ''' </summary>
    Protected Function DrawThemeParts(ByRef themeh As ThemeHandle, ByVal parts As Integer, ByVal state As Integer, _
                                      ByVal g As Graphics, ByVal bounds As Rectangle, ByRef contentsBounds As Rectangle, _
                                      Optional ByVal checkContentsBounds As Boolean = False) As Boolean
        ' Opens the handle if needed and draws the background of one part and state into bounds.
        ' When checkContentsBounds is True it also returns the inner content rectangle, which
        ' DrawThemeButton uses to place the image, text and focus rectangle inside the border.
        ' Returns False on a failed open, a non-zero result or an exception.
        Dim blnSuccess As Boolean = False
        Dim hdc As IntPtr
        Dim hr As Integer
        Dim paintbounds As ThemeXP.RECT
        blnSuccess = InitializeThemeParts(themeh)
        If blnSuccess Then
            Try
                hdc = g.GetHdc()
                Dim rc As ThemeXP.RECT = RectangleToRECT(bounds)
                ' The same rectangle is given as the drawing rectangle and as the clip rectangle,
                ' so nothing is painted outside bounds.
                hr = ThemeXP.DrawThemeBackground(themeh.Handle, hdc, parts, state, rc, rc)
                If hr = 0 Then
                    If checkContentsBounds Then
                        hr = ThemeXP.GetThemeBackgroundContentRect(themeh.Handle, hdc, parts, state, rc, paintbounds)
                        ' contentsBounds is written even when the content query fails; the False
                        ' return is what tells the caller to ignore it.
                        contentsBounds = RECTtoRectangle(paintbounds)
                        If hr = 0 Then
                        Else
                            blnSuccess = False
                        End If
                    End If
                Else
                    blnSuccess = False
                End If
            Catch ex As Exception
                blnSuccess = False
                System.Diagnostics.Debug.WriteLine("ThemeControl.DrawThemeParts: ERROR")
                System.Diagnostics.Debug.WriteLine(themeh.PartsClassName & " " & state.ToString())
                System.Diagnostics.Debug.WriteLine(bounds.ToString())
                System.Diagnostics.Debug.WriteLine(ex.ToString())
            Finally
                Try
                    ' Released before returning, so the caller can continue with managed drawing
                    ' on g.
                    g.ReleaseHdc(hdc)
                Catch ex As Exception
                End Try
            End Try
        End If
        Return blnSuccess
    End Function

    ''' <summary>
    ''' Draw theme text
    ''' </summary>
    Protected Function DrawThemeText(ByRef themeh As ThemeHandle, ByVal parts As Integer, ByVal state As Integer, _
                                     ByVal g As Graphics, ByVal bounds As Rectangle, ByVal text As String, _
                                     ByVal font As Font, ByVal flag As Integer) As Boolean
        ' Draws a string with the theme's text colour for the given part and state, using the
        ' supplied font and DrawText-style flags. Success reflects a good open and no exception;
        ' the code stored in hr does not change the return value.
        Dim blnSuccess As Boolean = False
        Dim hdc As IntPtr
        Dim hr As Integer
        blnSuccess = InitializeThemeParts(themeh)
        If blnSuccess Then
            Try
                hdc = g.GetHdc()
                Dim hFont, hOldFont As IntPtr
                Dim rc As ThemeXP.RECT = RectangleToRECT(bounds)
                ' The theme text call uses whichever font is selected in the device context, so a
                ' GDI font is made from the managed Font and selected in for the duration of the
                ' call.
                hFont = font.ToHfont
                hOldFont = ThemeXP.SelectObject(hdc, hFont)
                Try
                    ' A length of -1 tells the API to measure the string itself up to its
                    ' terminator.
                    hr = ThemeXP.DrawThemeText(themeh.Handle, hdc, parts, state, text, -1, _
                                    CType(flag, ThemeXP.DrawTextFlags), ThemeXP.DrawTextAdditionalFlags.NULL, rc)
                Finally
                    ' Restoring the previous font before deleting ours keeps the context from
                    ' holding a deleted object; both run even if drawing throws.
                    ThemeXP.SelectObject(hdc, hOldFont)
                    ThemeXP.DeleteObject(hFont)
                End Try
            Catch ex As Exception
                blnSuccess = False
                System.Diagnostics.Debug.WriteLine("ThemeControl.DrawThemeText: ERROR")
                System.Diagnostics.Debug.WriteLine(themeh.PartsClassName & " " & state.ToString())
                System.Diagnostics.Debug.WriteLine(ex.ToString())
            Finally
                Try
                    g.ReleaseHdc(hdc)
                Catch ex As Exception
                End Try
            End Try
        End If
        Return blnSuccess
    End Function

    ''' <summary>
    ''' Get Theme Parts True Size
    ''' </summary>
    Protected Function GetThemePartsTrueSize(ByRef themeh As ThemeHandle, _
            ByVal parts As Integer, ByVal state As Integer, ByVal g As Graphics, _
            ByRef partsSize As Size) As Boolean
        ' Gets the part's natural size (TS_TRUE) for a state, used to size the radio and check
        ' glyphs. partsSize is left unchanged on any failure, so callers must test the return
        ' value.
        Dim blnSuccess As Boolean = False
        Dim hdc As IntPtr
        Dim hr As Integer
        Dim psz As ThemeXP.SIZE
        blnSuccess = InitializeThemeParts(themeh)
        If blnSuccess Then
            Try
                hdc = g.GetHdc()
                ' An empty rectangle is enough because the natural size does not depend on a
                ' target area.
                hr = ThemeXP.GetThemePartSize(themeh.Handle, hdc, parts, state, _
                            New ThemeXP.RECT, ThemeXP.THEMESIZE.TS_TRUE, psz)
                If hr = 0 Then
                    partsSize = New Size(psz.Width, psz.Height)
                Else
                    blnSuccess = False
                End If

            Catch ex As Exception
                blnSuccess = False
                System.Diagnostics.Debug.WriteLine("ThemeControl.GetThemePartsOriginalSize: ERROR")
                System.Diagnostics.Debug.WriteLine(themeh.PartsClassName & " " & state.ToString())
                System.Diagnostics.Debug.WriteLine(ex.ToString())
            Finally
                Try
                    g.ReleaseHdc(hdc)
                Catch ex As Exception
                End Try
            End Try
        End If
        Return blnSuccess
    End Function

    ''' <summary>ThemeControl.DrawThemeParts.</summary>
    Public Function DrawThemeParts(ByVal partsclass As ThemePartsClass, ByVal parts As Integer, ByVal state As Integer, _
        ByVal g As Graphics, ByVal bounds As Rectangle, ByRef contentsBounds As Rectangle, _
        Optional ByVal checkContentsBounds As Boolean = False) As Boolean
        ' Public form that looks up the shared handle for the parts class; the caller supplies the
        ' part and state integers.
        Return Me.DrawThemeParts(GetThemeHandle(partsclass), parts, state, g, bounds, contentsBounds, checkContentsBounds)
    End Function

    ''' <summary>ThemeControl.DrawThemeText</summary>
    Public Function DrawThemeText(ByVal partsclass As ThemePartsClass, ByVal parts As Integer, ByVal state As Integer, _
                        ByVal g As Graphics, ByVal bounds As Rectangle, ByVal text As String, _
                        ByVal font As Font, ByVal textAlign As ContentAlignment) As Boolean
        ' Uses the same flags as the button drawing: alignment from textAlign, one line, and an
        ' ellipsis when a word is cut. For example MiddleLeft gives DT_VCENTER Or DT_LEFT plus
        ' these two.
        Dim drawTextFlags As Integer = ContentAlignmentToDrawTextFlags(textAlign) Or ThemeXP.DrawTextFlags.DT_SINGLELINE Or ThemeXP.DrawTextFlags.DT_WORD_ELLIPSIS
        Return Me.DrawThemeText(GetThemeHandle(partsclass), parts, state, g, bounds, text, font, drawTextFlags)
    End Function

    ''' <summary>ThemeControl.GetThemePartsTrueSize</summary>
    Public Function GetThemePartsTrueSize(ByVal partsclass As ThemePartsClass, ByVal parts As Integer, ByVal state As Integer, _
                        ByVal g As Graphics, ByRef partsSize As Size) As Boolean
        ' Thin wrapper over the cached handle; partsSize is written only on success.
        Return Me.GetThemePartsTrueSize(GetThemeHandle(partsclass), parts, state, g, partsSize)
    End Function

#End Region
#Region "Draw"
    Public Sub DrawImage( _
        ByVal g As Graphics, ByVal bounds As Rectangle, ByVal image As Bitmap, _
        Optional ByVal imageAlign As ContentAlignment = ContentAlignment.MiddleCenter, _
        Optional ByVal gray As Boolean = False)
        ' Draws an image aligned inside bounds and clipped to them, greyed when gray is True. A
        ' Nothing image draws nothing.
        Dim imx As Integer
        Dim imy As Integer
        ' Draw Image
        If image Is Nothing Then
        Else
            ' The caller's clip is kept and put back in the Finally, so drawing here does not
            ' leave a narrowed clip behind.
            Dim graphicsClip As Region = g.Clip
            Dim newclip As New Region(bounds)
            Try
                g.Clip = newclip

                Select Case imageAlign
                    Case ContentAlignment.MiddleLeft, ContentAlignment.TopLeft, ContentAlignment.BottomLeft
                        imx = bounds.Left
                    Case ContentAlignment.MiddleCenter, ContentAlignment.TopCenter, ContentAlignment.BottomCenter
                        ' Centring divides as Double and rounds with CInt, for example Left 10,
                        ' Width 101, image width 16: 10 + 50.5 - 8 = 52.5, which rounds to 52.
                        imx = CInt(bounds.Left + ((bounds.Width / 2) - (image.Width / 2)))
                    Case ContentAlignment.MiddleRight, ContentAlignment.TopRight, ContentAlignment.BottomRight
                        imx = bounds.Right - image.Width
                End Select
                Select Case imageAlign
                    Case ContentAlignment.TopLeft, ContentAlignment.TopCenter, ContentAlignment.TopRight
                        imy = bounds.Top
                    Case ContentAlignment.MiddleLeft, ContentAlignment.MiddleCenter, ContentAlignment.MiddleRight
                        imy = CInt(bounds.Top + ((bounds.Height / 2) - (image.Height / 2)))
                    Case ContentAlignment.BottomLeft, ContentAlignment.BottomCenter, ContentAlignment.BottomRight
                        ' Bottom minus height puts the image's lower edge on the bounds' edge; an
                        ' image taller than bounds starts above Top and is cut off by the clip.
                        imy = bounds.Bottom - image.Height
                End Select
                If gray Then
                    ' ControlPaint draws the image in disabled (greyed) form at the computed
                    ' point.
                    ControlPaint.DrawImageDisabled(g, image, imx, imy, Color.Transparent)
                Else
                    g.DrawImage(image, New Point(imx, imy))
                End If
            Catch ex As Exception
                System.Diagnostics.Debug.WriteLine("ThemeControl.DrawImage ERROR")
            Finally
                ' Runs even after an exception so the original clip always returns.
                g.Clip = graphicsClip
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Draws text aligned inside bounds with ellipsis trimming; Nothing or empty text, or a Nothing
    ''' font, draws nothing.
    ''' </summary>
    Public Sub DrawText( _
        ByVal g As Graphics, ByVal bounds As Rectangle, ByVal text As String, ByVal forecolor As Color, _
        ByVal font As Font, Optional ByVal textAlign As ContentAlignment = ContentAlignment.MiddleCenter, Optional ByVal Disable As Boolean = False)
        ' Draw Text
        If text Is Nothing OrElse text.Equals("") OrElse font Is Nothing Then
        Else
            Dim stringFormat As StringFormat = New StringFormat
            With stringFormat
                Select Case textAlign
                    Case ContentAlignment.MiddleLeft, ContentAlignment.TopLeft, ContentAlignment.BottomLeft
                        .Alignment = StringAlignment.Near
                    Case ContentAlignment.MiddleCenter, ContentAlignment.TopCenter, ContentAlignment.BottomCenter
                        .Alignment = StringAlignment.Center
                    Case ContentAlignment.MiddleRight, ContentAlignment.TopRight, ContentAlignment.BottomRight
                        .Alignment = StringAlignment.Far
                End Select
                Select Case textAlign
                    Case ContentAlignment.TopLeft, ContentAlignment.TopCenter, ContentAlignment.TopRight
                        .LineAlignment = StringAlignment.Near
                    Case ContentAlignment.MiddleLeft, ContentAlignment.MiddleCenter, ContentAlignment.MiddleRight
                        .LineAlignment = StringAlignment.Center
                    Case ContentAlignment.BottomLeft, ContentAlignment.BottomCenter, ContentAlignment.BottomRight
                        .LineAlignment = StringAlignment.Far
                End Select
                .Trimming = StringTrimming.EllipsisCharacter
                ' With HotkeyPrefix.Show an ampersand is hidden and the next character is
                ' underlined, matching how control captions show access keys.
                .HotkeyPrefix = Drawing.Text.HotkeyPrefix.Show
            End With
            If Disable Then
                ' The disabled form is drawn by ControlPaint from the given colour and ignores the
                ' normal brush path.
                ControlPaint.DrawStringDisabled(g, text, font, forecolor, New RectangleF(bounds.Left, bounds.Top, bounds.Width, bounds.Height), stringFormat)
            Else
                Using brush As New SolidBrush(forecolor)
                    g.DrawString(text, font, brush, New RectangleF(bounds.Left, bounds.Top, bounds.Width, bounds.Height), stringFormat)
                End Using
            End If
        End If
    End Sub

    ''' <summary>
    ''' Converts from position and size to edges, for example X 5, Y 5, Width 20, Height 10 becomes
    ''' Left 5, Top 5, Right 25, Bottom 15.
    ''' </summary>
    Protected Shared Function RectangleToRECT(ByVal value As Rectangle) As ThemeXP.RECT
        Dim prc As New ThemeXP.RECT
        prc.Left = value.Left
        prc.Top = value.Top
        prc.Right = value.Right
        prc.Bottom = value.Bottom
        Return prc
    End Function

    ''' <summary>
    ''' Inverse of RectangleToRECT: edges 5, 5, 25, 15 give a 20 by 10 rectangle at (5, 5).
    ''' </summary>
    Protected Shared Function RECTtoRectangle(ByVal value As ThemeXP.RECT) As Rectangle
        Dim rc As New Rectangle
        rc.Location = New Point(value.Left, value.Top)
        rc.Width = value.Right - value.Left
        rc.Height = value.Bottom - value.Top
        Return rc
    End Function

    ''' <summary>
    ''' Builds one vertical flag and one horizontal flag from a ContentAlignment, for example
    ''' BottomRight gives DT_BOTTOM Or DT_RIGHT.
    ''' </summary>
    Protected Shared Function ContentAlignmentToDrawTextFlags(ByVal textAlign As ContentAlignment) As Integer
        Dim drawTextFlags As Integer = 0
        Select Case textAlign
            Case ContentAlignment.TopLeft, ContentAlignment.TopCenter, ContentAlignment.TopRight
                drawTextFlags = drawTextFlags Or ThemeXP.DrawTextFlags.DT_TOP
            Case ContentAlignment.MiddleLeft, ContentAlignment.MiddleCenter, ContentAlignment.MiddleRight
                drawTextFlags = drawTextFlags Or ThemeXP.DrawTextFlags.DT_VCENTER
            Case ContentAlignment.BottomLeft, ContentAlignment.BottomCenter, ContentAlignment.BottomRight
                drawTextFlags = drawTextFlags Or ThemeXP.DrawTextFlags.DT_BOTTOM
        End Select
        Select Case textAlign
            Case ContentAlignment.TopLeft, ContentAlignment.MiddleLeft, ContentAlignment.BottomLeft
                drawTextFlags = drawTextFlags Or ThemeXP.DrawTextFlags.DT_LEFT
            Case ContentAlignment.TopCenter, ContentAlignment.MiddleCenter, ContentAlignment.BottomCenter
                drawTextFlags = drawTextFlags Or ThemeXP.DrawTextFlags.DT_CENTER
            Case ContentAlignment.TopRight, ContentAlignment.MiddleRight, ContentAlignment.BottomRight
                drawTextFlags = drawTextFlags Or ThemeXP.DrawTextFlags.DT_RIGHT
        End Select
        ' A value that matches no Case, such as a combination of alignment bits, leaves 0 here.
        Return drawTextFlags
    End Function

#End Region
#Region "Button"
    ''' <summary>
    ''' Themed drawing is tried only when ThemeSupported is True. Any exception from it, including
    ''' the one DrawThemeButton throws on a failed step, is swallowed and the classic button is
    ''' drawn instead, possibly over a partly painted themed result.
    ''' </summary>
    Public Sub DrawButton _
        (ByVal g As Graphics, ByVal bounds As Rectangle, _
        Optional ByVal state As ButtonState = ButtonState.Normal, Optional ByVal focus As Boolean = False, _
        Optional ByVal text As String = Nothing, Optional ByVal font As Font = Nothing, _
        Optional ByVal textAlign As ContentAlignment = ContentAlignment.MiddleCenter, _
        Optional ByVal image As Bitmap = Nothing, _
        Optional ByVal imageAlign As ContentAlignment = ContentAlignment.MiddleCenter)
        Dim blnSuccess As Boolean = False
        If ThemeSupported Then
            Try
                DrawThemeButton(g, bounds, state, focus, text, font, textAlign, image, imageAlign)
                blnSuccess = True
            Catch ex As Exception
                blnSuccess = False
            End Try
        End If
        ' Safety plan
        If blnSuccess Then
        Else
            ' Also the only path when themes are unsupported.
            DrawClassicButton(g, bounds, state, focus, text, font, textAlign, image, imageAlign)
        End If
    End Sub

    ''' <summary>
    ''' Draws the push-button background and takes its content rectangle, then the image, themed
    ''' text and focus rectangle inside that rectangle. Each step runs only if the previous ones
    ''' succeeded. Any failure ends in an exception, which DrawButton relies on to fall back.
    ''' </summary>
    Public Sub DrawThemeButton _
        (ByVal g As Graphics, ByVal bounds As Rectangle, _
        Optional ByVal state As ButtonState = ButtonState.Normal, Optional ByVal focus As Boolean = False, _
        Optional ByVal text As String = Nothing, Optional ByVal font As Font = Nothing, _
        Optional ByVal textAlign As ContentAlignment = ContentAlignment.MiddleCenter, _
        Optional ByVal image As Bitmap = Nothing, _
        Optional ByVal imageAlign As ContentAlignment = ContentAlignment.MiddleCenter)
        Dim blnSuccess As Boolean = False
        Dim backgroundBounds As Rectangle
        '' GetThemeHandle
        Dim themeh As ThemeHandle = GetThemeHandle(ThemePartsClass.Button)
        '' Draw Button Background
        If ThemeSupported Then
            ' The enum value is passed as the theme state, so ButtonState.Hot draws the hot push
            ' button; True requests the content rectangle into backgroundBounds.
            blnSuccess = DrawThemeParts(themeh, ThemeXP.UxThemeButtonParts.BP_PUSHBUTTON, state, g, bounds, backgroundBounds, True)
        End If
        ' Draw Image
        If blnSuccess Then
            ' The image is greyed only for the Disabled state.
            DrawImage(g, backgroundBounds, image, imageAlign, state = ButtonState.Disabled)
            ' Draw Text
            If text Is Nothing OrElse text.Equals("") OrElse font Is Nothing Then
            Else
                Dim drawTextFlags As Integer = ContentAlignmentToDrawTextFlags(textAlign) Or ThemeXP.DrawTextFlags.DT_SINGLELINE Or ThemeXP.DrawTextFlags.DT_WORD_ELLIPSIS
                ' Text drawn through the theme takes its colour from the part and state, for
                ' example grey for a disabled button.
                blnSuccess = DrawThemeText(themeh, ThemeXP.UxThemeButtonParts.BP_PUSHBUTTON, state, g, backgroundBounds, _
                                            text, font, drawTextFlags)
            End If
        End If
        If blnSuccess Then
            If focus Then
                ' Drawn on the content rectangle, so the focus cue sits inside the themed border.
                ControlPaint.DrawFocusRectangle(g, backgroundBounds)
            End If
        End If
        If blnSuccess Then
        Else
            ' Any failed step reaches here, including text drawing after the background was
            ' already painted.
            Throw New Exception("Failed DrawThemeButton")
        End If
    End Sub

    ''' <summary>
    ''' Draws a button with ControlPaint. It is the fallback for DrawButton and needs no theme
    ''' support.
    ''' </summary>
    Public Sub DrawClassicButton _
        (ByVal g As Graphics, ByVal bounds As Rectangle, _
        Optional ByVal state As ButtonState = ButtonState.Normal, Optional ByVal focus As Boolean = False, _
        Optional ByVal text As String = Nothing, Optional ByVal font As Font = Nothing, _
        Optional ByVal textAlign As ContentAlignment = ContentAlignment.MiddleCenter, _
        Optional ByVal image As Bitmap = Nothing, _
        Optional ByVal imageAlign As ContentAlignment = ContentAlignment.MiddleCenter)
        Dim bstate As System.Windows.Forms.ButtonState
        ' Hot and Defaulted have no classic equivalent and fall to Normal.
        Select Case state
            Case ButtonState.Pressed
                bstate = System.Windows.Forms.ButtonState.Pushed
            Case ButtonState.Disabled
                bstate = System.Windows.Forms.ButtonState.Inactive
            Case Else
                bstate = System.Windows.Forms.ButtonState.Normal
        End Select
        If focus Then
            ' With focus the face is inset by one pixel and a black border is drawn round it, for
            ' example 40 by 20 bounds give a 38 by 18 face at X+1, Y+1.
            ControlPaint.DrawButton(g, New Rectangle(bounds.X + 1, bounds.Y + 1, bounds.Width - 2, bounds.Height - 2), bstate)
            ControlPaint.DrawBorder(g, bounds, Color.Black, ButtonBorderStyle.Solid)
        Else
            ControlPaint.DrawButton(g, bounds, bstate)
        End If
        If bounds.Width > 4 AndAlso bounds.Height > 4 Then
            Dim disable As Boolean = state = ButtonState.Disabled
            ' Content uses a four-pixel margin on each side, so 40 by 20 bounds give a 32 by 12
            ' area at X+4, Y+4.
            Dim newbounds As Rectangle = New Rectangle(bounds.X + 4, bounds.Y + 4, bounds.Width - 8, bounds.Height - 8)
            DrawImage(g, newbounds, image, imageAlign, disable)
            Dim forecolor As Color = SystemColors.ControlText
            ' Disabled text uses the light colour and is drawn by DrawText's disabled path.
            If disable Then forecolor = SystemColors.ControlLight
            DrawText(g, newbounds, text, forecolor, font, textAlign, disable)
            If focus Then
                ControlPaint.DrawFocusRectangle(g, newbounds)
            End If
        End If
    End Sub
#End Region
#Region "RadioButton"
    ''' <summary>
    ''' Same pattern as DrawButton: themed drawing when supported, classic drawing if it throws or
    ''' themes are off.
    ''' </summary>
    Public Sub DrawRadioButton _
        (ByVal g As Graphics, ByVal bounds As Rectangle, _
        Optional ByVal state As RadioButtonState = RadioButtonState.UnCheckedNormal, _
        Optional ByVal focus As Boolean = False, _
        Optional ByVal text As String = Nothing, Optional ByVal font As Font = Nothing, _
        Optional ByVal textAlign As ContentAlignment = ContentAlignment.MiddleCenter, _
        Optional ByVal image As Bitmap = Nothing, _
        Optional ByVal imageAlign As ContentAlignment = ContentAlignment.MiddleCenter)
        Dim blnSuccess As Boolean = False
        If ThemeSupported Then
            Try
                DrawThemeRadioButton(g, bounds, state, focus, text, font, textAlign, image, imageAlign)
                blnSuccess = True
            Catch ex As Exception
                blnSuccess = False
            End Try
        End If
        ' Safety plan
        If blnSuccess Then
        Else
            DrawClassicRadioButton(g, bounds, state, focus, _
                    text, font, textAlign, image, imageAlign)
        End If
    End Sub

    ''' <summary>
    ''' Measures the radio glyph's natural size, draws the glyph in a strip that wide at the left of
    ''' bounds, then draws the image and text to its right. Any failed step ends in an exception so
    ''' DrawRadioButton can fall back.
    ''' </summary>
    Public Sub DrawThemeRadioButton _
        (ByVal g As Graphics, ByVal bounds As Rectangle, _
        Optional ByVal state As RadioButtonState = RadioButtonState.UnCheckedNormal, _
        Optional ByVal focus As Boolean = False, _
        Optional ByVal text As String = Nothing, Optional ByVal font As Font = Nothing, _
        Optional ByVal textAlign As ContentAlignment = ContentAlignment.MiddleLeft, _
        Optional ByVal image As Bitmap = Nothing, _
        Optional ByVal imageAlign As ContentAlignment = ContentAlignment.MiddleCenter)
        Dim blnSuccess As Boolean = False
        Dim displaysize As Size
        Dim backgroundBounds As Rectangle
        '' GetThemeHandle
        Dim themeh As ThemeHandle = GetThemeHandle(ThemePartsClass.Button)
        '' GetThemePartsTrueSize
        If ThemeSupported Then
            ' The glyph width read here sets both the strip the glyph is drawn in and where the
            ' text area starts.
            blnSuccess = GetThemePartsTrueSize(themeh, ThemeXP.UxThemeButtonParts.BP_RADIOBUTTON, _
                                                state, g, displaysize)
        End If
        '' Draw Radio Button
        Dim drawTextFlags As Integer
        If blnSuccess Then
            ' The glyph strip keeps the full height of bounds; a throwaway rectangle fills the
            ' ByRef content argument because no content area is needed.
            blnSuccess = DrawThemeParts(themeh, ThemeXP.UxThemeButtonParts.BP_RADIOBUTTON, _
                 state, g, New Rectangle(bounds.Left, bounds.Top, displaysize.Width, bounds.Height), _
                 New Rectangle, False)
        End If
        ' The text area starts four pixels after the glyph, for example a 13-pixel glyph and
        ' bounds 100 wide at Left 0 give an area at X 17, Width 83.
        backgroundBounds = New Rectangle(bounds.Left + displaysize.Width + 4, _
                            bounds.Top, bounds.Width - 4 - displaysize.Width, bounds.Height)
        If blnSuccess Then
            ' Both disabled states grey the image.
            DrawImage(g, backgroundBounds, image, imageAlign, (state = RadioButtonState.UnCheckedDisabled Or _
                                              state = RadioButtonState.CheckedDisabled))
            ' Draw Text
            If text Is Nothing OrElse text.Equals("") OrElse font Is Nothing Then
            Else
                drawTextFlags = ContentAlignmentToDrawTextFlags(textAlign) Or ThemeXP.DrawTextFlags.DT_SINGLELINE Or ThemeXP.DrawTextFlags.DT_WORD_ELLIPSIS
                blnSuccess = DrawThemeText(themeh, ThemeXP.UxThemeButtonParts.BP_RADIOBUTTON, state, g, backgroundBounds, text, font, drawTextFlags)
            End If
        End If
        If blnSuccess Then
            If focus Then
                ControlPaint.DrawFocusRectangle(g, backgroundBounds)
            End If
        End If
        If blnSuccess Then
        Else
            ' Raised for a failed size query, glyph draw or text draw alike.
            Throw New Exception("Failed DrawThemeRadioButton")
        End If
    End Sub

    ''' <summary>
    ''' Classic radio button with a fixed 13-pixel glyph strip and text starting 17 pixels in,
    ''' giving the same four-pixel gap as the themed layout for a 13-pixel glyph.
    ''' </summary>
    Public Sub DrawClassicRadioButton _
        (ByVal g As Graphics, ByVal bounds As Rectangle, _
        Optional ByVal state As RadioButtonState = RadioButtonState.UnCheckedNormal, _
        Optional ByVal focus As Boolean = False, _
        Optional ByVal text As String = Nothing, Optional ByVal font As Font = Nothing, _
        Optional ByVal textAlign As ContentAlignment = ContentAlignment.MiddleLeft, _
        Optional ByVal image As Bitmap = Nothing, _
        Optional ByVal imageAlign As ContentAlignment = ContentAlignment.MiddleCenter)
        Dim bstate As System.Windows.Forms.ButtonState
        Dim disable As Boolean
        ' First the push and disabled look are chosen, then Checked is added on top, so
        ' CheckedPressed becomes Pushed Or Checked.
        Select Case state
            Case RadioButtonState.UnCheckedPressed, RadioButtonState.CheckedPressed
                bstate = System.Windows.Forms.ButtonState.Pushed
            Case RadioButtonState.UnCheckedDisabled, RadioButtonState.CheckedDisabled
                bstate = System.Windows.Forms.ButtonState.Inactive
            Case Else
                bstate = System.Windows.Forms.ButtonState.Normal
        End Select
        Select Case state
            Case RadioButtonState.CheckedNormal, RadioButtonState.CheckedHot, RadioButtonState.CheckedPressed, RadioButtonState.CheckedDisabled
                bstate = bstate Or System.Windows.Forms.ButtonState.Checked
        End Select
        ' The glyph strip is 13 pixels wide and spans the full height of bounds.
        ControlPaint.DrawRadioButton(g, _
            New Rectangle(bounds.Left, bounds.Top, 13, bounds.Height), _
            bstate)
        Dim newbounds As Rectangle
        ' For bounds 100 wide at Left 0, the text area is X 17, Width 83.
        newbounds = New Rectangle(bounds.Left + 17, bounds.Top, bounds.Width - 17, bounds.Height)
        disable = state = RadioButtonState.UnCheckedDisabled Or state = RadioButtonState.CheckedDisabled
        DrawImage(g, newbounds, image, imageAlign, disable)
        Dim forecolor As Color = SystemColors.ControlText
        If disable Then forecolor = SystemColors.ControlLight
        DrawText(g, newbounds, text, forecolor, font, textAlign, disable)
        If focus Then
            ControlPaint.DrawFocusRectangle(g, newbounds)
        End If
    End Sub
#End Region
#Region "CheckBox"
    ''' <summary>
    ''' Themed check box when supported, classic check box if themed drawing throws or themes are
    ''' off.
    ''' </summary>
    Public Sub DrawCheckBox _
        (ByVal g As Graphics, ByVal bounds As Rectangle, _
        Optional ByVal state As CheckBoxState = CheckBoxState.UnCheckedNormal, _
        Optional ByVal focus As Boolean = False, _
        Optional ByVal text As String = Nothing, Optional ByVal font As Font = Nothing, _
        Optional ByVal textAlign As ContentAlignment = ContentAlignment.MiddleCenter, _
        Optional ByVal image As Bitmap = Nothing, _
        Optional ByVal imageAlign As ContentAlignment = ContentAlignment.MiddleCenter)
        Dim blnSuccess As Boolean = False
        If ThemeSupported Then
            Try
                DrawThemeCheckBox(g, bounds, state, focus, text, font, textAlign, image, imageAlign)
                blnSuccess = True
            Catch ex As Exception
                blnSuccess = False
            End Try
        End If
        ' Safety plan
        If blnSuccess Then
        Else
            DrawClassicCheckBox(g, bounds, state, focus, _
                    text, font, textAlign, image, imageAlign)
        End If
    End Sub

    ''' <summary>
    ''' Same layout as the themed radio button but with the check box part: glyph at natural width
    ''' on the left, image and text four pixels to its right, and an exception on any failed step.
    ''' </summary>
    Public Sub DrawThemeCheckBox _
        (ByVal g As Graphics, ByVal bounds As Rectangle, _
        Optional ByVal state As CheckBoxState = CheckBoxState.UnCheckedNormal, _
        Optional ByVal focus As Boolean = False, _
        Optional ByVal text As String = Nothing, Optional ByVal font As Font = Nothing, _
        Optional ByVal textAlign As ContentAlignment = ContentAlignment.MiddleLeft, _
        Optional ByVal image As Bitmap = Nothing, _
        Optional ByVal imageAlign As ContentAlignment = ContentAlignment.MiddleCenter)
        Dim blnSuccess As Boolean = False
        Dim displaysize As Size
        Dim backgroundBounds As Rectangle
        '' GetThemeHandle
        Dim themeh As ThemeHandle = GetThemeHandle(ThemePartsClass.Button)
        '' GetThemePartsTrueSize
        If ThemeSupported Then
            ' The state integer covers the unchecked, checked and mixed groups directly.
            blnSuccess = GetThemePartsTrueSize(themeh, ThemeXP.UxThemeButtonParts.BP_CHECKBOX, _
                                                state, g, displaysize)
        End If
        '' Draw CheckBox
        Dim drawTextFlags As Integer
        If blnSuccess Then
            blnSuccess = DrawThemeParts(themeh, ThemeXP.UxThemeButtonParts.BP_CHECKBOX, _
                 state, g, New Rectangle(bounds.Left, bounds.Top, displaysize.Width, bounds.Height), _
                 New Rectangle, False)
        End If
        ' A 13-pixel glyph and bounds 120 wide at Left 10 give a text area at X 27, Width 103.
        backgroundBounds = New Rectangle(bounds.Left + displaysize.Width + 4, _
                            bounds.Top, bounds.Width - 4 - displaysize.Width, bounds.Height)
        If blnSuccess Then
            ' All three disabled states, including MixedDisabled, grey the image.
            DrawImage(g, backgroundBounds, image, imageAlign, _
                      state = CheckBoxState.UnCheckedDisabled _
                      OrElse state = CheckBoxState.CheckedDisabled OrElse state = CheckBoxState.MixedDisabled)
            ' Draw Text
            If text Is Nothing OrElse text.Equals("") OrElse font Is Nothing Then
            Else
                drawTextFlags = ContentAlignmentToDrawTextFlags(textAlign) Or ThemeXP.DrawTextFlags.DT_SINGLELINE Or ThemeXP.DrawTextFlags.DT_WORD_ELLIPSIS
                blnSuccess = DrawThemeText(themeh, ThemeXP.UxThemeButtonParts.BP_CHECKBOX, state, g, backgroundBounds, text, font, drawTextFlags)
            End If
        End If
        If blnSuccess Then
            If focus Then
                ControlPaint.DrawFocusRectangle(g, backgroundBounds)
            End If
        End If
        If blnSuccess Then
        Else
            Throw New Exception("Failed DrawThemeCheckBox")
        End If
    End Sub

    ''' <summary>
    ''' Classic check box: ControlPaint draws the box, and mixed states get a filled square drawn on
    ''' top since ControlPaint's box has no indeterminate look here.
    ''' </summary>
    Public Sub DrawClassicCheckBox _
        (ByVal g As Graphics, ByVal bounds As Rectangle, _
        Optional ByVal state As CheckBoxState = CheckBoxState.UnCheckedNormal, _
        Optional ByVal focus As Boolean = False, _
        Optional ByVal text As String = Nothing, Optional ByVal font As Font = Nothing, _
        Optional ByVal textAlign As ContentAlignment = ContentAlignment.MiddleLeft, _
        Optional ByVal image As Bitmap = Nothing, _
        Optional ByVal imageAlign As ContentAlignment = ContentAlignment.MiddleCenter)
        Dim bstate As System.Windows.Forms.ButtonState
        Dim disable As Boolean
        Select Case state
            Case CheckBoxState.UnCheckedPressed, CheckBoxState.CheckedPressed, CheckBoxState.MixedPressed
                bstate = System.Windows.Forms.ButtonState.Pushed
            Case CheckBoxState.UnCheckedDisabled, CheckBoxState.CheckedDisabled, CheckBoxState.MixedDisabled
                bstate = System.Windows.Forms.ButtonState.Inactive
            Case Else
                bstate = System.Windows.Forms.ButtonState.Normal
        End Select
        ' Mixed states are left without Checked so the box is drawn empty before the square is
        ' added.
        Select Case state
            Case CheckBoxState.CheckedNormal, CheckBoxState.CheckedHot, CheckBoxState.CheckedPressed, CheckBoxState.CheckedDisabled
                bstate = bstate Or System.Windows.Forms.ButtonState.Checked
        End Select
        ' Box strip 13 pixels wide, full height of bounds.
        ControlPaint.DrawCheckBox(g, _
                New Rectangle(bounds.Left, bounds.Top, 13, bounds.Height), _
                bstate)
        ' The 7 by 7 square is placed 3 pixels inside a 13-pixel box centred vertically, for
        ' example height 21 gives Top + (8 \ 2) + 3 = Top + 7.
        Select Case state
            Case CheckBoxState.MixedDisabled
                g.FillRectangle(New SolidBrush(SystemColors.GrayText), _
                    New Rectangle(bounds.Left + 3, _
                    bounds.Top + ((bounds.Height - 13) \ 2) + 3, 7, 7))
            Case CheckBoxState.MixedNormal, CheckBoxState.MixedHot, CheckBoxState.MixedPressed
                g.FillRectangle(New SolidBrush(SystemColors.ControlText), _
                    New Rectangle(bounds.Left + 3, _
                    bounds.Top + ((bounds.Height - 13) \ 2) + 3, 7, 7))
        End Select
        Dim newbounds As Rectangle
        newbounds = New Rectangle(bounds.Left + 17, bounds.Top, bounds.Width - 17, bounds.Height)
        ' Any of the three disabled states counts as disabled here.
        disable = state = CheckBoxState.UnCheckedDisabled Or state = CheckBoxState.CheckedDisabled OrElse state = CheckBoxState.MixedDisabled
        DrawImage(g, newbounds, image, imageAlign, disable)
        Dim forecolor As Color = SystemColors.ControlText
        If disable Then forecolor = SystemColors.ControlLight
        DrawText(g, newbounds, text, forecolor, font, textAlign, disable)
        If focus Then
            ControlPaint.DrawFocusRectangle(g, newbounds)
        End If
    End Sub
#End Region
#Region "GroupBox"
    ''' <summary>
    ''' Themed group box when supported, classic group box if themed drawing throws or themes are
    ''' off; the target control is needed only by the themed path to paint behind the caption.
    ''' </summary>
    Public Sub DrawGroupBox _
        (ByVal g As Graphics, ByVal bounds As Rectangle, _
        ByVal targetcontrol As Control, _
        Optional ByVal state As GroupBoxState = GroupBoxState.Normal, _
        Optional ByVal text As String = Nothing, Optional ByVal font As Font = Nothing)
        Dim blnSuccess As Boolean = False
        If ThemeSupported Then
            Try
                DrawThemeGroupBox(g, bounds, targetcontrol, state, text, font)
                blnSuccess = True
            Catch ex As Exception
                blnSuccess = False
            End Try
        End If
        ' Safety plan
        If blnSuccess Then
        Else
            ' The classic path does not need targetcontrol.
            DrawClassicGroupBox(g, bounds, state, text, font)
        End If
    End Sub

    ''' <summary>
    ''' Draws the group frame starting half a caption height below Top, so the line runs through the
    ''' caption. It then paints over the frame under the caption with the control's back colour, or
    ''' the parent's background when BackColor is Transparent, and draws the caption with the
    ''' theme's text colour. Any failure throws so DrawGroupBox can fall back.
    ''' </summary>
    Public Sub DrawThemeGroupBox _
       (ByVal g As Graphics, ByVal bounds As Rectangle, _
       ByVal targetcontrol As Control, _
       Optional ByVal state As GroupBoxState = GroupBoxState.Normal, _
       Optional ByVal text As String = Nothing, Optional ByVal font As Font = Nothing)
        Dim blnSuccess As Boolean = False
        Dim backheight As Integer
        Dim backgroundBounds As Rectangle
        Dim displaysize As Size
        '' GetThemeHandle
        Dim themeh As ThemeHandle = GetThemeHandle(ThemePartsClass.Button)
        ' With no text or font displaysize stays zero, so the frame starts at Top and the caption
        ' backing is only 1 by 1.
        If text Is Nothing OrElse text.Equals("") OrElse font Is Nothing Then
        Else
            displaysize = g.MeasureString(text, font).ToSize()
        End If
        '' Draw GroupBox
        backheight = CInt(displaysize.Height / 2)
        ' For a caption 14 pixels high the frame starts 7 pixels below Top and is 7 pixels
        ' shorter.
        backgroundBounds = New Rectangle(bounds.Left, bounds.Top + backheight, _
                    bounds.Width, bounds.Height - backheight)
        If ThemeSupported Then
            ' The throwaway rectangle fills the ByRef content argument; no content area is
            ' requested.
            blnSuccess = DrawThemeParts(themeh, ThemeXP.UxThemeButtonParts.BP_GROUPBOX, state, g, backgroundBounds, _
                                        New Rectangle, False)
        End If
        Dim rcTextBackground As Rectangle
        If blnSuccess Then
            ' The caption backing starts 7 pixels from the left edge and is one pixel larger than
            ' the measured text.
            rcTextBackground = New Rectangle(bounds.Left + 7, bounds.Top, _
                        displaysize.Width + 1, displaysize.Height + 1)
            ' Clamped so the backing never runs past the right edge of bounds.
            If rcTextBackground.Width > (bounds.Width - 7) Then
                rcTextBackground.Width = bounds.Width - 7
            End If
            Dim colBackColor As Color = targetcontrol.BackColor
            ' A transparent control has no colour of its own to erase with, so the parent window's
            ' background is copied in instead.
            If colBackColor.Equals(Color.Transparent) Then
                ' Failure to paint the parent background also fails the whole method.
                blnSuccess = Me.DrawThemeParentBackground(targetcontrol.Handle, g, rcTextBackground)
            Else
                Using brush As New SolidBrush(targetcontrol.BackColor)
                    g.FillRectangle(brush, rcTextBackground)
                End Using
            End If
            '' DrawText
            If blnSuccess AndAlso text IsNot Nothing AndAlso Not text.Equals("") AndAlso font IsNot Nothing Then
                ' The caption is shifted two pixels right of its backing, leaving a small gap
                ' after the frame line.
                rcTextBackground.Offset(2, 0)
                ' DT_VCENTER is the value the alignment mapping gives for the middle row, so the
                ' caption is vertically centred and left aligned.
                Dim flags As Integer = ThemeXP.DrawTextFlags.DT_VCENTER Or ThemeXP.DrawTextFlags.DT_SINGLELINE Or ThemeXP.DrawTextFlags.DT_WORD_ELLIPSIS
                blnSuccess = DrawThemeText(themeh, ThemeXP.UxThemeButtonParts.BP_GROUPBOX, state, g, rcTextBackground, text, font, flags)
            End If
        End If
        If blnSuccess Then
        Else
            ' Reached when the frame, background or caption step failed.
            Throw New Exception("Failed DrawThemeGroupBox")
        End If
    End Sub

    ''' <summary>
    ''' Classic group box: an etched frame of a light and a dark rectangle with the caption cut out
    ''' of it, and caption text in ControlText or, when disabled, GrayText with a light shadow.
    ''' </summary>
    Public Sub DrawClassicGroupBox _
        (ByVal g As Graphics, ByVal bounds As Rectangle, _
        Optional ByVal state As GroupBoxState = GroupBoxState.Normal, _
        Optional ByVal text As String = Nothing, Optional ByVal font As Font = Nothing)
        Dim backheight As Integer
        Dim displaysize As Size
        If text Is Nothing OrElse text.Equals("") OrElse font Is Nothing Then
        Else
            displaysize = g.MeasureString(text, font).ToSize()
        End If
        ' Create border rectangle
        backheight = CInt(displaysize.Height / 2)
        ' The frame region starts half a caption height down; the same rectangle sets the clip
        ' region below.
        Dim border As Rectangle = New Rectangle(bounds.Left, bounds.Top + backheight, _
                    bounds.Width, bounds.Height - backheight)
        ' The caption backing starts 7 pixels in, is one pixel larger than the text and is clamped
        ' to the right edge.
        Dim textback As Rectangle = New Rectangle(bounds.Left + 7, bounds.Top, _
                    displaysize.Width + 1, displaysize.Height + 1)
        If textback.Width > (bounds.Width - 7) Then
            textback.Width = bounds.Width - 7
        End If
        ' Set background region to area within margin
        Dim originalClipRegion As Region = g.Clip
        Dim backClipRegion As New Region(border)
        Dim adjust As Integer = 2
        ' The drawn frame is two pixels smaller than the area so the light copy, offset by one,
        ' still falls inside bounds.
        Dim backingbounds As Rectangle = New Rectangle(bounds.Left, bounds.Top + backheight, _
                        bounds.Width - adjust, bounds.Height - backheight - adjust)
        border = backingbounds
        ' XOR with the caption rectangle cuts the caption out of the clip, so the frame's top line
        ' is not drawn behind the text.
        backClipRegion.Xor(textback)
        g.Clip = backClipRegion
        ' Draw outer rectangle
        border.Offset(1, 1)
        ' The light rectangle is drawn one pixel down and right, then the dark one at the original
        ' place, giving the etched look.
        g.DrawRectangle(SystemPens.ControlLightLight, border)
        border.Offset(-1, -1)
        g.DrawRectangle(SystemPens.ControlDark, border)
        ' Draw text in requested color
        g.Clip = New Region(textback)
        ' Clip is set to the caption rectangle before the two-pixel shift, so text pushed past its
        ' right edge is cut off.
        textback.Offset(2, 0)
        ' Create text color
        Dim TextForeColor As Color = SystemColors.ControlText
        If state = GroupBoxState.Disabled Then
            TextForeColor = SystemColors.GrayText
        End If
        ' Create format string
        Dim format As StringFormat = New StringFormat(StringFormatFlags.NoWrap)
        format.Trimming = StringTrimming.EllipsisCharacter
        format.HotkeyPrefix = Drawing.Text.HotkeyPrefix.Show
        ' Draw text
        If state = GroupBoxState.Disabled Then
            ' Disabled captions get a light copy one pixel down and right first, so the grey text
            ' on top appears embossed.
            g.DrawString(text, font, SystemBrushes.ControlLightLight, _
                   New RectangleF(textback.X + 1, textback.Y + 1, textback.Width, textback.Height), format)
        End If
        ' Drawn in ControlText, or GrayText when disabled, with no wrapping, ellipsis trimming and
        ' underlined access keys.
        g.DrawString(text, font, SystemBrushes.FromSystemColor(TextForeColor), _
               New RectangleF(textback.X, textback.Y, textback.Width, textback.Height), format)
        ' Return clipping region to previous region
        g.Clip = originalClipRegion
    End Sub
#End Region
End Class
