''' <summary>
''' Plays Word for the add-in: builds a document from a description file (one inline picture a line,
''' "alternative text|font name|font size", and "|*" on the selected ones), loads the add-in, clicks
''' its button and prints the document.
''' </summary>
Module Program

    Sub Main(ByVal Args() As String)
        Dim Word As New Microsoft.Office.Interop.Word.Application
        Dim Selected As New List(Of InlineShape)
        For Each Line As String In IO.File.ReadAllLines(Args(0))
            Dim Parts() As String = Line.Split("|"c)
            Dim Shape As InlineShape = Word.ActiveDocument.InlineShapes.AddPlaceholder(Parts(0), Parts(1), Single.Parse(Parts(2), Globalization.CultureInfo.InvariantCulture))
            If Parts.Length > 3 Then Selected.Add(Shape)
        Next
        Word.Selection = New Selection(Selected.ToArray())

        ' Under Mono getImage shows a message box during Startup: press OK on it, as the user would.
        Dim OkPresser As New Timer With {.Interval = 200, .Enabled = True}
        AddHandler OkPresser.Tick, Sub()
                                       For Each Box As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form).ToArray()
                                           Box.DialogResult = DialogResult.OK
                                           Console.WriteLine("pressed OK on a message box")
                                       Next
                                   End Sub
        Dim AddIn As Microsoft.Office.Tools.AddIn = New Microsoft.VisualStudio.Tools.Applications.Runtime.AddInRuntime(Word).LoadAddIn(GetType(Word2003AddIn.ThisAddIn).Assembly)
        OkPresser.Stop()

        Dim Bar As CommandBar = Word.CommandBars(1)
        Dim Button As CommandBarButton = Bar.Controls(1)
        Console.WriteLine("toolbar {0}, visible {1}: button ""{2}"", {3}, picture {4}", Bar.Name, Bar.Visible, Button.Caption, Button.Style, If(Button.Picture Is Nothing, "none", "set"))
        Console.WriteLine("selected lines: {0}; clicking the button", Selected.Count)
        Button.Execute()

        For Each Shape As InlineShape In Word.ActiveDocument.InlineShapes
            Dim Description As String = "placeholder"
            If Shape.PictureData IsNot Nothing Then
                Using Picture As New Drawing.Bitmap(New IO.MemoryStream(Shape.PictureData))
                    Description = Picture.Width & "x" & Picture.Height & " px from " & Shape.SourceFullName
                End Using
            End If
            Console.WriteLine("{0} ({1} {2}): {3}, {4}", Shape.AlternativeText, Shape.Range.Font.Name, Shape.Range.Font.Size, Description, Shape.Range.Paragraphs.BaseLineAlignment)
        Next
        Console.WriteLine("cursor {0}, screen updating {1}", Word.System.Cursor, Word.ScreenUpdating)
        AddIn.OnShutdown()
    End Sub
End Module
