''' <summary>
''' Version numbers of programs and databases (Major.Minor.Build.Revision) and their comparisons.
''' BRISATIXVersion is the old name of ECTVersion; the two convert into each other.
''' </summary>
Public Module VersionModule

    Public Structure ECTVersion
        Public Major As Integer
        Public Minor As Integer
        Public Build As Integer
        Public Revision As Integer

        Public Sub New(ByVal major As Integer, ByVal minor As Integer, ByVal build As Integer, ByVal revision As Integer)
            Me.Major = major : Me.Minor = minor : Me.Build = build : Me.Revision = revision
        End Sub

        Public Sub Initialize()
            Major = 0 : Minor = 0 : Build = 0 : Revision = 0
        End Sub

        ''' <summary>Reads "1.1.0.0" (parts split by separator); missing parts stay 0.</summary>
        Public Sub AssegnaDaStringa(ByVal text As String, ByVal separator As String)
            Initialize()
            Dim parts As String() = Split(text, separator)
            If parts.Length > 0 Then Major = CInt(Val(parts(0)))
            If parts.Length > 1 Then Minor = CInt(Val(parts(1)))
            If parts.Length > 2 Then Build = CInt(Val(parts(2)))
            If parts.Length > 3 Then Revision = CInt(Val(parts(3)))
        End Sub
    End Structure

    Public Structure BRISATIXVersion
        Public Major As Integer
        Public Minor As Integer
        Public Build As Integer
        Public Revision As Integer

        Public Sub AssegnaDaStringa(ByVal text As String, ByVal separator As String)
            Dim v As New ECTVersion
            v.AssegnaDaStringa(text, separator)
            Major = v.Major : Minor = v.Minor : Build = v.Build : Revision = v.Revision
        End Sub

        Public Shared Widening Operator CType(ByVal v As BRISATIXVersion) As ECTVersion
            Return New ECTVersion(v.Major, v.Minor, v.Build, v.Revision)
        End Operator

        Public Shared Widening Operator CType(ByVal v As ECTVersion) As BRISATIXVersion
            Return New BRISATIXVersion With {.Major = v.Major, .Minor = v.Minor, .Build = v.Build, .Revision = v.Revision}
        End Operator
    End Structure

    ''' <summary>Compares two versions on their first count parts: negative, zero or positive.</summary>
    Private Function Confronta(ByVal a As ECTVersion, ByVal b As ECTVersion, ByVal count As Integer) As Integer
        Dim pa As Integer() = {a.Major, a.Minor, a.Build, a.Revision}
        Dim pb As Integer() = {b.Major, b.Minor, b.Build, b.Revision}
        For i As Integer = 0 To count - 1
            If pa(i) <> pb(i) Then Return pa(i).CompareTo(pb(i))
        Next
        Return 0
    End Function

    ''' <summary>a >= b on Major, Minor and Build (the revision is not compared).</summary>
    Public Function VersioneMaggioreOUguale_Main(ByVal a As ECTVersion, ByVal b As ECTVersion) As Boolean
        Return Confronta(a, b, 3) >= 0
    End Function

    ''' <summary>a >= b on all four parts.</summary>
    Public Function VersioneMaggioreOUguale_COMPLETA(ByVal a As ECTVersion, ByVal b As ECTVersion) As Boolean
        Return Confronta(a, b, 4) >= 0
    End Function

    ''' <summary>a &lt; b on all four parts.</summary>
    Public Function VersioneMinore_COMPLETA(ByVal a As ECTVersion, ByVal b As ECTVersion) As Boolean
        Return Confronta(a, b, 4) < 0
    End Function

    ''' <summary>a &lt;= b on all four parts.</summary>
    Public Function VersioneMinoreOUguale_COMPLETA(ByVal a As ECTVersion, ByVal b As ECTVersion) As Boolean
        Return Confronta(a, b, 4) <= 0
    End Function

End Module

''' <summary>Database field type numbers (the codes AggiungiCampo and DBMsTypeName take).</summary>
Public Enum dbELVENODbTypeNumber
    [Boolean] = 1
    [Byte] = 2
    Int16 = 3
    Int32 = 4
    [Double] = 7
    [String] = 10
    ' The calibration editor's names (SearchField) of the text and number columns of its lists.
    Testo = [String]
    NumF = Int32
End Enum
