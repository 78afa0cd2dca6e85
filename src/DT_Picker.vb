' Creates a native Windows CE date-time picker control inside a form and reads or sets its date
' through window messages. Load_DTPicker first registers the date control classes. It then stores
' the caption text that identifies the host window, and searches the form's window tree with
' creeper and isDTPicker for a window whose text matches that caption. The new picker becomes a
' child of that window, and the handle it returns must be passed to SetDTP_Format,
' DTPicker_SetDate and getDTP_Time. Dates cross the native boundary in the SystemTime class, whose
' eight 16-bit fields are sent as the message lParam.
Option Strict On

Imports System.Globalization
Imports System.Runtime.InteropServices

Module DT_Picker
    'netCF DateTimePicker.

#Region "Methods and Declarations"

    Public Declare Function DestroyWindow Lib "Coredll" (ByVal hwnd As IntPtr) As Integer

    Private Declare Function GetWindowText Lib "Coredll" Alias "GetWindowTextW" (ByVal hwnd As IntPtr, ByVal lpString() As Char, ByVal cch As Integer) As Integer

    Private Declare Function GetWindow Lib "Coredll" (ByVal hwnd As IntPtr, ByVal wCmd As Integer) As IntPtr

    Private Declare Function FindWindow Lib "Coredll" Alias "FindWindowW" (ByVal lpClassName As Char(), ByVal lpWindowName As Char()) As IntPtr

    Private Declare Function SetWindowPos Lib "Coredll" (ByVal hwnd As IntPtr, ByVal hWndInsertAfter As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer

    Public Declare Function SendMessageSTR Lib "Coredll" Alias "SendMessageW" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam() As Char) As Integer

    Public Declare Function SendMessageLNG Lib "Coredll" Alias "SendMessageW" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

    Public Declare Function SendMessageSystemTime Lib "Coredll" Alias "SendMessageW" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As SystemTime) As Integer

    Public Declare Function CreateWindowEx Lib "Coredll" Alias "CreateWindowExW" (ByVal dwExStyle As Integer, ByVal lpClassName As Char(), ByVal lpWindowName As Char(), ByVal dwStyle As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hWndParent As IntPtr, ByVal hMenu As Integer, ByVal hInstance As Integer, ByVal lpParam As Char()) As IntPtr

    Public Declare Function InitCommonControlsEx Lib "Commctrl" (ByRef init As InitCommonControlsExType) As Boolean

    ''' <summary>
    ''' Passed by reference to InitCommonControlsEx; sequential layout keeps dwSize before dwICC as
    ''' the native call reads them.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> Public Structure InitCommonControlsExType
        Public dwSize As Integer
        Public dwICC As Integer
    End Structure

    ''' <summary>
    ''' Window class name given to CreateWindowEx; it only exists after InitCommonControlsEx has
    ''' registered the date classes.
    ''' </summary>
    Private Const DATETIMEPICK_CLASS As String = "SysDateTimePick32"

    Private Const ICC_DATE_CLASSES As Integer = &H100

    Private DTPicker_hWnd As Integer
    Private Const MCSC_BACKGROUND As Integer = 0
    Private Const MCSC_TEXT As Integer = 1
    Private Const MCSC_TITLEBK As Integer = 2
    Private Const MCSC_TITLETEXT As Integer = 3
    Private Const MCSC_MONTHBK As Integer = 4
    Private Const MCSC_TRAILINGTEXT As Integer = 5

    Private Const DTS_UPDOWN As Integer = &H1
    Private Const DTS_SHOWNONE As Integer = &H2
    Private Const DTS_SHORTDATEFORMAT As Integer = &H0
    Private Const DTS_LONGDATEFORMAT As Integer = &H4
    Private Const DTS_TIMEFORMAT As Integer = &H9
    Private Const DTS_APPCANPARSE As Integer = &H10
    Private Const DTS_RIGHTALIGN As Integer = &H20

    ''' <summary>
    ''' DTM_ codes are sent to the picker window itself; the MCM_ codes below reuse several of the
    ''' same numeric values but belong to the month calendar control.
    ''' </summary>
    Private Const DTM_GETSYSTEMTIME As Integer = &H1001
    Private Const DTM_SETSYSTEMTIME As Integer = &H1002
    Private Const DTM_GETRANGE As Integer = &H1003
    Private Const DTM_SETRANGE As Integer = &H1004
    Private Const DTM_SETFORMATA As Integer = &H1005
    Private Const DTM_SETFORMATW As Integer = &H1032
    Private Const DTM_SETMCCOLOR As Integer = &H1006
    Private Const DTM_GETMCCOLOR As Integer = &H1007
    Private Const DTM_GETMONTHCAL As Integer = &H1008
    Private Const DTM_SETMCFONT As Integer = &H1009
    Private Const DTM_GETMCFONT As Integer = &H100A

    Private Const MCM_GETCURSEL As Integer = &H1001
    Private Const MCM_SETCURSEL As Integer = &H1002
    Private Const MCM_GETMAXSELCOUNT As Integer = &H1003
    Private Const MCM_SETMAXSELCOUNT As Integer = &H1004
    Private Const MCM_GETSELRANGE As Integer = &H1005
    Private Const MCM_SETSELRANGE As Integer = &H1006
    Private Const MCM_GETMONTHRANGE As Integer = &H1007
    Private Const MCM_SETDAYSTATE As Integer = &H1008
    Private Const MCM_GETMINREQRECT As Integer = &H1009
    Private Const MCM_SETCOLOR As Integer = &H100A
    Private Const MCM_GETCOLOR As Integer = &H100B
    Private Const MCM_SETTODAY As Integer = &H100C
    Private Const MCM_GETTODAY As Integer = &H100D
    Private Const MCM_HITTEST As Integer = &H100E

    ''' <summary>
    ''' Style bits are distinct flags, so Load_DTPicker can combine them with + and get the same
    ''' result as Or.
    ''' </summary>
    Private Const WS_POPUP As Integer = &H80000000
    Private Const WS_BORDER As Integer = &H800000
    Private Const WS_CHILD As Integer = &H40000000
    Private Const WS_VISIBLE As Integer = &H10000000

    Private Const SWP_NOSIZE As Integer = &H1
    Private Const SWP_NOMOVE As Integer = &H2
    Private Const SWP_NOZORDER As Integer = &H4
    Private Const SWP_NOREDRAW As Integer = &H8
    Private Const SWP_NOACTIVATE As Integer = &H10
    Private Const SWP_FRAMECHANGED As Integer = &H20
    Private Const SWP_SHOWWINDOW As Integer = &H40
    Private Const SWP_HIDEWINDOW As Integer = &H80
    Private Const SWP_NOCOPYBITS As Integer = &H100
    Private Const SWP_NOOWNERZORDER As Integer = &H200

    Private Const GW_HWNDFIRST As Integer = 0
    Private Const GW_HWNDLAST As Integer = 1
    Private Const GW_HWNDNEXT As Integer = 2
    Private Const GW_HWNDPREV As Integer = 3
    Private Const GW_OWNER As Integer = 4
    Private Const GW_CHILD As Integer = 5

    ''' <summary>
    ''' Written by Load_DTPicker before the window search and read by isDTPicker for every window
    ''' visited, so only one search can use it at a time.
    ''' </summary>
    Dim pnlDateTimePickerText As String 'Contains the caption of the DTPicker.

    ''' <summary>
    ''' Returns True whenever SendMessage does not throw; the message's own return value is not
    ''' checked. The format string gets an explicit null terminator because the native side reads a
    ''' zero-terminated wide string.
    ''' </summary>
    Public Function SetDTP_Format(ByVal DTPr_hWnd As IntPtr, ByVal strFormat As String) As Boolean
        Try
            SendMessageSTR(DTPr_hWnd, DTM_SETFORMATW, 0, CType(strFormat & vbNullChar, Char()))
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

