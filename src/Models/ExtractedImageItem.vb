' Describes one image taken from a source document: where it came from, its format, dimensions,
' size, hash, raw bytes and an optional thumbnail. Read-only properties turn these values into
' display strings. The item owns its thumbnail, which Dispose releases.
Namespace Models

    Public Class ExtractedImageItem
        Implements IDisposable

        ''' <summary>
        ''' Makes Dispose run only once, so a second call returns at once instead of disposing the
        ''' thumbnail again.
        ''' </summary>
        Private _disposed As Boolean = False

        Public Property IsSelected As Boolean = True
        Public Property SequenceNo As Integer = 0
        Public Property SourceFilePath As String = String.Empty
        Public Property SourceFileName As String = String.Empty
        Public Property LocationLabel As String = String.Empty
        Public Property OriginalFileName As String = String.Empty
        Public Property Extension As String = "png"
        Public Property Width As Integer = 0
        Public Property Height As Integer = 0
        Public Property FileSizeBytes As Long = 0L
        Public Property Sha256Hash As String = String.Empty
        Public Property RawBytes As Byte() = Array.Empty(Of Byte)()
        Public Property Thumbnail As System.Drawing.Image = Nothing
        Public Property Notes As String = String.Empty

        Public ReadOnly Property SequenceLabel As String
            Get
                ' Pads to at least three digits: 7 becomes 007, while 1234 stays 1234.
                Return SequenceNo.ToString("000")
            End Get
        End Property

        Public ReadOnly Property ResolutionDisplay As String
            Get
                Return $"{Width} × {Height}"
            End Get
        End Property

        Public ReadOnly Property FormatDisplay As String
            Get
                If Not String.IsNullOrWhiteSpace(Extension) Then
                    ' A leading dot is stripped, so both .jpg and jpg show as JPG; a null or blank
                    ' extension shows a dash.
                    Return Extension.TrimStart("."c).ToUpperInvariant()
                End If
                Return "-"
            End Get
        End Property

        Public ReadOnly Property FileSizeDisplay As String
            Get
                Return SourceQueueItem.FormatByteSize(FileSizeBytes)
            End Get
        End Property

        Public ReadOnly Property ShortHashDisplay As String
            Get
                If String.IsNullOrEmpty(Sha256Hash) Then Return "-"
                ' Shows at most the first 12 characters; a shorter hash is shown whole.
                Return If(Sha256Hash.Length > 12, Sha256Hash.Substring(0, 12), Sha256Hash)
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            If _disposed Then Return
            _disposed = True
            If Thumbnail IsNot Nothing Then
                ' Errors from disposing the image are swallowed so that this step cannot make
                ' Dispose throw, and the property is cleared afterwards.
                Try
                    Thumbnail.Dispose()
                Catch
                End Try
                Thumbnail = Nothing
            End If
            GC.SuppressFinalize(Me)
        End Sub

    End Class

End Namespace
