Namespace Global.RenvotiaCF_Objs.Renvotia_DTPicker

    Public Enum DateTimePickerFormat
        [Long] = 1
        [Short] = 2
        custom = 8
    End Enum

    ' Selector de datas dos ecrãs (Value, ValueChanged, Location, Size, Format)
    Public Class Q_DateTimePicker
        Inherits System.Windows.Forms.DateTimePicker

        Public Shadows Property Format() As DateTimePickerFormat
            Get
                Return CType(MyBase.Format, DateTimePickerFormat)
            End Get
            Set(ByVal Value As DateTimePickerFormat)
                If Value = DateTimePickerFormat.custom Then MyBase.CustomFormat = "dd/MM/yyyy"
                MyBase.Format = CType(Value, System.Windows.Forms.DateTimePickerFormat)
            End Set
        End Property
    End Class

End Namespace
