Imports System.Runtime.InteropServices

' Identificador de hardware do Pocket PC (IOCTL_HAL_GET_DEVICEID)
Public Class PocketPC_ID
    Private Const IOCTL_HAL_GET_DEVICEID As Int32 = &H1010054

    Private Declare Function KernelIoControl Lib "coredll.dll" (ByVal dwIoControlCode As Int32, ByVal lpInBuf As IntPtr, ByVal nInBufSize As Int32, ByVal lpOutBuf() As Byte, ByVal nOutBufSize As Int32, ByRef lpBytesReturned As Int32) As Boolean

    ' Devolve o ID em grupos hexadecimais separados por "-": o PresetID e o PlatformID em grupos de 4 bytes
    Public Overrides Function ToString() As String
        Dim OutBuff(255) As Byte, BytesReturned As Int32
        ' The first Int32 of the buffer is set to its full size (256) before the call, as the
        ' structure's size field, and the kernel fills the rest.
        BitConverter.GetBytes(OutBuff.Length).CopyTo(OutBuff, 0)
        If Not KernelIoControl(IOCTL_HAL_GET_DEVICEID, IntPtr.Zero, 0, OutBuff, OutBuff.Length, BytesReturned) Then
            Throw New DeviceIDException("KernelIoControl")
        End If
        ' The next four Int32 fields give, counted from the buffer's start, where the preset and
        ' platform IDs lie and how many bytes each has.
        Dim PresetOffset As Integer = BitConverter.ToInt32(OutBuff, 4), PresetBytes As Integer = BitConverter.ToInt32(OutBuff, 8)
        Dim PlatformOffset As Integer = BitConverter.ToInt32(OutBuff, 12), PlatformBytes As Integer = BitConverter.ToInt32(OutBuff, 16)
        Dim Grupos As New System.Collections.Generic.List(Of String), Grupo As String = ""
        Dim i As Integer
        ' All preset bytes form one group, however many there are.
        For i = 0 To PresetBytes - 1
            Grupo &= OutBuff(PresetOffset + i).ToString("X2")
        Next
        Grupos.Add(Grupo)
        For i = 0 To PlatformBytes - 1
            If i Mod 4 = 0 Then Grupo = ""
            Grupo &= OutBuff(PlatformOffset + i).ToString("X2")
            ' A group closes after every fourth byte or at the last byte, so 10 platform bytes
            ' give groups of 4, 4 and 2 bytes (8, 8 and 4 hex digits).
            If i Mod 4 = 3 Or i = PlatformBytes - 1 Then Grupos.Add(Grupo)
        Next
        Return String.Join("-", Grupos.ToArray)
    End Function
End Class
