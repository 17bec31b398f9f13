' Stand-in for System.Deployment.Application (ClickOnce), which Mono's System.Deployment.dll does
' not hold and these machines cannot have. It answers as the real class does for a program that
' was not installed by ClickOnce: not network-deployed, and CurrentDeployment throws. It is
' compiled into the program only when it is not built on Windows.
Namespace Global.System.Deployment.Application

    Public Class ApplicationDeployment

        Public Shared ReadOnly Property IsNetworkDeployed As Boolean
            Get
                Return False
            End Get
        End Property

        Public Shared ReadOnly Property CurrentDeployment As ApplicationDeployment
            Get
                Throw New InvalidOperationException("Application identity is not set.")
            End Get
        End Property

        Public ReadOnly Property CurrentVersion As Version

    End Class

End Namespace
