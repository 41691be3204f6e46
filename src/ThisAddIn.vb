' Adds a Word command bar with an "Adjust Pictures" button; a click replaces inline pictures whose
' alternative text has the form "&...;" with pictures loaded from a URL built from that text and
' the picture's font. Initialize connects the Word Application, registers this instance in Globals
' and calls BeginInit, which InitializeDataBindings later closes with EndInit.
' FinishInitialization calls OnStartup, which raises the Startup event handled by
' ThisAddIn_Startup, and that handler builds the toolbar. The click handler strips the text with
' GetFontCode, builds the address with GetImageUrl and GetFontName, inserts the new picture at the
' old one's range and deletes the old one.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Word
Imports System.Windows.Forms
Imports Microsoft.Office.Interop
Imports System.Text


<Global.Microsoft.VisualStudio.Tools.Applications.Runtime.StartupObjectAttribute(0), _
 Global.System.Security.Permissions.PermissionSetAttribute(Global.System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust"), _
 Global.System.Runtime.InteropServices.ComVisibleAttribute(False)> _
Partial Public NotInheritable Class ThisAddIn
    Inherits Microsoft.Office.Tools.AddIn
    Implements Global.Microsoft.VisualStudio.Tools.Applications.Runtime.IStartup

    ''' <summary>
    ''' Kept in fields so the bar and button objects, and the Click handler attached in AddToolbar,
    ''' stay referenced for the add-in's lifetime.
    ''' </summary>
    Private commandBar As Microsoft.Office.Core.CommandBar

    Private AdjustPicBtn As Microsoft.Office.Core.CommandBarButton


    ''' <summary>
    ''' Read once when the instance is built, so a later change to the setting is not seen until the
    ''' add-in loads again. GetImageUrl appends "text=" straight after it, so the stored value must
    ''' already end with the query separator.
    ''' </summary>
    Private url As String = MySettings.Default.GlyphServiceUrl


#Region "這是 VSTO 所產生的可生成程式碼，請透過程式碼編輯器修改或加入方法"
	
	  ''' <summary>
	  ''' Assigned in Initialize from the host object; every Word call in the click handler goes
	  ''' through this reference via Globals.ThisAddIn.
	  ''' </summary>
	  Friend WithEvents Application As Microsoft.Office.Interop.Word.Application

  
	<System.Diagnostics.DebuggerNonUserCodeAttribute(), _
	 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
	Public Sub New(ByVal RuntimeCallback As Global.Microsoft.VisualStudio.Tools.Applications.Runtime.IRuntimeServiceProvider)
		' The host item provider passed to the base and the callback kept here are the same
		' service source that Initialize queries again.
		MyBase.New(CType(RuntimeCallback.GetService(GetType(Global.Microsoft.VisualStudio.Tools.Applications.Runtime.IHostItemProvider)), Global.Microsoft.VisualStudio.Tools.Applications.Runtime.IHostItemProvider), RuntimeCallback, "AddIn", Nothing, "ThisAddIn")
		Me.RuntimeCallback = RuntimeCallback
	End Sub
	
	<System.Diagnostics.DebuggerNonUserCodeAttribute(), _
	 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
	Public Sub Initialize() Implements Global.Microsoft.VisualStudio.Tools.Applications.Runtime.IStartup.Initialize
		Me.HostItemHost = CType(Me.RuntimeCallback.GetService(GetType(Global.Microsoft.VisualStudio.Tools.Applications.Runtime.IHostItemProvider)), Global.Microsoft.VisualStudio.Tools.Applications.Runtime.IHostItemProvider)
		Me.DataHost = CType(Me.RuntimeCallback.GetService(GetType(Global.Microsoft.VisualStudio.Tools.Applications.Runtime.ICachedDataProvider)), Global.Microsoft.VisualStudio.Tools.Applications.Runtime.ICachedDataProvider)
        Dim hostObject As Object = Nothing
        ' The host fills hostObject by reference; the cast on the next line fails if it is not a
        ' Word Application.
        Me.HostItemHost.GetHostObject("Microsoft.Office.Interop.Word.Application", "Application", hostObject)
        Me.Application = CType(hostObject, Microsoft.Office.Interop.Word.Application)
        ' The Globals setter accepts only the first assignment, so a second Initialize on this
        ' AppDomain would throw NotSupportedException.
        Globals.ThisAddIn = Me
        System.Windows.Forms.Application.EnableVisualStyles()
        Me.InitializeCachedData()
        Me.InitializeControls()
        Me.InitializeComponents()
        Me.InitializeData()
        Me.BeginInitialization()
    End Sub
	
	<System.Diagnostics.DebuggerNonUserCodeAttribute(), _
	 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
	Public Sub FinishInitialization() Implements Global.Microsoft.VisualStudio.Tools.Applications.Runtime.IStartup.FinishInitialization
		Me.OnStartup
 	End Sub
	
	<System.Diagnostics.DebuggerNonUserCodeAttribute(), _
	 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
	Public Sub InitializeDataBindings() Implements Global.Microsoft.VisualStudio.Tools.Applications.Runtime.IStartup.InitializeDataBindings
		Me.BindToData
		Me.EndInitialization
 	End Sub
	
	<System.Diagnostics.DebuggerNonUserCodeAttribute(), _
	 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
	Public Overrides Sub OnShutdown()
		MyBase.OnShutdown
 	End Sub
	
	<System.Diagnostics.DebuggerNonUserCodeAttribute(), _
	 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
	Private Sub InitializeCachedData()
		' Cached data is filled only when a data host exists and its cache is initialized;
		' otherwise this step does nothing.
		If (Not (Me.DataHost) Is Nothing) Then
			If Me.DataHost.IsCacheInitialized Then
				Me.DataHost.FillCachedData(Me)
			End If
		End If
	End Sub
	
	<System.Diagnostics.DebuggerNonUserCodeAttribute(), _
	 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
	Private Sub InitializeData()
 	End Sub
	
	<System.Diagnostics.DebuggerNonUserCodeAttribute(), _
	 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
	Private Sub BindToData()
	End Sub
	
	<System.Diagnostics.DebuggerNonUserCodeAttribute(), _
	 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
	Private Sub StartCaching(ByVal MemberName As String)
		Me.DataHost.StartCaching(Me, MemberName)
	End Sub
	
	<System.Diagnostics.DebuggerNonUserCodeAttribute(), _
	 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
	Private Sub StopCaching(ByVal MemberName As String)
		Me.DataHost.StopCaching(Me, MemberName)
	End Sub
	
	<System.Diagnostics.DebuggerNonUserCodeAttribute(), _
	 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
	Private Function IsCached(ByVal MemberName As String) As Boolean
		Return Me.DataHost.IsCached(Me, MemberName)
	End Function
	
	<System.Diagnostics.DebuggerNonUserCodeAttribute(), _
	 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
	Private Sub BeginInitialization()
		Me.BeginInit
	End Sub
	
	<System.Diagnostics.DebuggerNonUserCodeAttribute(), _
	 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
	Private Sub EndInitialization()
		Me.EndInit
	End Sub
	
        <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private Sub InitializeControls()
        End Sub


        <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
        Private Sub InitializeComponents()
        End Sub
	
	<System.Diagnostics.DebuggerNonUserCodeAttribute(), _
	 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
	Private Function NeedsFill(ByVal MemberName As String) As Boolean
		Return Me.DataHost.NeedsFill(Me, MemberName)
	End Function


''' <summary>
''' Set by the constructor and read by Initialize to obtain the host item and cached-data providers.
''' </summary>
<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
Private RuntimeCallback As Global.Microsoft.VisualStudio.Tools.Applications.Runtime.IRuntimeServiceProvider
<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
Private HostItemHost As Global.Microsoft.VisualStudio.Tools.Applications.Runtime.IHostItemProvider
<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
Private DataHost As Global.Microsoft.VisualStudio.Tools.Applications.Runtime.ICachedDataProvider

#End Region

    Private Sub ThisAddIn_Startup(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Startup
        AddToolbar()
    End Sub

    Private Sub ThisAddIn_Shutdown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shutdown

    End Sub

    Private Sub AddToolbar()
        '加入工具列與調整圖片按鈕

        commandBar = Me.Application.CommandBars.Add("AdjustPic", MsoBarPosition.msoBarTop, False, True)

        ' The last argument marks the button temporary, matching the bar.
        AdjustPicBtn = CType(commandBar.Controls.Add(MsoControlType.msoControlButton, , , , True), Microsoft.Office.Core.CommandBarButton)
        AdjustPicBtn.Caption = "Adjust Pictures"
        AdjustPicBtn.Tag = "AdjustPicBtn"
        AdjustPicBtn.Style = MsoButtonStyle.msoButtonIconAndCaption
        ' getImage returns Nothing if the icon could not be converted.
        AdjustPicBtn.Picture = getImage()
        AddHandler AdjustPicBtn.Click, AddressOf AdjustPicBtnClick

        commandBar.Visible = True
    End Sub

    ''' <summary>
    ''' The resource icon is placed in an ImageList so that Images(0) gives an Image that
    ''' ConvertImage.Convert accepts. Any exception is shown in a message box and the function
    ''' returns Nothing.
    ''' </summary>
    Private Function getImage() As stdole.IPictureDisp
        Dim picIPict As stdole.IPictureDisp = Nothing

        Try
            Dim ic As System.Drawing.Icon
            ic = My.Resources.IconAdjustPic
            '從資源取得圖片

            '把Icon實體化
            Dim imageList As System.Windows.Forms.ImageList
            imageList = New System.Windows.Forms.ImageList
            imageList.Images.Add(ic)

            picIPict = ConvertImage.Convert(imageList.Images(0))

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

        Return picIPict
    End Function


    ''' <summary>
    ''' Drops the first and last characters. For "&amp;abc;" (length 5) Substring(1, 3) gives "abc";
    ''' for "&amp;;" it gives an empty string. The caller only passes text that starts with "&amp;"
    ''' and ends with ";", so the length is at least 2 here.
    ''' </summary>
    Private Function GetFontCode(ByVal AlterText As String) As String
        '返回字體編碼

        Return AlterText.Substring(1, AlterText.Length - 2)
    End Function


    ''' <summary>
    ''' "楷" is tested first, so a name that contains both characters maps to "kai"; an empty name
    ''' maps to "others".
    ''' </summary>
    Public Function GetFontName(ByVal FontName As String) As String
        '返回字體名稱（楷 字體或 明 字體）

        If FontName.Contains("楷") Then
            Return "kai"
        ElseIf FontName.Contains("明") Then
            Return "ming"
        Else : Return "others"
        End If
    End Function


    ''' <summary>
    ''' Only the code is escaped; the size and font values go in as they are. With font code "abc",
    ''' size 12 and a name containing "明", the result is url + "text=abc&amp;size=12&amp;font=ming".
    ''' </summary>
    Public Function GetImageUrl(ByVal FontCode As String, ByVal FontSize As Integer, ByVal FontName As String) As String
        '返回圖片地址

        Dim FontSizeValue As String
        Dim FontStyleValue As String

        Dim stringBuilder As New StringBuilder

        Dim TextValue As String = "text=" + Uri.EscapeDataString(FontCode)
        FontSizeValue = "&size=" + FontSize.ToString
        FontStyleValue = "&font=" + GetFontName(FontName)

        stringBuilder.Append(url).Append(TextValue).Append(FontSizeValue).Append(FontStyleValue)

        Return stringBuilder.ToString
    End Function

    'Adjust Pic Button
    Private Sub AdjustPicBtnClick(ByVal ctrl As Microsoft.Office.Core.CommandBarButton, _
                               ByRef Cancel As Boolean)


        ' With an insertion point and no selection the whole active document is processed;
        ' otherwise only inline shapes inside the selection are processed.
        Dim desILS As Microsoft.Office.Interop.Word.InlineShape
        Dim ImgUrl As String = Nothing
        ' Wait cursor and frozen screen cover the slow downloads and edits of the loop; both are
        ' restored after the loops.
        Globals.ThisAddIn.Application.System.Cursor = WdCursorType.wdCursorWait
        Globals.ThisAddIn.Application.ScreenUpdating = False

        If Globals.ThisAddIn.Application.Selection.Type = WdSelectionType.wdSelectionIP Then
            ' The loop adds and deletes shapes, so it walks a copy of the collection.
            For Each desILS In Globals.ThisAddIn.Application.ActiveDocument.InlineShapes.Cast(Of Microsoft.Office.Interop.Word.InlineShape).ToArray()
                ' Only shapes whose alternative text is wrapped as "&...;" are replaced; all
                ' others are left untouched.
                If desILS.AlternativeText.StartsWith("&") And desILS.AlternativeText.EndsWith(";") Then
                    ' Font.Size is a Single passed to an Integer parameter, so it is rounded by
                    ' Visual Basic's rules, for example 10.5 becomes 10 and 11.5 becomes 12.
                    ImgUrl = GetImageUrl(GetFontCode(desILS.AlternativeText), desILS.Range.Font.Size, desILS.Range.Font.Name)
                    ' AddPicture is given the URL as file name, not linked (False) and saved with
                    ' the document (True), at the old shape's range. Copying the alternative text
                    ' keeps the "&...;" marker, so the new picture is replaced again on a later
                    ' click.
                    Globals.ThisAddIn.Application.ActiveDocument.InlineShapes.AddPicture(ImgUrl, False, True, desILS.Range).AlternativeText = desILS.AlternativeText
                    ' Centers the baseline of the paragraphs holding the picture so it sits in the
                    ' middle of the line's text.
                    desILS.Range.Paragraphs.BaseLineAlignment = Microsoft.Office.Interop.Word.WdBaselineAlignment.wdBaselineAlignCenter
                    ' Deleted only after the new picture is inserted and its alternative text
                    ' copied, because its range and text are still read until then.
                    desILS.Delete()
                End If
            Next
        Else
            ' Same steps as the document-wide loop, restricted to the selection; new pictures
            ' still go into the active document at each shape's range.
            For Each desILS In Globals.ThisAddIn.Application.Selection.InlineShapes.Cast(Of Microsoft.Office.Interop.Word.InlineShape).ToArray()
                If desILS.AlternativeText.StartsWith("&") And desILS.AlternativeText.EndsWith(";") Then
                    ImgUrl = GetImageUrl(GetFontCode(desILS.AlternativeText), desILS.Range.Font.Size, desILS.Range.Font.Name)
                    Globals.ThisAddIn.Application.ActiveDocument.InlineShapes.AddPicture(ImgUrl, False, True, desILS.Range).AlternativeText = desILS.AlternativeText
                    desILS.Range.Paragraphs.BaseLineAlignment = Microsoft.Office.Interop.Word.WdBaselineAlignment.wdBaselineAlignCenter
                    desILS.Delete()
                End If
            Next
        End If
        Globals.ThisAddIn.Application.ScreenUpdating = True
        Globals.ThisAddIn.Application.System.Cursor = WdCursorType.wdCursorNormal

    End Sub

End Class
#Region "這是 Visual Studio Tools for Office (VSTO) 所產生的程式碼，請勿進行修改"
''' <summary>
''' 與 Globals 相關的成員將會顯示於這個模組中。
''' </summary>
''' <remarks/>
<System.Diagnostics.DebuggerNonUserCodeAttribute()> _
Friend NotInheritable Class Globals

    Private Shared _ThisAddIn As Word2003AddIn.ThisAddIn

    Friend Shared Property ThisAddIn() As Word2003AddIn.ThisAddIn
        Get
            Return _ThisAddIn
        End Get
        Set(ByVal value As Word2003AddIn.ThisAddIn)
            ' Write-once: the first non-Nothing instance is kept, and any later assignment throws
            ' instead of replacing it.
            If (_ThisAddIn Is Nothing) Then
                _ThisAddIn = value
            Else
                Throw New System.NotSupportedException()
            End If
        End Set
    End Property
End Class
#End Region
