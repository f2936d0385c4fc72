' Creates, places, times and closes UCPopUp notifications, stacking each new one above those
' already open near the bottom right of the primary screen. ShowPopup builds the control and picks
' colours from the Windows theme setting or from caller-supplied Struct_Color values. It then
' registers the control and a one-second Windows Forms timer under the same popup ID in two
' hashtables. The timer's Tag counts down seconds; when it runs out, OnTimedEvent closes the
' popup, drops both entries and raises PopupAction with CLOSE. Button clicks and ClosePopup only
' zero that countdown, so the real close happens on the next tick.
Imports Microsoft.Win32
Imports System.Windows.Media

Namespace EvbeRen.WPFUI
Class UCPopUpHandleClass

    ''' <summary>
    ''' Colours for one theme; ShowPopup reads FromBg, ButtonBg and TextColor from whichever
    ''' instance matches the current Windows theme.
    ''' </summary>
    Public Structure Struct_Color
        Public FromBg As System.Windows.Media.Color
        Public ButtonBg As System.Windows.Media.Color
        Public TextColor As System.Windows.Media.Color
        Public TextButtonColor As System.Windows.Media.Color
    End Structure

    ''' <summary>
    ''' Set True only by the four-argument constructor; otherwise ShowPopup uses SystemColors.
    ''' </summary>
    Private UserCustomColor As Boolean = False
    Private inNormalMode As Struct_Color
    Private inDarkMode As Struct_Color
    ''' <summary>
    ''' ShowPopup loads the title icon from this path, so it needs a readable image file here or it
    ''' returns False.
    ''' </summary>
    Private IconPath As String

    Public Shadows Event PopupAction As EventHandler

    ''' <summary>
    ''' Both tables are keyed by popup ID: listPopupTimer holds each popup's countdown timer and
    ''' listPopup its control, until OnTimedEvent removes them.
    ''' </summary>
    Private listPopupTimer As New Hashtable
    Private listPopup As New Hashtable
    Private FromWidth As Integer = 400
    Private FromHeight As Integer = 180
    ''' <summary>
    ''' Space left free at the bottom of the primary screen; popups stack upward from there, with
    ''' popup_dis_Height as the gap between layers.
    ''' </summary>
    Private SYS_MENU_Height As Integer = 230
    Private popup_dis_Height As Integer = 0

    Private Declare Function DeleteObject Lib "gdi32" (hObject As IntPtr) As Boolean

    Public Sub New()

    End Sub

    Public Sub New(inIconPath As String)
        IconPath = inIconPath
    End Sub

    Public Sub New(Optional inFromWidth As Integer = 400, Optional inFromHeight As Integer = 180)
        FromWidth = inFromWidth
        FromHeight = inFromHeight
    End Sub

    Public Sub New(inIconPath As String, NormalMode As Struct_Color, DarkMode As Struct_Color, Optional inFromWidth As Integer = 400, Optional inFromHeight As Integer = 180)
        UserCustomColor = True
        inNormalMode = NormalMode
        inDarkMode = DarkMode
        FromWidth = inFromWidth
        FromHeight = inFromHeight
        IconPath = inIconPath

    End Sub

    Public Property strNeverShowWording() As String

    ''' <summary>
    ''' Tries layer 0 at the bottom, then moves up one popup height per layer until no open popup
    ''' has exactly that VerticalOffset, so a slot freed by a closed popup is reused. Example on a
    ''' 1920x1080 screen with height 180: base Y is 1080-230=850; if a popup sits at 850, layer 1
    ''' gives 850-180=670, and X ends as 1920-403=1517.
    ''' </summary>
    Private Function GetNewPopupPos(FromWidth As Integer, FromHeight As Integer) As Point
        Dim pops As New Point
        Try
            Dim MoniWidth As Integer = System.Windows.SystemParameters.PrimaryScreenWidth
            Dim MoniHeight As Integer = CInt(System.Windows.SystemParameters.PrimaryScreenHeight) - SYS_MENU_Height
            If listPopup.Count > 0 Then
                Dim IsConfit As Boolean = True
                Dim isIn As Boolean = False
                Dim SubLayerCount As Integer = 0
                While IsConfit
                    isIn = False
                    ' 在這須檢查點是否在已登記的Popup中
                    For Each CUC As UCPopUp In listPopup.Values
                        If (CUC.myPopup.VerticalOffset = (MoniHeight - ((SubLayerCount * (FromHeight + popup_dis_Height))))) Then
                            isIn = True
                            Exit For
                        End If
                    Next
                    If isIn Then
                        SubLayerCount += 1
                    Else
                        IsConfit = False
                        pops.X = MoniWidth
                        pops.Y = MoniHeight - ((SubLayerCount * (FromHeight + popup_dis_Height)))
                        Exit While
                    End If
                End While
            Else
                pops.X = MoniWidth
                pops.Y = MoniHeight
            End If

        Catch ex As Exception

        End Try
        ' The fixed 403 does not follow FromWidth; if the screen lookup threw, pops is still (0,0)
        ' and the result is (-403, 0).
        pops.X = pops.X - 403
        Return pops
    End Function

    ''' <summary>
    ''' Returns True only when the popup was opened and its timer registered. Any exception, such as
    ''' an unreadable icon or a popID already in listPopup, gives False. An AutoCloseSec of 0 or
    ''' less means a 10000-second countdown.
    ''' </summary>
    Public Function ShowPopup(inTitle As String, inContext As String, inButtonText As String, popID As String, Optional ShowNeverShow As Boolean = False, Optional AutoCloseSec As Integer = 0) As Boolean
        Dim result As Boolean = False
        Try
            Dim CustomControl1 As New UCPopUp With {
                    .NowPopupID = popID
                }
            CustomControl1.myPopup.IsOpen = False
            Dim newPos As Point = GetNewPopupPos(FromWidth, FromHeight)
            CustomControl1.myPopup.HorizontalOffset = newPos.X
            CustomControl1.myPopup.VerticalOffset = newPos.Y
            CustomControl1.myPopup.Width = FromWidth
            CustomControl1.myPopup.Height = FromHeight
            CustomControl1.txtTitle.Width = (FromWidth - 80)
            CustomControl1.txtContext.Width = (FromWidth - 100)
            If Not ShowNeverShow Then
                CustomControl1.cbNeverShow.Visibility = System.Windows.Visibility.Collapsed
            Else
                CustomControl1.cbNeverShow.Content = strNeverShowWording
            End If

            Dim inColor_BG, inColor_TEXT, inColor_BTBG As System.Windows.Media.Color
            Dim inColor_Mouseover As System.Windows.Media.Color = System.Windows.Media.Color.FromArgb(255, 35, 65, 132)
            Dim inColor_Button As System.Windows.Media.Color = System.Windows.Media.Color.FromArgb(255, 255, 255, 255)
            Dim darkmod As Integer = 0
            Try
                ' Only the second read, SystemUsesLightTheme, decides: 0 selects the dark colours,
                ' while 1 or the -1 default for a missing value selects the normal ones.
                darkmod = Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\Microsoft\Windows\CurrentVersion\Themes\Personalize", "AppsUseLightTheme", -1)
                darkmod = Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\Microsoft\Windows\CurrentVersion\Themes\Personalize", "SystemUsesLightTheme", -1)
            Catch
            End Try
            If darkmod = 0 Then
                If UserCustomColor Then
                    inColor_BG = inDarkMode.FromBg
                    inColor_TEXT = inDarkMode.TextColor
                    inColor_BTBG = inDarkMode.ButtonBg
                Else
                    '使用系統顏色
                    inColor_BG = System.Windows.SystemColors.ControlDarkDarkColor
                    inColor_TEXT = System.Windows.SystemColors.HighlightTextColor
                    inColor_BTBG = System.Windows.SystemColors.ControlDarkColor
                End If
            Else
                If UserCustomColor Then
                    inColor_BG = inNormalMode.FromBg
                    inColor_TEXT = inNormalMode.TextColor
                    inColor_BTBG = inNormalMode.ButtonBg
                Else
                    '使用系統顏色
                    inColor_BG = System.Windows.SystemColors.ControlColor
                    inColor_TEXT = System.Windows.SystemColors.ControlTextColor
                    inColor_BTBG = System.Windows.SystemColors.WindowFrameColor
                End If
            End If

            ' GetHbitmap creates a GDI bitmap that garbage collection does not free, so the
            ' Finally block releases it with DeleteObject even if the WPF conversion throws.
            Dim _Bitmap As Bitmap = New Bitmap(IconPath)
            Dim _HBitmap As IntPtr = _Bitmap.GetHbitmap()
            Try
                CustomControl1.icoTitle.Source =
                    System.Windows.Interop.Imaging.CreateBitmapSourceFromHBitmap(
                        _HBitmap,
                        IntPtr.Zero,
                        System.Windows.Int32Rect.Empty,
                        System.Windows.Media.Imaging.BitmapSizeOptions.FromEmptyOptions())
            Finally
                DeleteObject(_HBitmap)
                _Bitmap.Dispose()
            End Try


            CustomControl1.myPopupBorder.Background = New SolidColorBrush(inColor_BG)
            CustomControl1.txtContext.Foreground = New SolidColorBrush(inColor_TEXT)
            CustomControl1.txtTitle.Foreground = New SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 102, 102, 102))
            CustomControl1.btClose.Foreground = New SolidColorBrush(inColor_TEXT)
            CustomControl1.cbNeverShow.Foreground = New SolidColorBrush(inColor_TEXT)
            CustomControl1.btBackground = New SolidColorBrush(inColor_BTBG)
            CustomControl1.btBackground_Mouseover = New SolidColorBrush(inColor_Mouseover)

            CustomControl1.txtTitle.Text = inTitle
            CustomControl1.txtContext.Text = inContext
            CustomControl1.btOK.Content = inButtonText
            AddHandler CustomControl1.CustomAction, AddressOf Me.CustomControl_CustomAction
            ' Hashtable.Add throws on a duplicate key, so reusing an ID that is still showing
            ' makes ShowPopup fail before this popup opens.
            listPopup.Add(popID, CustomControl1)
            CustomControl1.myPopup.IsOpen = True
            ' Tag holds the seconds left, and each one-second tick decrements it; for example,
            ' AutoCloseSec=5 closes the popup after about five ticks.
            Dim NewTimer As New System.Windows.Forms.Timer
            If AutoCloseSec > 0 Then
                NewTimer.Tag = AutoCloseSec
            Else
                NewTimer.Tag = 10000
            End If
            NewTimer.Interval = 1000
            AddHandler NewTimer.Tick, AddressOf OnTimedEvent
            NewTimer.Enabled = True
            NewTimer.Start()
            listPopupTimer.Add(popID, NewTimer)
            result = True
        Catch ex As Exception

        End Try
        Return result
    End Function

    ''' <summary>
    ''' Stops the timer first, then restarts it while Tag is still positive. Once Tag reaches 0 or
    ''' less, it finds the popup owning this timer, closes it, removes both table entries and raises
    ''' PopupAction with CLOSE.
    ''' </summary>
    Private Sub OnTimedEvent(myObject As Windows.Forms.Timer, myEventArgs As EventArgs)
        Dim gotArgs As New WPFPopupEventArgs
        gotArgs.PopupOP = WPFPopupEventArgs.PopupSel.CLOSE
        Try
            myObject.Stop()
            myObject.Enabled = False
        Catch
        End Try
        myObject.Tag -= 1
        If (myObject.Tag > 0) Then
            myObject.Enabled = True
            myObject.Start()
        Else
            Dim listPopupTimerKeys() As String = Nothing
            Try
                ' Snapshot of the timer keys, taken before any entries are removed.
                ReDim listPopupTimerKeys(listPopupTimer.Count - 1)
                listPopupTimer.Keys.CopyTo(listPopupTimerKeys, 0)
            Catch ex As Exception

            End Try

            For Each key As String In listPopupTimerKeys
                If listPopupTimer(key) Is myObject Then
                    Try
                        Dim ThisUC As UCPopUp = listPopup(key)
                        gotArgs.PopupID = ThisUC.NowPopupID
                        gotArgs.NeverShow = ThisUC.cbNeverShow.IsChecked
                        ThisUC.myPopup.IsOpen = False
                        listPopup.Remove(gotArgs.PopupID)
                    Catch
                    End Try
                End If
            Next
            Try
                listPopupTimer.Remove(gotArgs.PopupID)
            Catch
            End Try

            RaiseEvent PopupAction(Me, gotArgs)
        End If
    End Sub

    ''' <summary>
    ''' Zeroes the clicked popup's countdown so the next tick closes it. It then immediately
    ''' forwards the click's own args (OK or CLOSE, with NeverShow) as PopupAction, and that later
    ''' tick raises a second PopupAction with CLOSE for the same ID.
    ''' </summary>
    Sub CustomControl_CustomAction(sender As Object, e As EventArgs)
        Dim gotArgs As WPFPopupEventArgs = DirectCast(e, WPFPopupEventArgs)
        Dim uc As UCPopUp = DirectCast(sender, UCPopUp)
        Dim listPopupTimerKeys() As String = New String(listPopupTimer.Count - 1) {}
        listPopupTimer.Keys.CopyTo(listPopupTimerKeys, 0)
        For Each key As String In listPopupTimerKeys
            If key = gotArgs.PopupID Then
                Try
                    Dim cTimer As Windows.Forms.Timer = listPopupTimer(key)
                    cTimer.Tag = 0
                Catch

                End Try
            End If
        Next
        RaiseEvent PopupAction(Me, gotArgs)
    End Sub

    ''' <summary>
    ''' Returns True when PopupID has a registered timer; the popup then closes on that timer's next
    ''' tick, within about a second, and PopupAction fires with CLOSE. An unknown ID returns False
    ''' and changes nothing.
    ''' </summary>
    Public Function ClosePopup(PopupID As String) As Boolean
        Dim result As Boolean = False
        Dim ThisUC As UCPopUp = Nothing
        Dim listPopupTimerKeys() As String = New String(listPopupTimer.Count - 1) {}
        listPopupTimer.Keys.CopyTo(listPopupTimerKeys, 0)
        For Each key As String In listPopupTimerKeys
            If key = PopupID Then
                result = True
                Try
                    Dim cTimer As Windows.Forms.Timer = listPopupTimer(key)
                    cTimer.Tag = 0
                Catch

                End Try
            End If
        Next
        Return result
    End Function
End Class

''' <summary>
''' Carries which popup acted, the choice made and the never-show state, from UCPopUp clicks and
''' timer closes to PopupAction handlers.
''' </summary>
Class WPFPopupEventArgs
    Inherits EventArgs

    Public Enum PopupSel
        OK
        CLOSE
        NONE
    End Enum

    Public Property PopupID As String
    Public Property PopupOP As PopupSel
    Public Property NeverShow As Boolean
    Public Sub New()

    End Sub
End Class

End Namespace
