
''' <summary>
''' Holds one payload that is supplied either as a file path or as a byte array, and produces the
''' other form on first request. Filename writes the buffer to a new hidden temp file, optionally
''' through the protected-file helper, only when no path is set yet. Buffer reads the file once and
''' decrypts it when it begins with the marker text, then caches the result. Each property clears
''' the last error first, so GetError reports only the latest call, and Dispose deletes the file
''' only when Filename created it.
''' </summary>
Public Class HybridData
    Implements IDisposable

    Private webTempFileName_ As String = ""
    Private webBufferBinary_ As Byte() = Nothing 'rende pubblico dall'esterno l'accesso al buffer binario
    ''' <summary>
    ''' Set only when Filename generates the path, so Dispose never deletes a file path the caller
    ''' passed in.
    ''' </summary>
    Private isTempFileCreatedByUs_ As Boolean = False


    Sub New(IN_fileName As String)
        Me.webTempFileName_ = IN_fileName
    End Sub
    Sub New(IN_buffer As Byte())
        Me.webBufferBinary_ = IN_buffer
    End Sub
    Public Function GetError() As String
        Return Me.webLastError
    End Function
    Private webLastError As String = ""
    ReadOnly Property Filename(Optional ByVal doProtect As Boolean = False, Optional ByVal extension As String = "") As String
        Get

            webLastError = ""
            If String.IsNullOrEmpty(Me.webTempFileName_) Then
                ' The random name alone creates no file; a file exists only if the buffer write
                ' below succeeds.
                Me.webTempFileName_ = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
                ' doProtect and extension only matter on this first generation; later calls return
                ' the cached path unchanged.
                If extension <> "" Then
                    Me.webTempFileName_ = IO.Path.ChangeExtension(Me.webTempFileName_, extension)
                End If

                'scrive il file
                Me.isTempFileCreatedByUs_ = True
                If Me.webBufferBinary_ IsNot Nothing Then
                    Try
                        ' The protected write needs both the caller's request and the global
                        ' allowance; otherwise the plain write plus Hidden attribute is used.
                        If doProtect And extern_encryptedFileAreAllowed Then
                            Dim p1 As New ECTSCLibrary.ELVENOLibCrypt3264Helper(LandaVik.Folders.GET_Directory_Data_ECT(""))
                            p1.ProtectedFile_writeAllBytes(Me.webTempFileName_, Me.webBufferBinary_)
                        Else
#Disable Warning BC42016 ' Current assembly is built for the .NET Framework [...]
                            IO.File.WriteAllBytes(Me.webTempFileName_, Me.webBufferBinary_)
#Enable Warning BC42016 ' Current assembly is built for the .NET Framework [...]
                            IO.File.SetAttributes(webTempFileName_, IO.File.GetAttributes(Me.webTempFileName_) Or IO.FileAttributes.Hidden)
                        End If
                    Catch ex As Exception
                        Me.webLastError = ex.Message
                        ' Clearing the path lets a later call retry with a fresh random name and
                        ' keeps Dispose from deleting anything.
                        Me.webTempFileName_ = ""
                        Me.isTempFileCreatedByUs_ = False
                    End Try
                End If
            End If
            Return Me.webTempFileName_
        End Get
    End Property

    ReadOnly Property Buffer() As Byte()
        Get
            Me.webLastError = ""
            If Me.webBufferBinary_ Is Nothing Then
                If Not String.IsNullOrEmpty(Me.webTempFileName_) AndAlso IO.File.Exists(Me.webTempFileName_) Then
                    Try
                        Dim p1 As Byte() = IO.File.ReadAllBytes(Me.webTempFileName_)
                        Me.webBufferBinary_ = p1
                        ' Raw bytes are returned unless the allowance is on and the file starts
                        ' with the 31-byte marker; a 10-byte file is shorter than the marker and
                        ' is returned as read.
                        If Not (extern_encryptedFileAreAllowed AndAlso p1.Length >= Len("ENCRYPTED by ELVENOLibCrypt.dll") AndAlso System.Text.Encoding.ASCII.GetString(p1, 0, Len("ENCRYPTED by ELVENOLibCrypt.dll")) = "ENCRYPTED by ELVENOLibCrypt.dll") Then
                            Return Me.webBufferBinary_
                        End If

                        Dim s2 As New ECTSCLibrary.ELVENOLibCrypt3264Helper(LandaVik.Folders.GET_Directory_Data_ECT(""))
                        Dim bufTmp(-1) As Byte
                        s2.ProtectedFile_readAllBytes(Me.webTempFileName_, bufTmp)
                        ' Replaces the raw bytes cached above with a separate copy of the
                        ' decrypted result.
                        Me.webBufferBinary_ = New Byte(bufTmp.Length - 1) {}
                        Array.Copy(bufTmp, Me.webBufferBinary_, bufTmp.Length)
                    Catch ex As Exception
                        Me.webLastError = ex.Message
                        ' Caching an empty array means later calls return it without retrying, and
                        ' Buffer never returns Nothing.
                        Me.webBufferBinary_ = New Byte() {}
                    End Try
                Else
                    Me.webBufferBinary_ = New Byte() {}
                End If
            End If
            Return Me.webBufferBinary_
        End Get


    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        Me.webLastError = ""
        If Me.isTempFileCreatedByUs_ Then
            If Not String.IsNullOrEmpty(Me.webTempFileName_) AndAlso IO.File.Exists(Me.webTempFileName_) _
           Then
                Try
                    IO.File.Delete(Me.webTempFileName_)
                Catch ex As Exception
                    Me.webLastError = ex.Message
                End Try
            End If
        End If
        Me.webBufferBinary_ = Nothing
    End Sub
End Class
