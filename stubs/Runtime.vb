' Stand-in for the VSTO runtime (Microsoft.VisualStudio.Tools.Applications.Runtime and
' Microsoft.Office.Tools.AddIn): only what the add-in calls, and a small runtime that loads an
' add-in over a stand-in Word Application as Word does.
Namespace Microsoft.VisualStudio.Tools.Applications.Runtime

    <AttributeUsage(AttributeTargets.Class)>
    Public Class StartupObjectAttribute
        Inherits Attribute

        Public Sub New(ByVal Index As Integer)
        End Sub
    End Class

    Public Interface IStartup
        Sub Initialize()
        Sub FinishInitialization()
        Sub InitializeDataBindings()
    End Interface

    Public Interface IRuntimeServiceProvider
        Function GetService(ByVal serviceType As Type) As Object
    End Interface

    Public Interface IHostItemProvider
        Sub GetHostObject(ByVal primaryType As String, ByVal primaryCookie As String, ByRef hostObject As Object)
    End Interface

    Public Interface ICachedDataProvider
        ReadOnly Property IsCacheInitialized As Boolean
        Sub FillCachedData(ByVal component As Object)
        Sub StartCaching(ByVal component As Object, ByVal memberName As String)
        Sub StopCaching(ByVal component As Object, ByVal memberName As String)
        Function IsCached(ByVal component As Object, ByVal memberName As String) As Boolean
        Function NeedsFill(ByVal component As Object, ByVal memberName As String) As Boolean
    End Interface

    ''' <summary>Hands the Word Application to an add-in and starts the add-in; no data cache.</summary>
    Public Class AddInRuntime
        Implements IRuntimeServiceProvider, IHostItemProvider

        Private ReadOnly Word As Microsoft.Office.Interop.Word.Application

        Public Sub New(ByVal Word As Microsoft.Office.Interop.Word.Application)
            Me.Word = Word
        End Sub

        Public Function GetService(ByVal serviceType As Type) As Object Implements IRuntimeServiceProvider.GetService
            Return If(serviceType Is GetType(IHostItemProvider), Me, Nothing)
        End Function

        Public Sub GetHostObject(ByVal primaryType As String, ByVal primaryCookie As String, ByRef hostObject As Object) Implements IHostItemProvider.GetHostObject
            If primaryType = "Microsoft.Office.Interop.Word.Application" Then hostObject = Word
        End Sub

        ''' <summary>Constructs the assembly's startup class and calls the three IStartup steps.</summary>
        Public Function LoadAddIn(ByVal AddInAssembly As System.Reflection.Assembly) As IStartup
            Dim StartupType As Type = AddInAssembly.GetTypes().First(Function(t) t.IsDefined(GetType(StartupObjectAttribute), False))
            Dim AddIn As IStartup = CType(Activator.CreateInstance(StartupType, Me), IStartup)
            AddIn.Initialize()
            AddIn.FinishInitialization()
            AddIn.InitializeDataBindings()
            Return AddIn
        End Function
    End Class
End Namespace

Namespace Microsoft.Office.Tools

    Public Class AddIn
        Public Event Startup As EventHandler
        Public Event Shutdown As EventHandler

        ''' <summary>
        ''' The body is empty: this stub keeps none of the arguments, whereas VSTO's AddIn keeps the
        ''' providers to reach its host application.
        ''' </summary>
        Public Sub New(ByVal hostItemProvider As Microsoft.VisualStudio.Tools.Applications.Runtime.IHostItemProvider, ByVal runtimeCallback As Microsoft.VisualStudio.Tools.Applications.Runtime.IRuntimeServiceProvider, ByVal primaryCookie As String, ByVal container As Object, ByVal identifier As String)
        End Sub

        Protected Overridable Sub OnStartup()
            RaiseEvent Startup(Me, EventArgs.Empty)
        End Sub

        Public Overridable Sub OnShutdown()
            RaiseEvent Shutdown(Me, EventArgs.Empty)
        End Sub

        Protected Sub BeginInit()
        End Sub

        Protected Sub EndInit()
        End Sub
    End Class
End Namespace
