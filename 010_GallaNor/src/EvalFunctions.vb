''' <summary>
''' InInvoice領域で提供する関数
''' </summary>
Public Class EvalFunctions

    ''' <summary>
    ''' Each EvalFunctions object creates one Matter instance, so every call to Matter() returns
    ''' this same object.
    ''' </summary>
    Private _Matter As New Matter

    ''' <summary>
    ''' .Netライブラリのmathクラスから該当する関数の値を返す
    ''' </summary>
    ''' <remarks>この関数では値を返す前に加工する必要がないのでmathクラスから呼び出している</remarks>
    Public Function Sin(ByVal v As Double) As Double
        Return Math.Sin(v)
    End Function

    Public Function [Now]() As DateTime
        Return Microsoft.VisualBasic.DateAndTime.Now()
    End Function

    Public Function Today() As DateTime
        ' Unlike Now, this returns the current date with its time part set to midnight.
        Return Microsoft.VisualBasic.DateAndTime.Today()
    End Function

    Public Function Rnd() As Integer
        ' Randomize reseeds from the system timer before each draw. Rnd gives a value in [0,1),
        ' and CInt rounds the scaled value, so 0.996 becomes 99.6 and then 100; the result runs
        ' from 0 to 100 inclusive.
        Randomize()
        Return CInt(Microsoft.VisualBasic.Rnd() * 100.0F)
    End Function

    Public Function Random() As Integer
        ' Same computation as Rnd, offered under a second name.
        Randomize()
        Return CInt(Microsoft.VisualBasic.Rnd() * 100.0F)
    End Function

    ''' <summary>
    ''' Matter関数
    ''' </summary>
    Public Function Matter() As Matter
        Return _Matter
    End Function

    ''' <summary>
    ''' VBのMid関数のラップ
    ''' </summary>
    Public Function Mid(ByVal str As String, ByVal index As Double) As String
        ' Mid counts from 1, and CInt rounds half to even, so Mid("abcde", 2.5) starts at position
        ' 2 and returns "bcde".
        Return Microsoft.VisualBasic.Mid(str, CInt(index))
    End Function

    Public Function Mid(ByVal str As String, ByVal index As Double, ByVal len As Double) As String
        Return Microsoft.VisualBasic.Mid(str, CInt(index), CInt(len))
    End Function

    Public Function Len(ByVal str As String) As Double
        ' The length is returned as Double so it can be passed straight into the Double parameters
        ' of the other functions.
        Return Microsoft.VisualBasic.Len(str)
    End Function

    Public Function Trim(ByVal str As String) As String
        Return Microsoft.VisualBasic.Trim(str)
    End Function

    Public Function Ifn(ByVal cond As Boolean, ByVal TrueValue As Double, ByVal FalseValue As Double) As Double
        ' Both values are evaluated before the choice is made, because they arrive as ordinary
        ' arguments.
        If cond Then
            Return TrueValue
        End If

        Return FalseValue
    End Function

    Public Function Ifd(ByVal cond As Boolean, ByVal TrueValue As Date, ByVal FalseValue As Date) As Date
        If cond Then
            Return TrueValue
        End If

        Return FalseValue
    End Function

    Public Function Ifs(ByVal cond As Boolean, ByVal TrueValue As String, ByVal FalseValue As String) As String
        If cond Then
            Return TrueValue
        End If

        Return FalseValue
    End Function

    Public Function Format(ByVal value As Object, ByVal style As String) As String
        Return Microsoft.VisualBasic.Format(value, style)
    End Function

    ''' <summary>
    ''' con2toUCase
    ''' </summary>
    Public Function UCase(ByVal value As String) As String
        Return Microsoft.VisualBasic.UCase(value)
    End Function

    ''' <summary>
    ''' con2LCase
    ''' </summary>
    Public Function LCase(ByVal value As String) As String
        Return Microsoft.VisualBasic.LCase(value)
    End Function

    ''' <summary>
    ''' con2WCase
    ''' </summary>
    Public Function WCase(ByVal value As String) As String
        ' This calls the class's own Len, which gives 0 for Nothing as well as for "", so both
        ' cases return "" before Substring could fail.
        If Len(value) = 0 Then Return ""
        ' For example, "hELLO" becomes "H" + "ello" = "Hello"; a one-character string gets an
        ' empty tail.
        Return Microsoft.VisualBasic.UCase(value.Substring(0, 1)) + Microsoft.VisualBasic.LCase(value.Substring(1))
    End Function

    Public Function [Date](ByVal year As Double, ByVal month As Double, ByVal day As Double) As DateTime
        ' CInt rounds each part; an impossible date such as month 13 makes the DateTime
        ' constructor throw.
        Return New DateTime(CInt(year), CInt(month), CInt(day))
    End Function

    Public Function Int(ByVal value As Double) As Double
        ' Int rounds toward negative infinity, so -2.5 gives -3.
        Return Microsoft.VisualBasic.Int(value)
    End Function

    Public Function Round(ByVal value As Double) As Double
        ' Math.Round without a mode rounds half to even: 2.5 gives 2 and 3.5 gives 4.
        Return System.Math.Round(value)
    End Function
End Class
''' <summary>
''' 案件マスタ関数例示用クラス
''' </summary>
''' <remarks>InInvoiceファイルで定義している関数から呼び出される</remarks>
Public Class Matter
    ''' <summary>
    ''' 案件(Matter)マスタの項目"受付日付"(DateOpened)を返す
    ''' </summary>
    Public Function DateOpened() As Date
        ' Returns a fixed literal, because Matter holds no state to read from.
        Return #1/2/2003#
    End Function

    ''' <summary>
    ''' 案件(Matter)マスタの項目"未払い額・うちの取り分"(UnpaidBill)を返す
    ''' </summary>
    Public Function UnpaidBill() As Double
        Return 123456.78
    End Function
End Class
