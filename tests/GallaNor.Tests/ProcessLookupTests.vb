Public Class ProcessLookupTests

    ' The instant snapshot's look-up of a running Excel, while short processes start and end
    ' around it: a process that ends after it was listed is passed over.
    <Fact>
    Public Sub ProcessLookupGoesOnWhileProcessesComeAndGo()
        Dim busy = True
        Dim starter As New Threading.Thread(Sub()
                                                 While busy
                                                     Process.Start("true").WaitForExit()
                                                 End While
                                             End Sub)
        starter.Start()
        Try
            Dim sw = Stopwatch.StartNew()
            While sw.ElapsedMilliseconds < 2000
                Dim path = "x", kind As GallaNor.ProcessAndWindowModule.BinaryType
                GallaNor.ProcessAndWindowModule.GetapplicationPathandTypeByProcessName("EXCEL", path, kind)
                Assert.Equal("", path)
            End While
        Finally
            busy = False
            starter.Join()
        End Try
    End Sub
End Class
