' Stand-in for the date picker of RenvotiaCF_Objs, a control library outside this program.
' Written for this project over the desktop's DateTimePicker: the long format shows day,
' month and year, which fit the screens' narrow boxes (the desktop's long date starts with the weekday).
Namespace Global.RenvotiaCF_Objs.Renvotia_DTPicker

    Public Enum DateTimePickerFormat
        [Long] = 1
        [Short] = 2
        custom = 8
    End Enum

    Public Class Q_DateTimePicker
        Inherits System.Windows.Forms.DateTimePicker

        Public Shadows Property Format() As DateTimePickerFormat
            Get
                Return CType(MyBase.Format, DateTimePickerFormat)
            End Get
            Set(ByVal Value As DateTimePickerFormat)
                If Value = DateTimePickerFormat.custom Then MyBase.CustomFormat = "dd/MM/yyyy"
                If Value = DateTimePickerFormat.Long Then MyBase.CustomFormat = "dd/MM/yy" : Value = DateTimePickerFormat.custom
                MyBase.Format = CType(Value, System.Windows.Forms.DateTimePickerFormat)
            End Set
        End Property
    End Class

End Namespace
