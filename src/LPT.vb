Imports System.Threading

''' <summary>
''' Clocks 24-bit words out through the parallel port and formats numbers as fixed-width binary
''' strings.
''' </summary>
Module LPT

    Private Declare Function Inp Lib "inpout32.dll" Alias "Inp32" (ByVal PortAddress As Integer) As Integer
    Private Declare Sub Out Lib "inpout32.dll" Alias "Out32" (ByVal PortAddress As Integer, ByVal Value As Integer)

    ''' <summary>
    ''' Clocks the first 24 elements of asd out as bits. CE stays high, Data carries the bit, and CL
    ''' pulses high then low, each half lasting Delay ms. CE, Data and CL are bit numbers in the
    ''' port byte.
    ''' </summary>
    Public Sub WriteLPT(ByVal asd() As Short, ByVal LPTPort As Integer, ByVal Delay As Integer, ByVal CE As Short, ByVal Data As Short, ByVal CL As Short)
        Try
            Dim i As Short
            ' Every line sits low before and after a word.
            Out(LPTPort, 0) :

            For i = 0 To 23 :
                Dim asdq As Integer = 2 ^ CE
                If asd(i) = "1" Then asdq = asdq + 2 ^ Data :
                asdq = asdq + 2 ^ CL :
                Out(LPTPort, asdq) :
                Thread.Sleep(Delay)
                asdq = asdq - 2 ^ CL :
                Out(LPTPort, asdq) :
                Thread.Sleep(Delay)
            Next i
            Out(LPTPort, 0) :
        Catch ex As Exception
            centrafuse.Plugins.CFTools.writeError(ex.Message, ex.StackTrace)
        End Try
    End Sub


    ''' <summary>
    ''' Returns Sign digits, most significant first; Number 5 with Sign 4 gives "0101".
    ''' </summary>
    Public Function Bin(ByRef [Number] As Integer, ByRef Sign As Short) As String
        Dim Ret(Sign) As Short
        Dim Res As String
        Dim I As Short
        Dim N As Integer

        Ret(Sign) = CShort(Number Mod 2)
        N = Number

        For I = Sign - 1 To 1 Step -1
            N = N \ 2
            Ret(I) = System.Math.Abs(CInt((N Mod 2) > 0))
        Next

        For I = 1 To Sign
            Res = Res & CStr(Ret(I))
        Next

        Return Res
    End Function

End Module
