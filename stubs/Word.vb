' Stand-in for Word's object model (Microsoft.Office.Interop.Word): one document of inline pictures,
' each with the font and paragraph of the text around it. AddPicture really downloads its file.
Namespace Microsoft.Office.Interop.Word

    Public Enum WdCursorType
        wdCursorWait = 0
        wdCursorNormal = 2
    End Enum

    Public Enum WdSelectionType
        wdSelectionIP = 1
        wdSelectionNormal = 2
    End Enum

    Public Enum WdBaselineAlignment
        wdBaselineAlignCenter = 1
        wdBaselineAlignAuto = 4
    End Enum

    Public Class Application
        Public ReadOnly Property CommandBars As New Microsoft.Office.Core.CommandBars
        Public ReadOnly Property System As New System
        Public Property ScreenUpdating As Boolean = True
        ''' <summary>Set by the host: a new Selection of the shapes the user selected.</summary>
        Public Property Selection As New Selection
        ''' <summary>Set by the host: the document the user works on.</summary>
        Public Property ActiveDocument As New Document
    End Class

    Public Class System
        Public Property Cursor As WdCursorType = WdCursorType.wdCursorNormal
    End Class

    Public Class Selection
        Public ReadOnly Property InlineShapes As New InlineShapes

        Public Sub New(ByVal ParamArray Selected() As InlineShape)
            InlineShapes.Items.AddRange(Selected)
        End Sub

        Public ReadOnly Property Type As WdSelectionType
            Get
                Return If(InlineShapes.Items.Count = 0, WdSelectionType.wdSelectionIP, WdSelectionType.wdSelectionNormal)
            End Get
        End Property
    End Class

    Public Class Document
        Public ReadOnly Property InlineShapes As New InlineShapes
    End Class

    Public Class InlineShapes
        Implements IEnumerable

        Friend ReadOnly Items As New List(Of InlineShape)

        ''' <summary>Walks the live collection: adding or deleting a shape while it runs throws.</summary>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function

        ''' <summary>For the host: a placeholder picture in a paragraph of its own.</summary>
        Public Function AddPlaceholder(ByVal AlternativeText As String, ByVal FontName As String, ByVal FontSize As Single) As InlineShape
            Dim Shape As New InlineShape(Me, New Range With {.Font = New Font With {.Name = FontName, .Size = FontSize}, .Paragraphs = New Paragraphs}, Nothing, Nothing)
            Shape.AlternativeText = AlternativeText
            Items.Add(Shape)
            Return Shape
        End Function

        ''' <summary>Downloads FileName (a failed download throws) and puts the picture right before the
        ''' shape of Range, in its paragraph and font.</summary>
        Public Function AddPicture(ByVal FileName As String, Optional ByRef LinkToFile As Object = Nothing, Optional ByRef SaveWithDocument As Object = Nothing, Optional ByRef Range As Object = Nothing) As InlineShape
            Dim Data As Byte()
            Using Client As New WebClient
                Data = Client.DownloadData(FileName)
            End Using
            Dim Before As Range = CType(Range, Range)
            Dim Shape As New InlineShape(Me, New Range With {.Font = Before.Font, .Paragraphs = Before.Paragraphs}, FileName, Data)
            Items.Insert(Items.FindIndex(Function(s) s.Range Is Before), Shape)
            Return Shape
        End Function
    End Class

    Public Class InlineShape
        Private ReadOnly Owner As InlineShapes
        Public Property AlternativeText As String = ""
        Public ReadOnly Property Range As Range
        ''' <summary>The address the picture was downloaded from; Nothing for a placeholder.</summary>
        Public ReadOnly Property SourceFullName As String
        ''' <summary>The downloaded picture file.</summary>
        Public ReadOnly Property PictureData As Byte()

        Friend Sub New(ByVal Owner As InlineShapes, ByVal Range As Range, ByVal SourceFullName As String, ByVal PictureData As Byte())
            Me.Owner = Owner
            Me.Range = Range
            Me.SourceFullName = SourceFullName
            Me.PictureData = PictureData
        End Sub

        Public Sub Delete()
            Owner.Items.Remove(Me)
        End Sub
    End Class

    Public Class Range
        Public Property Font As Font
        Public Property Paragraphs As Paragraphs
    End Class

    Public Class Font
        Public Property Name As String
        Public Property Size As Single
    End Class

    Public Class Paragraphs
        Public Property BaseLineAlignment As WdBaselineAlignment = WdBaselineAlignment.wdBaselineAlignAuto
    End Class
End Namespace
