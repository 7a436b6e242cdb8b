' Stand-in for ClickOnce's System.Deployment.Application (Mono's System.Deployment.dll is empty):
' only the members ConverTag calls. "Checking for an update" reads the version the update
' site publishes and compares it with the running program's version.
Imports System.Net
Imports System.Reflection
Imports System.Runtime.CompilerServices

Namespace System.Deployment.Application

    Public Class ApplicationDeployment
        Public Const VersionUrl As String = "http://www.updatesite.example/convertag/version.txt"
        Private Shared ReadOnly current As New ApplicationDeployment()

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property IsNetworkDeployed As Boolean
            Get
                ' Always true here, so CurrentDeployment is always usable, whereas ClickOnce gives
                ' false for a program not started through a ClickOnce deployment.
                Return True
            End Get
        End Property

        Public Shared ReadOnly Property CurrentDeployment As ApplicationDeployment
            Get
                Return current
            End Get
        End Property

        Private Shared Function FetchPublishedVersion() As Version
            Try
                Using wc As New WebClient()
                    Return New Version(wc.DownloadString(VersionUrl).Trim())
                End Using
            Catch ex As WebException
                Throw New DeploymentDownloadException(ex.Message, ex)
            End Try
        End Function

        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Function CheckForDetailedUpdate() As UpdateCheckInfo
            Dim published = FetchPublishedVersion()
            Dim asm = If(Assembly.GetEntryAssembly(), Assembly.GetCallingAssembly())
            ' IsUpdateRequired is always false here, whereas ClickOnce sets it when the published
            ' minimum required version is above the running one.
            Return New UpdateCheckInfo(published > asm.GetName().Version, False, published)
        End Function

        ' Nothing to install here: the site is asked once more, so it sees the update.
        Public Sub Update()
            FetchPublishedVersion()
        End Sub
    End Class

    Public Class UpdateCheckInfo
        Private ReadOnly available, required As Boolean
        Private ReadOnly version As Version

        Friend Sub New(available As Boolean, required As Boolean, version As Version)
            Me.available = available
            Me.required = required
            Me.version = version
        End Sub

        Public ReadOnly Property UpdateAvailable As Boolean
            Get
                Return available
            End Get
        End Property

        Public ReadOnly Property IsUpdateRequired As Boolean
            Get
                Return required
            End Get
        End Property

        Public ReadOnly Property AvailableVersion As Version
            Get
                Return version
            End Get
        End Property
    End Class

    Public Class DeploymentDownloadException
        Inherits SystemException

        Public Sub New()
        End Sub

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(message As String, innerException As Exception)
            MyBase.New(message, innerException)
        End Sub
    End Class

End Namespace
