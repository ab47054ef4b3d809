Imports System.Threading

''' <summary>
''' Clocks 24-bit words out through the parallel port and formats numbers as fixed-width binary
''' strings.
''' </summary>
Module LPT

    Private Declare Function Inp Lib "inpout32.dll" Alias "Inp32" (ByVal PortAddress As Integer) As Integer
    Private Declare Sub Out Lib "inpout32.dll" Alias "Out32" (ByVal PortAddress As Integer, ByVal Value As Integer)

    ''' <summary>
    ''' Clocks out the first 24 elements of Bits. CE stays high, Data carries the bit, and CL
    ''' pulses high then low, each half lasting Delay ms. CE, Data and CL are bit numbers in the
    ''' port byte.
    ''' </summary>
    Public Sub WriteLPT(ByVal Bits() As Short, ByVal LPTPort As Integer, ByVal Delay As Integer, ByVal CE As Short, ByVal Data As Short, ByVal CL As Short)
        Try
            Dim i As Short
            ' Every line sits low before and after a word.
            Out(LPTPort, 0)

            For i = 0 To 23
                Dim PortByte As Integer = 2 ^ CE
                If Bits(i) = 1 Then PortByte = PortByte + 2 ^ Data
                PortByte = PortByte + 2 ^ CL
                Out(LPTPort, PortByte)
                Thread.Sleep(Delay)
                PortByte = PortByte - 2 ^ CL
                Out(LPTPort, PortByte)
                Thread.Sleep(Delay)
            Next i
            Out(LPTPort, 0)
        Catch ex As Exception
            centrafuse.Plugins.CFTools.writeError(ex.Message, ex.StackTrace)
        End Try
    End Sub


    ''' <summary>
    ''' Returns Number as Digits binary digits, most significant first; Number 5 with Digits 4
    ''' gives "0101".
    ''' </summary>
    Public Function Bin(ByRef Number As Integer, ByRef Digits As Short) As String
        Dim Ret(Digits) As Short
        Dim Res As String
        Dim I As Short
        Dim N As Integer

        Ret(Digits) = Number Mod 2
        N = Number

        For I = Digits - 1 To 1 Step -1
            N = N \ 2
            Ret(I) = System.Math.Abs(CInt((N Mod 2) > 0))
        Next

        For I = 1 To Digits
            Res = Res & CStr(Ret(I))
        Next

        Return Res
    End Function

End Module
