''' <summary>Loads the add-in once into one stand-in Word, as Word does, with the glyph service
''' stand-in on loopback.</summary>
Public Class WordFixture
    Implements IDisposable

    ''' <summary>
    ''' GlyphServer.Start listens on the scheme, host and port of this address, so the path and
    ''' query are free. The trailing "?" makes each expected address this value followed directly by
    ''' the query, as GetImageUrl returns it.
    ''' </summary>
    Public Const Url As String = "http://127.0.0.1:8643/imagetextfine/WordProcess.ashx?"
    Public ReadOnly Word As New Microsoft.Office.Interop.Word.Application
    Public ReadOnly Runtime As New Microsoft.VisualStudio.Tools.Applications.Runtime.AddInRuntime(Word)
    Public ReadOnly AddIn As Word2003AddIn.ThisAddIn
    ''' <summary>
    ''' Raised by the timer once for each open form it answers. The toolbar test expects exactly one
    ''' box during loading.
    ''' </summary>
    Public MessageBoxesAnswered As Integer
    Private ReadOnly Server As Net.HttpListener

    Public Sub New()
        ' Mono reads application settings only from the config of the program that was started, and a
        ' test run has none of its own: point the add-in's service address at the stand-in here.
        Dim Settings As System.Configuration.ApplicationSettingsBase = GetType(Word2003AddIn.ThisAddIn).Assembly.GetType("Word2003AddIn.MySettings").GetProperty("Default").GetValue(Nothing)
        ' The add-in is not loaded yet, so the value is set before any of its code can read the
        ' address.
        Settings("GlyphServiceUrl") = Url
        ' The server runs for as long as the fixture does. Dispose stops it, which ends its
        ' background loop.
        Server = GlyphServer.Start(Url)
        ' Under Mono getImage shows a message box during Startup: press OK on it, as the user would.
        Dim OkPresser As New System.Windows.Forms.Timer With {.Interval = 200, .Enabled = True}
        ' A Windows Forms timer ticks only while messages are pumped, such as by a modal box shown
        ' inside LoadAddIn. Setting DialogResult on a modal form closes it, and ToArray copies
        ' OpenForms first because closing a form changes that collection.
        AddHandler OkPresser.Tick, Sub()
                                       For Each Box As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form).ToArray()
                                           Box.DialogResult = System.Windows.Forms.DialogResult.OK
                                           MessageBoxesAnswered += 1
                                       Next
                                   End Sub
        AddIn = Runtime.LoadAddIn(GetType(Word2003AddIn.ThisAddIn).Assembly)
        ' Stopped once loading returns, so a box shown later by a test is not answered and is not
        ' counted.
        OkPresser.Stop()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Stopping the listener makes its pending GetContext throw, and the serving thread
        ' returns.
        Server.Stop()
    End Sub
End Class

''' <summary>
''' One WordFixture is shared by every test in this class, so the add-in and its toolbar are loaded
''' once. The constructor below runs again for each test.
''' </summary>
Public Class AddInTests
    Implements IClassFixture(Of WordFixture)

    Private Const Url As String = WordFixture.Url
    Private ReadOnly Fixture As WordFixture
    Private ReadOnly Word As Microsoft.Office.Interop.Word.Application

    Public Sub New(ByVal Fixture As WordFixture)
        Me.Fixture = Fixture
        Word = Fixture.Word
        ' The Word object is shared, so each test starts with an empty document and an empty
        ' selection, whose Type is wdSelectionIP.
        Word.ActiveDocument = New Document
        Word.Selection = New Selection
    End Sub

    ''' <summary>
    ''' Clicks the first button of the first toolbar, the one the add-in added at Startup. Returns
    ''' the shapes in document order after the click.
    ''' </summary>
    Private Function ClickAndRead() As InlineShape()
        CType(Word.CommandBars(1).Controls(1), CommandBarButton).Execute()
        Return Word.ActiveDocument.InlineShapes.Cast(Of InlineShape).ToArray()
    End Function

    <Fact>
    Public Sub StartupPutsVisibleToolbarWithButtonThatRunsTheHandler()
        Dim Bar As CommandBar = Word.CommandBars(1)
        Dim Button As CommandBarButton = Bar.Controls(1)
        Assert.True(Bar.Visible)
        Assert.Equal("Adjust Pictures", Button.Caption)
        Assert.Equal(MsoButtonStyle.msoButtonIconAndCaption, Button.Style)
        ' Mono cannot convert the icon: getImage shows why and leaves the button without a picture.
        Assert.Equal(1, Fixture.MessageBoxesAnswered)
        Assert.Null(Button.Picture)
        ' Even with nothing to replace, the click must turn screen updating back on.
        Word.ScreenUpdating = False
        Button.Execute()
        Assert.True(Word.ScreenUpdating)
    End Sub

    <Fact>
    Public Sub ClickAtInsertionPointReplacesEveryTaggedPictureAndRoundsTheSize()
        Dim Shapes As InlineShapes = Word.ActiveDocument.InlineShapes
        ' Only text wrapped as "&name;" is a tag, so "logo" and "&x" stay. Sizes round half to
        ' even: 11.5 gives size=12 and 10.5 gives size=10. The font name 標楷體 gives kai, and 新細明體
        ' gives ming.
        Shapes.AddPlaceholder("&abc;", "標楷體", 11.5F)
        Dim Untagged As InlineShape = Shapes.AddPlaceholder("logo", "新細明體", 12)
        Dim Unclosed As InlineShape = Shapes.AddPlaceholder("&x", "新細明體", 12)
        Shapes.AddPlaceholder("&def;", "新細明體", 10.5F)

        Dim After() As InlineShape = ClickAndRead()

        Assert.Equal({"&abc;", "logo", "&x", "&def;"}, After.Select(Function(s) s.AlternativeText))
        ' Still four shapes: each new picture was inserted before its placeholder, and that
        ' placeholder was removed.
        Assert.Equal({Url & "text=abc&size=12&font=kai", Nothing, Nothing, Url & "text=def&size=10&font=ming"}, After.Select(Function(s) s.SourceFullName))
        Assert.Same(Untagged, After(1))
        Assert.Same(Unclosed, After(2))
        ' Only the paragraphs of the replaced pictures are centred on the baseline.
        Assert.Equal({WdBaselineAlignment.wdBaselineAlignCenter, WdBaselineAlignment.wdBaselineAlignAuto, WdBaselineAlignment.wdBaselineAlignAuto, WdBaselineAlignment.wdBaselineAlignCenter}, After.Select(Function(s) s.Range.Paragraphs.BaseLineAlignment).ToArray())
        Assert.Equal(New Byte() {&H89, &H50, &H4E, &H47}, After(3).PictureData.Take(4))
        Assert.Equal(WdCursorType.wdCursorNormal, Word.System.Cursor)
        Assert.True(Word.ScreenUpdating)
    End Sub

    <Fact>
    Public Sub ClickWithSelectionReplacesOnlySelectedPictures()
        Dim Outside As InlineShape = Word.ActiveDocument.InlineShapes.AddPlaceholder("&abc;", "標楷體", 12)
        ' Only the second placeholder is selected, so the tagged one outside the selection must
        ' stay a placeholder.
        Word.Selection = New Selection(Word.ActiveDocument.InlineShapes.AddPlaceholder("&def;", "新細明體", 12))

        Dim After() As InlineShape = ClickAndRead()

        Assert.Equal(2, After.Length)
        Assert.Same(Outside, After(0))
        Assert.Equal(Url & "text=def&size=12&font=ming", After(1).SourceFullName)
    End Sub

    <Fact>
    Public Sub GetImageUrlBuildsTheAddressFromTheSetting()
        Assert.Equal(Url & "text=abc&size=12&font=kai", Fixture.AddIn.GetImageUrl("abc", 12, "標楷體"))
    End Sub

    <Fact>
    Public Sub GetFontNameKnowsKaiMingAndOthers()
        Assert.Equal("kai", Fixture.AddIn.GetFontName("標楷體"))
        Assert.Equal("ming", Fixture.AddIn.GetFontName("新細明體"))
        Assert.Equal("others", Fixture.AddIn.GetFontName("Arial"))
    End Sub

    <Fact>
    Public Sub SecondAddInCannotTakeGlobals()
        ' The fixture has already loaded the add-in into this runtime, so a second load must fail.
        Assert.Throws(Of NotSupportedException)(Sub() Fixture.Runtime.LoadAddIn(GetType(Word2003AddIn.ThisAddIn).Assembly))
    End Sub
End Class
