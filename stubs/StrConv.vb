''' <summary>
''' Stand-in for the Chinese conversions of Microsoft.VisualBasic's StrConv, which throw
''' PlatformNotSupportedException under Mono. Standing in the root namespace, it is found ahead
''' of Microsoft.VisualBasic.Strings by Form1's unchanged calls, and hands the text to Debian's
''' OpenCC library (libopencc1.1): t2s.json for SimplifiedChinese, s2t.json for TraditionalChinese.
''' </summary>
Module OpenCCStrConv

    Private Declare Function opencc_open Lib "libopencc.so.1.1" (ByVal configFileName As String) As IntPtr
    Private Declare Function opencc_convert_utf8 Lib "libopencc.so.1.1" (ByVal opencc As IntPtr, ByVal input As Byte(), ByVal length As UIntPtr) As IntPtr
    Private Declare Sub opencc_convert_utf8_free Lib "libopencc.so.1.1" (ByVal str As IntPtr)
    Private Declare Function opencc_close Lib "libopencc.so.1.1" (ByVal opencc As IntPtr) As Integer

    ''' <summary>
    ''' 簡体・繁体変換
    ''' </summary>
    ''' <param name="str">変換する文字列</param>
    ''' <param name="Conversion">VbStrConv.SimplifiedChinese か VbStrConv.TraditionalChinese</param>
    Public Function StrConv(ByVal str As String, ByVal Conversion As VbStrConv) As String

        Dim config As String = If(Conversion = VbStrConv.SimplifiedChinese, "t2s.json", "s2t.json")
        Dim opencc As IntPtr = opencc_open(config)

        If opencc = New IntPtr(-1) Then
            Throw New InvalidOperationException("OpenCC could not open " & config)
        End If

        Try
            Dim input As Byte() = System.Text.Encoding.UTF8.GetBytes(str)
            Dim output As IntPtr = opencc_convert_utf8(opencc, input, New UIntPtr(CUInt(input.Length)))

            ' 結果は NUL 終端の UTF-8
            Dim length As Integer = 0
            Do While System.Runtime.InteropServices.Marshal.ReadByte(output, length) <> 0
                length += 1
            Loop

            Dim bytes(length - 1) As Byte
            System.Runtime.InteropServices.Marshal.Copy(output, bytes, 0, length)
            opencc_convert_utf8_free(output)

            Return System.Text.Encoding.UTF8.GetString(bytes)
        Finally
            opencc_close(opencc)
        End Try

    End Function

End Module