#Region "Primary Helpers"

    ''' <summary>
    ''' Builds a readable line holding the last Win32 error code; if that throws, the function
    ''' returns Nothing.
    ''' </summary>
    Private Function getAPI_Error() As String
        Try
            getAPI_Error = "Last WinAPI error No. was: " & CType(Runtime.InteropServices.Marshal.GetLastWin32Error, String)
        Catch ex As Exception

        End Try
    End Function


    ''' <summary>
    ''' Field order matches the native SYSTEMTIME structure, because the send-message declarations
    ''' pass an instance as lParam and the control reads or fills the fields in this sequence.
    ''' </summary>
    Public Class SystemTime
        Public Year As UInt16
        Public Month As UInt16
        Public DayOfWeek As UInt16
        Public Day As UInt16
        Public Hour As UInt16
        Public Minute As UInt16
        Public Second As UInt16
        Public MilliSecond As UInt16

        ''' <summary>
        ''' Orders the parts year-month-day, then hour:minute:second.millisecond.
        ''' </summary>
        Function ToDBString() As String
            Return String.Format("{0:D4}-{1:D2}-{2:D2} {3:D2}:{4:D2}:{5:D2}.{6:D3}", Me.Year.ToString, Me.Month.ToString, Me.Day.ToString, Me.Hour.ToString, Me.Minute.ToString, Me.Second.ToString, Me.MilliSecond.ToString)
        End Function

        ''' <summary>
        ''' Picks the order by comparing the current culture's short date pattern with day-first and
        ''' month-first patterns built around DataSep. Only the day-first match yields
        ''' day/month/year. The month-first match and every other pattern yield month/day/year, and
        ''' the output always uses "/" between parts.
        ''' </summary>
        Function ToDateString() As String
            If DateTimeFormatInfo.CurrentInfo.ShortDatePattern = "dd" & DataSep & "MM" & DataSep & "yyyy" Then
                Return String.Format("{0:D4}/{1:D2}/{2:D4}", Me.Day.ToString, Me.Month.ToString, Me.Year.ToString)
            ElseIf DateTimeFormatInfo.CurrentInfo.ShortDatePattern = "MM" & DataSep & "dd" & DataSep & "yyyy" Then
                Return String.Format("{0:D4}/{1:D2}/{2:D4}", Me.Month.ToString, Me.Day.ToString, Me.Year.ToString)
            Else
                Return String.Format("{0:D4}/{1:D2}/{2:D4}", Me.Month.ToString, Me.Day.ToString, Me.Year.ToString)
            End If
        End Function
    End Class

    ''' <summary>
    ''' Asks the control to fill a SystemTime and returns it as a date string. It returns an empty
    ''' string when the picker holds no date, and Nothing after an exception has been shown in a
    ''' message box.
    ''' </summary>
    Public Function getDTP_Time(ByVal DTP_hWnd As IntPtr) As String
        'This gets the ChosenDate from our DateTimePicker
        Dim ReturnedDate As New SystemTime
        Try
            SendMessageSystemTime(DTP_hWnd, DTM_GETSYSTEMTIME, 0&, ReturnedDate)

            'If no date is set, then day, month and year are zero.....
            If ReturnedDate.Day.ToString = "0" AndAlso ReturnedDate.Month.ToString = "0" AndAlso ReturnedDate.Year.ToString = "0" Then
                getDTP_Time = ""
            Else
                If ReturnedDate Is Nothing Then
                    MsgBox(getAPI_Error, MsgBoxStyle.Critical, "WinAPI Error")
                    getDTP_Time = ""
                Else
                    getDTP_Time = ReturnedDate.ToDateString
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Fout")
        Finally
            ReturnedDate = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Each part of NewDate is copied into its SystemTime field, and MilliSecond stays 0. For
    ''' example, day 5, month 3, 14:07:09 gives Day 5, Month 3, Hour 14, Minute 7, Second 9.
    ''' </summary>
    Public Sub DTPicker_SetDate(ByVal DTPr_hWnd As IntPtr, ByVal NewDate As DateTime)
        'This sets a new Date/Time to our DateTimePicker
        Dim SetDate As New SystemTime With {
            .Day = UInt16.Parse(DatePart(DateInterval.Day, NewDate).ToString),
            .Month = UInt16.Parse(DatePart(DateInterval.Month, NewDate).ToString),
            .Year = UInt16.Parse(DatePart(DateInterval.Year, NewDate).ToString),
            .Second = UInt16.Parse(DatePart(DateInterval.Second, NewDate).ToString),
            .Minute = UInt16.Parse(DatePart(DateInterval.Minute, NewDate).ToString),
            .Hour = UInt16.Parse(DatePart(DateInterval.Hour, NewDate).ToString),
            .DayOfWeek = UInt16.Parse(DatePart(DateInterval.Weekday, NewDate).ToString)
        }

        SendMessageSystemTime(DTPr_hWnd, DTM_SETSYSTEMTIME, 0&, SetDate)
    End Sub

