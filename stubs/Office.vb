' Stand-in for Office's command bars (Microsoft.Office.Core): toolbars, their controls and a
' button whose Execute raises Click as a user's click does.
Namespace Microsoft.Office.Core

    ''' <summary>
    ''' Position, MenuBar and Temporary are ignored here, unlike Office, which applies them to the
    ''' new toolbar.
    ''' </summary>
    Public Enum MsoBarPosition
        msoBarTop = 1
    End Enum

    Public Enum MsoControlType
        msoControlButton = 1
    End Enum

    Public Enum MsoButtonStyle
        msoButtonIconAndCaption = 3
    End Enum

    ''' <summary>A collection that Office counts from 1.</summary>
    Public MustInherit Class OfficeCollection(Of T)
        Protected ReadOnly Items As New List(Of T)

        Default Public ReadOnly Property Item(ByVal Index As Object) As T
            Get
                Return Items(CInt(Index) - 1)
            End Get
        End Property
    End Class

    Public Class CommandBars
        Inherits OfficeCollection(Of CommandBar)

        Public Function Add(Optional ByVal Name As Object = Nothing, Optional ByVal Position As Object = Nothing, Optional ByVal MenuBar As Object = Nothing, Optional ByVal Temporary As Object = Nothing) As CommandBar
            Dim Bar As New CommandBar With {.Name = CStr(Name)}
            Items.Add(Bar)
            Return Bar
        End Function
    End Class

    Public Class CommandBar
        Public Property Name As String
        Public ReadOnly Property Controls As New CommandBarControls
        Public Property Visible As Boolean
    End Class

    Public Class CommandBarControls
        Inherits OfficeCollection(Of CommandBarControl)

        ''' <summary>
        ''' This stub ignores every argument and always adds a button, where Office adds the kind of
        ''' control that Type names.
        ''' </summary>
        Public Function Add(Optional ByVal Type As Object = Nothing, Optional ByVal Id As Object = Nothing, Optional ByVal Parameter As Object = Nothing, Optional ByVal Before As Object = Nothing, Optional ByVal Temporary As Object = Nothing) As CommandBarControl
            Dim Control As New CommandBarButton
            Items.Add(Control)
            Return Control
        End Function
    End Class

    Public Class CommandBarControl
        Public Property Caption As String
        Public Property Tag As String
    End Class

    Public Class CommandBarButton
        Inherits CommandBarControl

        Public Property Style As MsoButtonStyle
        Public Property Picture As stdole.IPictureDisp
        Public Event Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)

        Public Sub Execute()
            RaiseEvent Click(Me, False)
        End Sub
    End Class
End Namespace
