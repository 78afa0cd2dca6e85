' Stand-in for the date picker of RenvotiaCF_Objs, a control library outside this program.
' Written for this project over the desktop's DateTimePicker. The long and short formats show dd/MM/yy:
' day, month and year whole in the screens' narrow boxes (the desktop's long date starts with the weekday,
' its short date with the month and a four-digit year, cut in Expenses' box). Mono's drop-down calendar
' draws a day only where its line fits a cell one font height tall, so the calendar draws in the generic
' sans-serif at 8 points, whose days fit (in Tahoma, the screens' font, or at the default size none is drawn).
Namespace Global.RenvotiaCF_Objs.Renvotia_DTPicker

    Public Enum DateTimePickerFormat
        [Long] = 1
        [Short] = 2
        custom = 8
    End Enum

    Public Class Q_DateTimePicker
        Inherits System.Windows.Forms.DateTimePicker

        Private Shared ReadOnly FonteCalendario As New System.Drawing.Font(System.Drawing.FontFamily.GenericSansSerif, 8)

        Public Sub New()
            MyBase.CalendarFont = FonteCalendario
        End Sub

        ' Mono's picker hands its own font to the calendar on each font change
        Protected Overrides Sub OnFontChanged(ByVal e As System.EventArgs)
            MyBase.OnFontChanged(e)
            MyBase.CalendarFont = FonteCalendario
        End Sub

        Public Shadows Property Format() As DateTimePickerFormat
            Get
                Return CType(MyBase.Format, DateTimePickerFormat)
            End Get
            Set(ByVal Value As DateTimePickerFormat)
                If Value = DateTimePickerFormat.custom Then MyBase.CustomFormat = "dd/MM/yyyy" Else MyBase.CustomFormat = "dd/MM/yy"
                MyBase.Format = System.Windows.Forms.DateTimePickerFormat.Custom
            End Set
        End Property
    End Class

End Namespace