#End Region

#Region "Load DTPicker"

    ''' <summary>
    ''' InitCommonControlsEx must run before CreateWindowEx, or the SysDateTimePick32 class may not
    ''' be registered. The search starts at the form's first child, and the picker is placed at 0,0
    ''' inside the matched window with the requested size. Every failure path shows a message box
    ''' and returns IntPtr.Zero, so callers should test for that before sending messages.
    ''' </summary>
    Public Function Load_DTPicker(ByVal FormHandle As IntPtr, ByVal pnlDTP_Text As String, ByVal cWidth As Integer, ByVal cHeight As Integer, ByVal ShowNone As Boolean) As IntPtr
        Dim InitEx As New InitCommonControlsExType()
        ' dwSize tells the native call which structure version it received; Marshal.SizeOf gives 8
        ' bytes here for two Integers.
        InitEx.dwSize = System.Runtime.InteropServices.Marshal.SizeOf(InitEx)
        InitEx.dwICC = ICC_DATE_CLASSES
        InitCommonControlsEx(InitEx)

        ' Must be set before creeper runs, because isDTPicker compares against it.
        pnlDateTimePickerText = pnlDTP_Text
        Try
            Dim NewPicker As IntPtr
            Dim FirstChild As IntPtr = GetWindow(FormHandle, GW_CHILD)
            Dim ParentPanel As IntPtr = creeper(FirstChild)

            If ParentPanel.Equals(IntPtr.Zero) Then
                MsgBox("Lamentamos, mas ocorreu um erro..." & vbNewLine & "Erro Janela Principal: " & CType(Runtime.InteropServices.Marshal.GetLastWin32Error, String), MsgBoxStyle.Critical, "WinAPI Error")
                Return IntPtr.Zero
            End If

            ' ShowNone only decides whether DTS_SHOWNONE is added, which lets the control hold no
            ' date. That is the state getDTP_Time reports as an empty string.
            If ShowNone = False Then
                NewPicker = CreateWindowEx(0, (DATETIMEPICK_CLASS & vbNullChar).ToCharArray, vbNullChar.ToCharArray, WS_CHILD + WS_VISIBLE + WS_BORDER, 0, 0, cWidth, cHeight, ParentPanel, 0, 0, Nothing)
            Else
                NewPicker = CreateWindowEx(0, (DATETIMEPICK_CLASS & vbNullChar).ToCharArray, vbNullChar.ToCharArray, WS_CHILD + WS_VISIBLE + WS_BORDER + DTS_SHOWNONE, 0, 0, cWidth, cHeight, ParentPanel, 0, 0, Nothing)
            End If

            If NewPicker.Equals(IntPtr.Zero) Then
                MsgBox("Lamentamos, mas ocorreu um erro..." & vbNewLine & CType(Runtime.InteropServices.Marshal.GetLastWin32Error, String), MsgBoxStyle.Critical, "WinAPI Error")
                Return IntPtr.Zero
            Else
                Return NewPicker
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
            Return IntPtr.Zero
        End Try
    End Function

    ''' <summary>
    ''' Depth-first search of the window tree. It tests h, then its first child, and recurses into
    ''' that child, whose own loop walks the child's siblings. After that it moves to h's next
    ''' sibling. It returns the first window whose text matches, or IntPtr.Zero once every sibling
    ''' at this level is used up.
    ''' </summary>
    Private Function creeper(ByVal h As IntPtr) As IntPtr
        Do
            If isDTPicker(h) Then Return h
            Dim J As IntPtr = GetWindow(h, GW_CHILD)
            Dim Found As IntPtr

            If J.Equals(IntPtr.Zero) = False Then
                If (isDTPicker(J)) Then Return J
                Found = creeper(J)
            End If

            ' Found stays zero when h has no child, so the walk goes on to the next sibling.
            If Found.Equals(IntPtr.Zero) = False Then Return Found

            h = GetWindow(h, GW_HWNDNEXT)
        Loop While h.Equals(IntPtr.Zero) = False

        If h.Equals(IntPtr.Zero) Then Return IntPtr.Zero

        Return h
    End Function

    ''' <summary>
    ''' Reads up to 250 characters of window text into a 251-slot buffer, so there is room for the
    ''' terminator. It then compares the whole buffer contents with the stored caption and treats
    ''' only an exact match (CompareTo returning 0) as the target.
    ''' </summary>
    Private Function isDTPicker(ByVal h As IntPtr) As Boolean
        Dim windowTitle As System.Text.StringBuilder = New System.Text.StringBuilder()
        Dim charBuffer As Char() = New Char(250) {}
        GetWindowText(h, charBuffer, 250)
        windowTitle.Append(charBuffer)

        If windowTitle.ToString.CompareTo(pnlDateTimePickerText) = 0 Then
            Return True
        Else
            Return False
        End If
    End Function

#End Region

End Module
