' Stand-in for the glyph image service (imagetextfine/WordProcess.ashx): a small HTTP server that
' draws the text it is asked for. Run alone it serves the address given as its argument.
Public Class GlyphServer

    Public Shared Sub Main(ByVal Args() As String)
        Start(Args(0))
        Console.WriteLine("glyph server on " & Args(0))
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    ''' <summary>Serves every path on the scheme, host and port of Address; Stop the listener to end.</summary>
    Public Shared Function Start(ByVal Address As String) As HttpListener
        Dim Listener As New HttpListener
        Listener.Prefixes.Add(New Uri(Address).GetLeftPart(UriPartial.Authority) & "/")
        Listener.Start()
        Call New Threading.Thread(Sub() Serve(Listener)) With {.IsBackground = True}.Start()
        Return Listener
    End Function

    Private Shared Sub Serve(ByVal Listener As HttpListener)
        Do
            Dim Context As HttpListenerContext
            Try
                Context = Listener.GetContext()
            Catch ex As Exception
                Return ' stopped
            End Try
            Dim Query = Context.Request.QueryString
            Try
                Dim Png As Byte() = Draw(Query("text"), Single.Parse(Query("size"), Globalization.CultureInfo.InvariantCulture), Query("font"))
                Context.Response.ContentType = "image/png"
                Context.Response.OutputStream.Write(Png, 0, Png.Length)
            Catch ex As Exception
                Context.Response.StatusCode = HttpStatusCode.BadRequest
            End Try
            Context.Response.Close()
        Loop
    End Sub

    ''' <summary>A PNG of Text at Size points, as wide as the text needs: ming serif, kai sans serif,
    ''' anything else monospace.</summary>
    Private Shared Function Draw(ByVal Text As String, ByVal Size As Single, ByVal Style As String) As Byte()
        If String.IsNullOrEmpty(Text) Then Throw New ArgumentException("no text")
        Dim Family As FontFamily = If(Style = "ming", FontFamily.GenericSerif, If(Style = "kai", FontFamily.GenericSansSerif, FontFamily.GenericMonospace))
        Using Face As New Font(Family, Size), Scratch As New Bitmap(1, 1), Measure As Graphics = Graphics.FromImage(Scratch)
            Dim Needed As SizeF = Measure.MeasureString(Text, Face)
            Using Picture As New Bitmap(CInt(Math.Ceiling(Needed.Width)), CInt(Math.Ceiling(Needed.Height))), Canvas As Graphics = Graphics.FromImage(Picture), Stream As New MemoryStream
                Canvas.Clear(Color.White)
                Canvas.DrawString(Text, Face, Brushes.Black, 0, 0)
                Picture.Save(Stream, Imaging.ImageFormat.Png)
                Return Stream.ToArray()
            End Using
        End Using
    End Function
End Class
